' Missing from the first commit: the identity and classification names IFCFlatLayer.FlatTables.vb reads from
' Translations, each plain wording made from its name.
Namespace Simplebim.Developer.Core.Modules.IFC4Layers

    ''' <summary>
    ''' Holds only constant strings and is never instantiated or inherited; each value is its
    ''' constant's name split into words, with the first word capitalized, so dateTitle gives "Date
    ''' title".
    ''' </summary>
    Friend NotInheritable Class Translations

        ''' <summary>
        ''' The private constructor blocks instances, so the constants are reached through the class
        ''' name.
        ''' </summary>
        Private Sub New()
        End Sub

        Public Const dateTitle As String = "Date title"
        Public Const elementResources As String = "Element resources"
        Public Const elementSpecification As String = "Element specification"
        Public Const elementType As String = "Element type"
        Public Const elementValue As String = "Element value"
        ''' <summary>
        ''' Each flat name is "Flat" followed by the lowercase form of its plain counterpart, as
        ''' with flatElementType and elementType.
        ''' </summary>
        Public Const flat As String = "Flat"
        Public Const flatAspect As String = "Flat aspect"
        Public Const flatAttributeTitle As String = "Flat attribute title"
        Public Const flatDateTitle As String = "Flat date title"
        Public Const flatElement As String = "Flat element"
        Public Const flatElementSpecificion As String = "Flat element specificion"
        Public Const flatElementType As String = "Flat element type"
        Public Const flatRelSpaceBoundary As String = "Flat rel space boundary"
        Public Const flatValue As String = "Flat value"
        Public Const localPlacement As String = "Local placement"
        Public Const relSpaceBoundary As String = "Rel space boundary"
        Public Const relativePlacement As String = "Relative placement"

    End Class

End Namespace
