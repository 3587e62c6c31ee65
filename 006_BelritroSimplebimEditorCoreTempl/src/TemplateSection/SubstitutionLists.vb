' Keeps a template's named substitution lists and can turn them into a lookup from name to values.
' Callers fill the Items list, and ItemsAsBase and IsEmpty read it directly. GetDictionary
' rebuilds the lookup on each access.
Imports Belritro.Simplebim.Editor
Imports Belritro.Simplebim.Editor.Core
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Namespace TemplateSection
Public Class SubstitutionLists
    Inherits TemplateSectionBase

    Public Overrides ReadOnly Property IsEmpty As Boolean
        Get
            Return Items.Count = 0
        End Get
    End Property
    Public Overrides ReadOnly Property IsValid As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property Items As New List(Of SubstitutionList)

    Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItemBase)
        Get

            Return Items.AsReadOnly()
        End Get
    End Property
    Public Overrides ReadOnly Property SectionType As TemplateSections
        Get
            Return TemplateSections.SubstitutionLists
        End Get
    End Property

    Public ReadOnly Property GetDictionary As Dictionary(Of String, List(Of String))
        Get
            ' Names compare without regard to case, so lists named "Colors" and "COLORS" share one
            ' entry. The first such list wins and later ones are skipped, not merged.
            Dim dictionary As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)

            For Each listItem As SubstitutionList In Items
                If Not dictionary.ContainsKey(listItem.Name) Then
                    dictionary.Add(listItem.Name, New List(Of String))

                    For Each item As String In listItem.Items
                        ' Values are deduplicated case-sensitively: a list "Colors" holding "Red",
                        ' "red", "Red" yields "Red" and "red".
                        If Not dictionary(listItem.Name).Contains(item) Then
                            dictionary(listItem.Name).Add(item)
                        End If
                    Next
                End If
            Next

            Return dictionary
        End Get
    End Property
End Class
End Namespace
