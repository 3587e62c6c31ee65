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

End Class
End Namespace
