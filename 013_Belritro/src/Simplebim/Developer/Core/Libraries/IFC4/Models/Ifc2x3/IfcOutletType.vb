Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Factory
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>
''' Outlet type wrapper over "ifcoutlettypes". It adds only the predefined type to the fields of
''' IfcFlowTerminalType.
''' </summary>
Public Class IfcOutletType
    Inherits IfcFlowTerminalType

#Region "Constructors"
    ''' <summary>
    ''' For internal use.
    ''' </summary>
    ''' <param name="row">refernece to "ifcoutlettypes" table row</param>
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Alternative bare bones constructor with no bound table row.
    ''' </summary>
    ''' <param name="model">reference to the model</param>
    ''' <remarks>This method can be used to create a new empty instance.</remarks>
    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables.Item("ifcoutlettypes")
        SetTable(table, False)
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' predefinedtype, IfcOutletTypeEnum
    ''' </summary>
    Public Property PredefinedType As String
        Get
            ' The enumeration is held as plain text. Nothing here checks the value against the
            ' enumeration, so any string is stored as given.
            Return GetStringValue("predefinedtype")
        End Get
        Set(value As String)
            SetStringValueIfChanged("predefinedtype", value)
        End Set
    End Property

#End Region

End Class
End Namespace
