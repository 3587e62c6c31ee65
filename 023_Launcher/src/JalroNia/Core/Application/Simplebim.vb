' Written for the launcher from its callers (ScanRunner; no part holds it): the name prefixes of
' the add-on description files that ScanRunner looks for in the program folder, in plain wording
' made from their names.
Namespace JalroNia.Core.Application

    Friend NotInheritable Class Simplebim

        Friend Const DwgAttributeConfigXmlNamePrefix As String = "DwgAttributeConfig"
        Friend Const ClassificationAttributeConfigXmlNamePrefix As String = "ClassificationAttributeConfig"

    End Class

End Namespace
