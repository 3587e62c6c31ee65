Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

''' <summary>
''' Common root of the schema wrappers. Each concrete subclass picks one model table.
''' </summary>
Public MustInherit Class Ifc2x3Base
    Inherits ModelRowWrapperBase

    Protected Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Binds no row. The Boolean constructors chain here and then call SetTable.
    ''' </summary>
    Protected Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The IFC2x3 wrapper factory, for the wrappers that reach it as Me.Factory or Ifc2x3Base.Factory;
    ''' they call only its Shared members.
    ''' </summary>
    Protected Shared ReadOnly Property Factory As Factory
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Factory.GetWrapper, for the wrappers that call it without the class name.
    ''' </summary>
    Protected Shared Function GetWrapper(row As DataCube.DataModel.Row) As Ifc2x3Base
        Return Factory.GetWrapper(row)
    End Function

End Class
End Namespace
