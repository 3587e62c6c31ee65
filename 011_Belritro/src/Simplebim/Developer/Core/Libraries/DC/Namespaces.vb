' Written for part 011: key holders that parts 013, 017 and 026 read from this namespace and that the
' first commit lacks. Values follow the callers: the data types are the three column kinds 013's
' AddFlatPropertyToTable tells apart (text, numeral, unit); the known namespaces are URIs like the
' "http://ifcschema/Class/Altumit/" passed in the same place; the classification namespace is a key
' prefix ("DC:…", as in Classifications) that callers extend with ":Name".
Namespace Belritro.Simplebim.Developer.Core.Libraries.DC

Public Class DataTypes
    Public Const TextType As String = "Text"
    Public Const NumeralType As String = "Numeral"
    Public Const UnitType As String = "Unit"

    Private Sub New()
    End Sub
End Class

Public Class KnownNamespaces
    Public Const Ifc As String = "http://ifcschema/Class/Ifc/"
    Public Const Simplebim As String = "http://ifcschema/Class/Simplebim/"

    Private Sub New()
    End Sub
End Class

Public Class ClassificationNamespaces
    Public Const DecorationClassifications As String = "DC:DECORATION"

    Private Sub New()
    End Sub
End Class

''' <summary>
''' Metadata items that mark an identity by the kind of attribute it stands for.
''' </summary>
Public Class AttributeNamespaces
    Public Const InternalAttributes As String = "DC:INTERNALATTRIBUTES"

    Private Sub New()
    End Sub
End Class

Public Class Identifiers

    ''' <summary>
    ''' View names an MVD column lists among its applicable views.
    ''' </summary>
    Public Class IdentifierConstants
        Public Const COBIE As String = "COBIE"

        Private Sub New()
        End Sub
    End Class

    Private Sub New()
    End Sub
End Class

End Namespace
