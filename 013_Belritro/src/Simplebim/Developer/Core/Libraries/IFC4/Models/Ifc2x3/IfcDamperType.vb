' Wraps an IfcDamperType row and adds a string PredefinedType column on top of what
' IfcFlowControllerType provides.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public Class IfcDamperType
        Inherits IfcFlowControllerType

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Calls the Boolean base constructor instead of the row one, then attaches this object to
        ''' the model's IfcDamperType table.
        ''' </summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(Tables.IfcDamperType)
            Me.SetTable(table, False)
        End Sub

        Public Property PredefinedType As String
            Get
                Return Me.GetStringValue(Columns.IfcDamperType_PredefinedType)
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged(Columns.IfcDamperType_PredefinedType, value)
            End Set
        End Property


    End Class
End Namespace
