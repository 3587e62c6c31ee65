' Wraps an Ifc4InterceptorType row, adding only a predefined-type string over its flow treatment
' device base.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcInterceptorType
    Inherits IfcFlowTreatmentDeviceType

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Creates a wrapper for a new interceptor type in the given model, so model.Tables must
    ''' contain Ifc4InterceptorType.
    ''' </summary>
    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        Me.SetTable(model.Tables("Ifc4InterceptorType"), False)
    End Sub

    Public Property PredefinedType() As String
        Get
            Return Me.GetStringValue("predefinedType")
        End Get
        Set(ByVal Value As String)

            Me.SetStringValueIfChanged("predefinedType", Value)
        End Set
    End Property

End Class
End Namespace
