' Wraps one grid axis record, exposing its tag, its curve and a same-sense flag as properties that
' read and write attribute keys on the underlying row. Unlike the other wrappers here, the model
' constructor chains to the parameterless base constructor before binding to its table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


    Public Class IfcGridAxis
        Inherits Ifc4Base
        '-------------------------------------------------------------------------------'
        '===============================================================================
        '   CONSTRUCTOR
        '===============================================================================
        Public Sub New(ByVal Row As Row)
            MyBase.New(Row)
        End Sub
        Public Sub New(model As Model)
            MyBase.New()
            SetTable(model.Tables.Item(469816), False)
        End Sub


        '===============================================================================
        '   ATTRIBUTES
        '===============================================================================
        'ENTITY INHERITED ATTRIBUTES


        'ENTITY ATTRIBUTES
        Public Property AxisTag() As String
            Get
                Return GetStringValue(4544)
            End Get
            Set(value As String)
                SetStringValueIfChanged(4544, value)
            End Set
        End Property
        Public Property AxisCurve() As IfcCurve
            Get
                ' Returns Nothing both when no row is referenced and when the referenced row does
                ' not wrap to an IfcCurve.
                Dim wrapper = Factory.GetWrapper(GetReferencedRow(4256))
                If Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcCurve Then
                    Return wrapper
                Else
                    Return Nothing
                End If
            End Get
            Set(value As IfcCurve)
                ' Stores only the curve's Row, so the value must be non-Nothing.
                SetReferencedRow(4256, value.Row)
            End Set
        End Property
        Public Property SameSense() As Nullable(Of Boolean)
            Get
                ' Nullable, so a caller can read or assign Nothing as well as True or False.
                Return GetBooleanValue(107856)
            End Get
            Set(value As Nullable(Of Boolean))
                SetBooleanValueIfChanged(107856, value)
            End Set
        End Property

        'ENTITY INVERSE ATTRIBUTES
    End Class


End Namespace
