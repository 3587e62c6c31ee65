' Wraps rows of a DataCube model as the two axis placement types. Each can be built around an
' existing row, or from a model, where its table is looked up by a fixed key and bound through
' SetTable. The direction properties read a referenced row, turn it into a wrapper through
' Factory.GetWrapper and return it only when it is an IfcDirection. Writes store the row of the
' given wrapper under the same attribute key the getter reads.
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcAxis2Placement2D
        Inherits IfcPlacement

#Region "Constructors"
        Public Sub New(ByVal row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As DataCube.DataModel.Model)
            MyBase.New(True)
            Dim t As DataCube.DataModel.Table = model.Tables(471810)
            SetTable(t, False)
        End Sub
#End Region

#Region "Properties"
        Public Property RefDirection As IfcDirection
            Get
                Dim value As Ifc4Base = Factory.GetWrapper(GetReferencedRow(93520))
                ' A reference to a row whose wrapper is some other type reads as Nothing, the same
                ' as no reference at all.
                If value IsNot Nothing AndAlso TypeOf (value) Is IfcDirection Then Return value
                Return Nothing
            End Get
            Set(value As IfcDirection)
                SetReferencedRow(93520, value.Row)
            End Set
        End Property
#End Region

#Region "Functions"
#End Region

    End Class

    Public Class IfcAxis2Placement3D
        Inherits IfcPlacement

#Region "Constructors"
        Public Sub New(ByVal row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As DataCube.DataModel.Model)
            MyBase.New(True)
            Dim t As DataCube.DataModel.Table = model.Tables(471862)
            SetTable(t, False)
        End Sub
#End Region

#Region "Properties"
        Public Property Axis As IfcDirection
            Get
                Dim value As Ifc4Base = Factory.GetWrapper(GetReferencedRow(3692))
                ' Axis and RefDirection use different attribute keys, so setting one does not
                ' touch the other.
                If value IsNot Nothing AndAlso TypeOf (value) Is IfcDirection Then Return value
                Return Nothing
            End Get
            Set(value As IfcDirection)
                SetReferencedRow(3692, value.Row)
            End Set
        End Property

        Public Property RefDirection As IfcDirection
            Get
                Dim value As Ifc4Base = Factory.GetWrapper(GetReferencedRow(93598))
                If value IsNot Nothing AndAlso TypeOf (value) Is IfcDirection Then Return value
                Return Nothing
            End Get
            Set(value As IfcDirection)
                SetReferencedRow(93598, value.Row)
            End Set
        End Property
#End Region

#Region "Functions"
#End Region

    End Class
End Namespace
