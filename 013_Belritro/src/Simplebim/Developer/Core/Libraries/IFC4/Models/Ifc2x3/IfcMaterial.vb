Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' The name given to the material from which an element is made.
    ''' </summary>
    ''' <sincever>1.5</sincever>
    Public Class IfcMaterial
        Inherits Ifc2x3Base

        ''' <summary>
        ''' Creates a wrapper object using a row returned by the Core.DataCube package.
        ''' </summary>
        ''' <param name="row"></param>
        Public Sub New(row As Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Creates a new, unregistered instance. Use Registry.Add() after
        ''' setting the properties to add this instance to the DataModel.
        ''' </summary>
        ''' <param name="model"></param>
        Public Sub New(model As Simplebim.Developer.Core.DataCube.DataModel.Model)
            ' Binds to the model's IfcMaterial table rather than an existing row; as the summary
            ' says, register with Registry.Add() after setting Name.
            Dim tbl = model.Tables(Ifc2x3TableNames.IfcMaterial)
            SetTable(tbl, False)
        End Sub

        ''' <summary>
        ''' Name of the material.
        ''' </summary>
        Public Property Name As String
            Get
                ' Returns the stored string; this wrapper does no trimming or case change.
                Return GetStringValue(Ifc2x3AttributeNames.Name)
            End Get
            Set(value As String)
                ' The string is written through SetStringValueIfChanged exactly as given.
                SetStringValueIfChanged(Ifc2x3AttributeNames.Name, value)
            End Set
        End Property

    End Class
End Namespace
