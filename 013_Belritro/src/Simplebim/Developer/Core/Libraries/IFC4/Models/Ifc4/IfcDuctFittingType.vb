' Typed view of a duct fitting type row. Its only own property, PredefinedType, maps straight onto
' a single string column.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcDuctFittingType
    Inherits IfcFlowFittingType

#Region "CONSTRUCTORS"
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    ''' <summary>
    ''' Builds from a model rather than an existing row: base construction first, then the table
    ''' looked up by TABLE_IFCDUCTFITTINGTYPE goes to SetTable.
    ''' </summary>
    Public Sub New(ByVal model As Model)
        MyBase.new(True)
        Dim t = model.Tables(TABLE_IFCDUCTFITTINGTYPE)
        SetTable(t, False)
    End Sub
#End Region

#Region "PROPERTIES"
    Public Property PredefinedType As String
        Get
            Return GetStringValue(COL_IFCDUCTFITTINGTYPE_PREDEFINEDTYPE)
        End Get
        Set(value As String)
            ' Writes go through SetStringValueIfChanged, the same column the getter reads.
            SetStringValueIfChanged(COL_IFCDUCTFITTINGTYPE_PREDEFINEDTYPE, value)
        End Set
    End Property
#End Region
End Class
End Namespace
