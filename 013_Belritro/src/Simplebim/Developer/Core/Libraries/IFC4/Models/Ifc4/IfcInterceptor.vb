Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcInterceptor
    Inherits IfcFlowTreatmentDevice

    ''' <summary>
    ''' Wraps an existing row instead of binding the Ifc4Interceptor table through model.Tables.
    ''' </summary>
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As Model)
        ' MyBase.New(True) takes the row-less base constructor, and SetTable binds the
        ' Ifc4Interceptor table right after.
        MyBase.New(True)
        Me.SetTable(model.Tables("Ifc4Interceptor"), False)
    End Sub

    Public Property PredefinedType() As String
        Get
            ' The type is kept as plain text under the key "PredefinedType". Nothing here limits
            ' it to a set of values, and the setter passes Value, Nothing included, on unchanged.
            Return Me.GetStringValue("PredefinedType")
        End Get
        Set(ByVal Value As String)

            Me.SetStringValueIfChanged("PredefinedType", Value)
        End Set
    End Property

End Class
End Namespace
