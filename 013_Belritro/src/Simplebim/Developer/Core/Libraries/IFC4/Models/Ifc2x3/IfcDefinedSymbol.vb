' Wraps an IfcDefinedSymbol row that pairs an untyped Definition reference with a typed 2D
' transformation-operator Target.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public Class IfcDefinedSymbol
        Inherits IfcGeometricRepresentationItem

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(Tables.IfcDefinedSymbol)
            Me.SetTable(table, False)
        End Sub


        ''' <summary>
        ''' Any Ifc2x3Base is returned and accepted here, with no type check on read or on write.
        ''' </summary>
        Public Property Definition As Ifc2x3Base
            Get
                Return Me.Factory.GetWrapper(Me.GetReferencedRow(Columns.IfcDefinedSymbol_Definition))
            End Get
            Set(value As Ifc2x3Base)
                Me.SetReferencedRow(Columns.IfcDefinedSymbol_Definition, value.Row)
            End Set
        End Property

        Public Property Target As IfcCartesianTransformationOperator2D
            Get
                Dim re As IfcCartesianTransformationOperator2D
                Dim w As Ifc2x3Base = Me.Factory.GetWrapper(Me.GetReferencedRow(Columns.IfcDefinedSymbol_Target))
                ' Only an IfcCartesianTransformationOperator2D wrapper, or a subclass of it, is
                ' returned. Anything else gives Nothing.
                If w IsNot Nothing AndAlso TypeOf w Is IfcCartesianTransformationOperator2D Then
                    re = DirectCast(w, IfcCartesianTransformationOperator2D)
                Else
                    re = Nothing
                End If
                Return re
            End Get
            Set(value As IfcCartesianTransformationOperator2D)
                ' Stores the target's row in the Target column. value must not be Nothing because
                ' value.Row is read first.
                Me.SetReferencedRow(Columns.IfcDefinedSymbol_Target, value.Row)
            End Set
        End Property
    End Class
End Namespace
