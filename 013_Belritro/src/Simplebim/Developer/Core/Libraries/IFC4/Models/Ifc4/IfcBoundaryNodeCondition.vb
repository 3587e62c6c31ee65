Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    ''' Adds no attributes. Name comes from IfcBoundaryCondition, and the edge, face and node
    ''' classes differ only in their table.
    ''' </summary>
    Public Class IfcBoundaryEdgeCondition
        Inherits IfcBoundaryCondition

#Region "Constructors"
        ''' <summary>
        ''' Wraps a row that already exists, and IfcBoundaryCondition receives it as is, with no
        ''' check on which table the row belongs to.
        ''' </summary>
        Public Sub New(ByVal row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As DataCube.DataModel.Model)
            ' Reaches IfcBoundaryCondition's flag constructor, which builds without a row before
            ' the table is set.
            MyBase.New(True)
            ' Table 481366 is what separates edge conditions from faces (481428) and nodes
            ' (481490).
            Dim t As DataCube.DataModel.Table = model.Tables(481366)
            SetTable(t, False)
        End Sub
#End Region

#Region "Properties"
#End Region

#Region "Functions"
#End Region

    End Class

    ''' <summary>
    ''' The face variant adds no members and is told apart from the other conditions only by the
    ''' table its model constructor binds.
    ''' </summary>
    Public Class IfcBoundaryFaceCondition
        Inherits IfcBoundaryCondition

#Region "Constructors"
        Public Sub New(ByVal row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As DataCube.DataModel.Model)
            MyBase.New(True)
            Dim t As DataCube.DataModel.Table = model.Tables(481428)
            SetTable(t, False)
        End Sub
#End Region

#Region "Properties"
#End Region

#Region "Functions"
#End Region

    End Class

    ''' <summary>
    ''' Among the three IfcBoundaryCondition subclasses here, only this one declares a Protected
    ''' Boolean constructor, which opens the flag path to a subclass.
    ''' </summary>
    Public Class IfcBoundaryNodeCondition
        Inherits IfcBoundaryCondition

#Region "Constructors"
        Public Sub New(ByVal row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Used by IfcBoundaryNodeConditionWarping, so that class binds table 481552 rather than
        ''' 481490.
        ''' </summary>
        Protected Sub New(ByVal dummy As Boolean)
            ' Forwards the flag unchanged to IfcBoundaryCondition, and neither this constructor
            ' nor the base call binds any table.
            MyBase.New(dummy)
        End Sub

        Public Sub New(ByVal model As DataCube.DataModel.Model)
            MyBase.New(True)
            Dim t As DataCube.DataModel.Table = model.Tables(481490)
            SetTable(t, False)
        End Sub
#End Region

#Region "Properties"
#End Region

#Region "Functions"
#End Region

    End Class

    ''' <summary>
    ''' Derives from IfcBoundaryNodeCondition, so an instance can be used wherever a node condition
    ''' is expected while its data lives in table 481552.
    ''' </summary>
    Public Class IfcBoundaryNodeConditionWarping
        Inherits IfcBoundaryNodeCondition

#Region "Constructors"
        Public Sub New(ByVal row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As DataCube.DataModel.Model)
            ' The call resolves to the protected flag constructor of IfcBoundaryNodeCondition, not
            ' its model constructor, so table 481490 is never touched for this class.
            MyBase.New(True)
            Dim t As DataCube.DataModel.Table = model.Tables(481552)
            ' Attaches 481552 as the only table this instance is bound to.
            SetTable(t, False)
        End Sub
#End Region

#Region "Properties"
#End Region

#Region "Functions"
#End Region

    End Class
End Namespace
