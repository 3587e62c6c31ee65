Imports DM = Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' Adds only ShapeType, stored as a plain string. Other attributes come from
    ''' IfcBuildingElement.
    ''' </summary>
    Public Class IfcStair
        Inherits IfcBuildingElement


#Region "Entity Property"

        Public Property ShapeType As String
            Get
                Return Me.GetStringValue("ShapeType")
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged("ShapeType", value)
            End Set
        End Property


#End Region

        ''' <summary>
        ''' This constructor is used by Factory method only
        ''' </summary>
        ''' <param name="row"></param>
        Public Sub New(row As DM.Row)
            MyBase.New(row)
        End Sub


        ''' <summary>
        ''' This constructor is used to create an instance from the scratch
        ''' </summary>
        ''' <param name="model"></param>
        Public Sub New(model As DM.Model)
            MyBase.New(True)

            ' This must run after the dummy base build. The "IfcStair" string must match the table
            ' key exactly.
            Dim table = model.Tables.Item("IfcStair")
            SetTable(table, False)
        End Sub


    End Class
End Namespace
