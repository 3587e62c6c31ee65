Option Explicit On
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.Migration

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' The line is a special type of curve defined by its  IfcLine.Pnt  and IfcLine.Dir values.  The magnitude of  IfcLine.Dir  defines a unit of 1 to calculate its position along the curve.
    ''' </summary>
    Public Class IfcLine
        Inherits IfcCurve

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Runs the base flag constructor first, then binds to the line table.
        ''' </summary>
        Public Sub New(ByVal model As DataCube.DataModel.Model)
            MyBase.New(True)
            Dim table As Table = model.Tables.Item(HyperLink.LineTable)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' The start point of the line.
        ''' </summary>
        Public Property Pnt() As IfcCartesianPoint
            Get
                ' Returns Nothing when the wrapper is not an IfcCartesianPoint.
                Return TryCast(GetWrapper(Me.GetReferencedRow(HyperLink.Line_Pnt)), IfcCartesianPoint)
            End Get
            Set(ByVal Value As IfcCartesianPoint)
                SetReferencedRow(HyperLink.Line_Pnt, Value.Row)
            End Set
        End Property


        ''' <summary>
        ''' The direction of the line.
        ''' </summary>
        Public Property Dir() As IfcVector
            Get
                ' Returns Nothing when the wrapper is not an IfcVector. Dir is not normalised
                ' here, so a Dir of length 2 puts parameter 3 at distance 6 from Pnt.
                Return TryCast(GetWrapper(Me.GetReferencedRow(HyperLink.Line_Dir)), IfcVector)
            End Get
            Set(ByVal Value As IfcVector)
                ' Both setters need a non-Nothing value.
                SetReferencedRow(HyperLink.Line_Dir, Value.Row)
            End Set
        End Property

    End Class

End Namespace
