' Abstract base that exposes GlobalId, OwnerHistory, Name and Description as reads and writes on
' the wrapped row's columns. A subclass either passes an existing row up, or calls the
' dummy-Boolean constructor and then attaches a table with SetTable, as the model-based
' constructors shown here do.
Imports Belritro.Simplebim.Developer.Core.DataCube.TypeEx
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public MustInherit Class IfcRoot
        Inherits Ifc2x3Base


#Region "Constructors"


        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub


        ''' <summary>
        ''' The argument is ignored. The overload only gives subclasses a path that takes no row,
        ''' and Ifc2x3Base's parameterless constructor runs implicitly.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
        End Sub

#End Region

#Region "Properties"


        Public Property GlobalId As String
            Get
                Return GetStringValue(Symbol2x3.netIfcRoot_GlobalId)
            End Get
            Set(value As String)
                SetStringValueIfChanged(Symbol2x3.netIfcRoot_GlobalId, value)
            End Set
        End Property

        Public Property OwnerHistory As IfcOwnerHistory
            Get
                ' Resolves the referenced row to its wrapper. TryCast yields Nothing when that
                ' wrapper is not an IfcOwnerHistory.
                Return TryCast(Factory.GetWrapper(GetReferencedRow(Symbol2x3.netIfcRoot_OwnerHistory)), IfcOwnerHistory)
            End Get
            Set(value As IfcOwnerHistory)
                ' Only value.Row is stored, so passing Nothing throws a NullReferenceException.
                SetReferencedRow(Symbol2x3.netIfcRoot_OwnerHistory, value.Row)
            End Set
        End Property

        Public Property Name As String
            Get
                Return GetStringValue(Symbol2x3.netIfcRoot_Name)
            End Get
            Set(value As String)
                SetStringValueIfChanged(Symbol2x3.netIfcRoot_Name, value)
            End Set
        End Property

        Public Property Description As String
            Get
                Return GetStringValue(Symbol2x3.netIfcRoot_Description)
            End Get
            Set(value As String)
                SetStringValueIfChanged(Symbol2x3.netIfcRoot_Description, value)
            End Set
        End Property


#End Region


    End Class


End Namespace
