' Steel-specific material properties with six nullable numeric columns and a list of relaxation
' references, all stored on the wrapped row. Like the concrete variant, it inherits Material and
' the mechanical values, and its model constructor uses the Boolean overload so only the steel
' table is bound.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcMechanicalSteelMaterialProperties : Inherits IfcMechanicalMaterialProperties

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables(ProtectedStrings.Get(1252578))
            SetTable(table, False)
        End Sub

        Public Property YieldStress As Double?
            Get
                Return GetDoubleValue(ProtectedStrings.Get(1281968))
            End Get
            Set(value As Double?)
                SetDoubleValueIfChanged(ProtectedStrings.Get(1281968), value)
            End Set
        End Property

        Public Property UltimateStress As Double?
            Get
                Return GetDoubleValue(ProtectedStrings.Get(1282082))
            End Get
            Set(value As Double?)
                SetDoubleValueIfChanged(ProtectedStrings.Get(1282082), value)
            End Set
        End Property

        Public Property UltimateStrain As Double?
            Get
                Return GetDoubleValue(ProtectedStrings.Get(1282202))
            End Get
            Set(value As Double?)
                SetDoubleValueIfChanged(ProtectedStrings.Get(1282202), value)
            End Set
        End Property

        Public Property HardeningModule As Double?
            Get
                Return GetDoubleValue(ProtectedStrings.Get(1282322))
            End Get
            Set(value As Double?)
                SetDoubleValueIfChanged(ProtectedStrings.Get(1282322), value)
            End Set
        End Property

        Public Property ProportionalStress As Double?
            Get
                Return GetDoubleValue(ProtectedStrings.Get(1282444))
            End Get
            Set(value As Double?)
                SetDoubleValueIfChanged(ProtectedStrings.Get(1282444), value)
            End Set
        End Property

        Public Property PlasticStrain As Double?
            Get
                Return GetDoubleValue(ProtectedStrings.Get(1282572))
            End Get
            Set(value As Double?)
                SetDoubleValueIfChanged(ProtectedStrings.Get(1282572), value)
            End Set
        End Property

        ''' <summary>
        ''' Reading builds a fresh list each time, so adding to or removing from the returned list
        ''' changes nothing stored. To write, assign a whole list.
        ''' </summary>
        Public Property Relaxations As List(Of IfcRelaxation)
            Get
                Dim result As New List(Of IfcRelaxation)
                ' Order follows the row list returned here. A missing or empty reference list
                ' yields an empty List rather than Nothing.
                Dim rows = GetReferencedRowList(ProtectedStrings.Get(1282690))
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    For Each row As Row In rows
                        Dim value = Factory.GetWrapper(row)
                        ' Rows that the factory does not wrap as IfcRelaxation are dropped. For
                        ' example, three referenced rows where one wraps to another type give a
                        ' list of two.
                        If value IsNot Nothing AndAlso TypeOf value Is IfcRelaxation Then
                            result.Add(DirectCast(value, IfcRelaxation))
                        End If
                    Next
                End If
                Return result
            End Get
            Set(value As List(Of IfcRelaxation))
                Dim result As New List(Of Row)
                ' value and each item must be non-Nothing, because the loop enumerates value and
                ' reads item.Row. The order of the list is kept in the collected rows.
                For Each item In value
                    result.Add(item.Row)
                Next
                ' Replaces the whole reference list with the collected rows in one call.
                SetReferencedRowList(ProtectedStrings.Get(1282690), result)
            End Set
        End Property
    End Class

End Namespace
