' Keeps at most one IfcImportSetting per key in a private dictionary filled through AddItem.
' Base-class code reads a read-only snapshot through ItemsAsBase, while Items hands out the live
' dictionary itself.
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Namespace TemplateSection
    Public Class IfcImportSettings
        Inherits TemplateSectionBase

#Region "Properties"
        Public Enum Keys
            Import2dAnnotations =1
            Import3DFaces =2
        End Enum

        Private Settings As New Dictionary(Of Keys, IfcImportSetting)

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Settings.Count = 0
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                Return True
            End Get
        End Property

        Public Sub AddItem(ByVal [key] As Keys, ByVal value As Boolean?)
            ' A repeated key overwrites the earlier entry instead of throwing. For example,
            ' calling AddItem(Import3DFaces, True) and then AddItem(Import3DFaces, False) leaves
            ' one entry built from False.
            If Settings.ContainsKey([key]) Then Settings([key]) = New IfcImportSetting([key], value) Else Settings.Add([key], New IfcImportSetting([key], value))
        End Sub

        Public ReadOnly Property Items As Dictionary(Of Keys, IfcImportSetting)
            Get
                Return Settings
            End Get
        End Property

        Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItemBase)
            Get
                ' Copies the values into a new list, so unlike Items this result does not change
                ' when settings are added later; the order follows the dictionary's enumeration.
                Dim lst As New List(Of TemplateItemBase)
                For Each setting In Settings
                    lst.Add(setting.Value)
                Next
                Return lst.AsReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property SectionType As TemplateSections
            Get
                Return TemplateSections.IfcImportSettings
            End Get
        End Property
#End Region
    End Class
End Namespace
