' Wraps boolean geometry results as DataCube rows, with the clipping variant built on the general
' class. The operator is stored as a string. The two operands are references to other rows that
' come back through Factory.GetWrapper as whatever wrapper the factory makes for that row.
' IfcBooleanClippingResult adds nothing of its own and selects its own table by reaching the
' protected Boolean constructor of IfcBooleanResult.
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcBooleanClippingResult
        Inherits IfcBooleanResult

#Region "Constructors"
        Public Sub New(ByVal row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As DataCube.DataModel.Model)
            MyBase.New(True)
            Dim t As DataCube.DataModel.Table = model.Tables(470148)
            SetTable(t, False)
        End Sub
#End Region

#Region "Properties"
#End Region

#Region "Functions"
#End Region

    End Class

    Public Class IfcBooleanResult
        Inherits IfcGeometricRepresentationItem

#Region "Constructors"
        Public Sub New(ByVal row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        Public Sub New(ByVal model As DataCube.DataModel.Model)
            MyBase.New(True)
            Dim t As DataCube.DataModel.Table = model.Tables(470210)
            SetTable(t, False)
        End Sub
#End Region

#Region "Properties"
        Public Property [Operator] As String
            Get
                Return GetStringValue(62302)
            End Get
            Set(value As String)
                SetStringValueIfChanged(62302, value)
            End Set
        End Property

        ''' <summary>
        ''' Unlike the direction properties of the placement classes, this getter makes no type
        ''' check, so any wrapper the factory returns is handed back unchanged.
        ''' </summary>
        Public Property FirstOperand As Ifc4Base
            Get
                Return Factory.GetWrapper(GetReferencedRow(31620))
            End Get
            Set(value As Ifc4Base)
                SetReferencedRow(31620, value.Row)
            End Set
        End Property

        Public Property SecondOperand As Ifc4Base
            Get
                Return Factory.GetWrapper(GetReferencedRow(110054))
            End Get
            Set(value As Ifc4Base)
                SetReferencedRow(110054, value.Row)
            End Set
        End Property
#End Region

#Region "Functions"
#End Region

    End Class
End Namespace
