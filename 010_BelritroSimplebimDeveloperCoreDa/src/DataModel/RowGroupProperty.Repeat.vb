' Pairs a RowGroupPropertyDefinition with an optional explicit CellValueBase, and reads fall back
' to the definition's default when no explicit value is set. The value is the only mutable state.
' ConvertToUnit replaces it with measure values rescaled from the unit that the definition
' resolves through the model to a requested unit. A debugger display string summarises the name
' and the effective value.
Option Explicit On

Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports System.ComponentModel
Imports System.Diagnostics
Imports Belritro.simplebim.Developer.Core.Units

Namespace DataModel
<DebuggerDisplay("{DebuggerDisplayValue}")>
Public Class RowGroupProperty

    ''' <summary>
    ''' Set only in the constructor; the class exposes no setter for it.
    ''' </summary>
    Private m_Definition As RowGroupPropertyDefinition

    ''' <summary>
    ''' Nothing means no explicit value, in which case ResolvedValue falls back to the definition's
    ''' default.
    ''' </summary>
    Private m_Value As CellValueBase

    ''' <summary>
    ''' Erstellt ein neues Eigenschaftenobjekt auf Basis der 端bergebenen Definition.
    ''' </summary>
    ''' <param name="definition">Die Definition der Eigenschaft.</param>
    Public Sub New(definition As RowGroupPropertyDefinition)
        ' Chains with Nothing so the property starts without an explicit value.
        Me.New(definition, Nothing)
    End Sub

    ''' <summary>
    ''' Erstellt ein neues Eigenschaftenobjekt auf Basis der 端bergebenen Definition.
    ''' </summary>
    ''' <param name="definition">Die Definition der Eigenschaft.</param>
    Public Sub New(definition As RowGroupPropertyDefinition, value As CellValueBase)
        Me.m_Definition = definition
        ' Goes through the Value setter, which stores the value as given, including Nothing.
        Me.Value = value
    End Sub

    ''' <summary>
    ''' R端ckgabe des Namens der Eigenschaft.
    ''' </summary>
    Public ReadOnly Property Name As String
        Get
            Return CStr(Me.m_Definition.Identity.Name)
        End Get
    End Property

    ''' <summary>
    ''' Gibt die Definition der Eigenschaft zur端ck.
    ''' </summary>
    Public ReadOnly Property Definition As RowGroupPropertyDefinition
        Get
            Return Me.m_Definition
        End Get
    End Property

    Public ReadOnly Property HasValue As Boolean
        Get
            Return Me.m_Value IsNot Nothing
        End Get
    End Property

    Public Property Value As CellValueBase
        Get
            Return Me.m_Value
        End Get
        Set(value As CellValueBase)
            Me.m_Value = value
        End Set
    End Property

    ''' <summary>
    ''' Mirrors the fallback order of ResolvedValue: an explicit value first, then the definition's
    ''' default.
    ''' </summary>
    Public ReadOnly Property HasResolvedValue As Boolean
        Get
            If Me.HasValue Then Return True
            If Me.Definition.HasDefaultValue Then Return True
            Return False
        End Get
    End Property

    Public ReadOnly Property ResolvedValue As CellValueBase
        Get
            ' An explicit value takes precedence over the default.
            If Me.m_Value IsNot Nothing Then Return Me.m_Value
            Return Me.Definition.DefaultValue
        End Get
    End Property

    ''' <summary>
    ''' Converts the Value of this Property to given Unit.
    ''' </summary>
    Public Function ConvertToUnit(newUnit As UnitDefinitionBase, ByVal model As Model) As Boolean

        ' Invalid arguments or a non-measure property throw, while unconvertible states below
        ' return False and leave the value untouched.
        If newUnit Is Nothing Then Throw New ArgumentNullException

        If Me.Definition.DataType <> ColumnType.MeasureValue Then
            Throw New InvalidOperationException
        End If

        ' Only an explicit value is converted; a default supplied by the definition is never
        ' rescaled here.
        If Me.HasValue = False Then
            Return False
        End If

        If Me.Definition.HasUnitOverride Then
            Return False
        End If

        ' The source unit is resolved through the model, so the same definition may convert
        ' differently per model.
        Dim unitOfValue As UnitDefinitionBase = Me.Definition.Unit(model)

        If Application.UnitUtility.CanConvertMeasureValue(unitOfValue, newUnit) = False Then
            Return False
        End If

        ' Aggregation types other than Single and List skip conversion but still reach Return
        ' True.
        Select Case Me.Definition.AggregationType
            Case Is = AggregationType.Single

                ' The cast expects a Single-aggregated value to be stored as a MeasureValue.
                Dim currentValue As Double = CType(Me.m_Value, MeasureValue).Value

                Dim newConvertedValue As Double = Application.UnitUtility.ConvertMeasureValue(currentValue, unitOfValue, newUnit)
                Me.m_Value = New MeasureValue(newConvertedValue)

            Case Is = AggregationType.List

                ' A fresh list is built and swapped in, so a three-item list yields three
                ' converted items in the same order.
                Dim newList As New MeasureValueList
                Dim tmpValue As Double

                For Each singleValue As MeasureValue In CType(Me.m_Value, MeasureValueList)

                    tmpValue = singleValue.Value

                    tmpValue = Application.UnitUtility.ConvertMeasureValue(tmpValue, unitOfValue, newUnit)

                    newList.AddItem(New MeasureValue(tmpValue))

                Next

                Me.m_Value = newList

        End Select

        Return True

    End Function

    ''' <summary>
    ''' Hidden from editor IntelliSense; it exists for the DebuggerDisplay attribute on the class.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public ReadOnly Property DebuggerDisplayValue As String
        Get
            Dim result As String
            Try
                If Me.HasValue Then
                    result = String.Format("{0} ({1})", Me.Definition.Identity.Name, Me.Value)
                ElseIf Me.HasResolvedValue Then
                    result = String.Format("{0} ({1})", Me.Definition.Identity.Name, Me.ResolvedValue)
                Else
                    result = String.Format("{0}", Me.Definition.Identity.Name)
                End If
            Catch ex As Exception
                ' Any failure while formatting shows the exception message instead of breaking the
                ' debugger view.
                result = ex.Message
            End Try
            Return result
        End Get
    End Property

End Class
End Namespace
