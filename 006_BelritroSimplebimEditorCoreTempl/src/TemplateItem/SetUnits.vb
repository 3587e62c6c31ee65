' Holds one unit setting, a unit type with a model value and a template value fixed at
' construction, and reports whether it is usable.
Namespace TemplateItem

    ''' <summary>
    ''' Class for units setup in the document.
    ''' </summary>
    Public Class SetUnits
        Inherits TemplateItemBase

        Public ReadOnly Property UnitType As Developer.Core.Units.UnitType
        Public ReadOnly Property ModelValue As String
        Public ReadOnly Property TemplateValue As String

        ''' <inheritdoc/>
        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                If UnitType = Developer.Core.Units.UnitType.Undefined Then Return False
                ' Fails only when both strings are null or empty, so a model value alone, such as
                ' "m" with an empty template value, keeps the item valid.
                If String.IsNullOrEmpty(ModelValue) And String.IsNullOrEmpty(TemplateValue) Then Return False

                Return True
            End Get
        End Property


        Public Sub New(unitType As Developer.Core.Units.UnitType, modelValue As String, templateValue As String)
            ' Sets the backing fields of the read-only properties, which stay fixed after
            ' construction.
            _UnitType = unitType
            _ModelValue = modelValue
            _TemplateValue = templateValue
        End Sub
    End Class


End Namespace
