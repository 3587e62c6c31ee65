' Exposes a duct fitting row as a typed object, with PredefinedType read from and written to one
' column of that row. It has two constructors: one wraps an existing row, and the other starts
' from a model.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcDuctFitting
    Inherits IfcFlowFitting

#Region "CONSTRUCTORS"
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    ''' <summary>
    ''' The base Boolean constructor runs first, and only then is the model's duct fitting table
    ''' passed to SetTable.
    ''' </summary>
    Public Sub New(ByVal model As Model)
        MyBase.new(True)
        Dim t = model.Tables(TABLE_IFCDUCTFITTING)
        SetTable(t, False)
    End Sub
#End Region

#Region "PROPERTIES"
    Public Property PredefinedType() As String
        Get
            Return GetStringValue(COL_IFCDUCTFITTING_PREDEFINEDTYPE)
        End Get
        Set(ByVal value As String)
            SetStringValueIfChanged(COL_IFCDUCTFITTING_PREDEFINEDTYPE, value)
        End Set
    End Property
#End Region

End Class
End Namespace
