' Records a pair of model and template values for each unit type and exposes them as template
' items. AddItem keeps one entry per unit type. IsValid depends on the validity of the stored
' items, and ItemsAsBase feeds the base class counts.
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Namespace TemplateSection
Public NotInheritable Class SetUnits
    Inherits TemplateSectionBase

    Private _Items As New Dictionary(Of UnitType, TemplateItem.SetUnits)

    ''' <summary>
    ''' An existing entry for the unit type is replaced, not duplicated.
    ''' </summary>
    Public Sub AddItem(unitType As UnitType, modelValue As String, templateValue As String)
        If _Items.ContainsKey(unitType) Then
            _Items(unitType) = New TemplateItem.SetUnits(unitType, modelValue, templateValue)
            Return
        End If

        _Items.Add(unitType, New TemplateItem.SetUnits(unitType, modelValue, templateValue))
    End Sub
    Public ReadOnly Property Items As Dictionary(Of UnitType, TemplateItem.SetUnits)
        Get
            Return _Items
        End Get
    End Property

    Public Overrides ReadOnly Property IsValid As Boolean
        Get
            ' True as soon as one item is valid: with three items of which one is valid, the
            ' result is True, and an empty section gives False.
            Return _Items?.Where(Function(item) item.Value.IsValid).Count > 0
        End Get
    End Property

    Public Overrides ReadOnly Property IsEmpty As Boolean
        Get
            Return _Items.Count = 0
        End Get
    End Property

    Public Overrides ReadOnly Property ItemsAsBase As IEnumerable(Of TemplateItemBase)
        Get
            Dim itemsAsBaseList As New List(Of TemplateItemBase)

            For Each item In _Items
                itemsAsBaseList.Add(item.Value)
            Next

            Return itemsAsBaseList.AsReadOnly().AsEnumerable.AsEnumerable
        End Get
    End Property

    Public Overrides ReadOnly Property SectionType As TemplateSections
        Get
            Return TemplateSections.SetUnits
        End Get
    End Property
End Class
End Namespace
