' Wraps a space program row that holds a string identifier and a requested location. The location
' is stored as a row reference and returned as a typed wrapper. Instances either wrap a Factory
' row or are bound to the model's IfcSpaceProgram table.
Imports DM = Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcSpaceProgram
        Inherits IfcControl


#Region "Entity Property"
        Public Property SpaceProgramIdentifier As String
            Get
                Return GetStringValue("SpaceProgramIdentifier")
            End Get
            Set(value As String)
                SetStringValueIfChanged("SpaceProgramIdentifier", value)
            End Set
        End Property

        Public Property RequestedLocation As IfcSpatialStructureElement
            Get
                ' The TypeOf check also accepts subclasses, so a referenced IfcSpace wrapper is
                ' returned as the location, while a wrapper of an unrelated type gives Nothing.
                Dim tmpReferencedRow = Factory.GetWrapper(GetReferencedRow("RequestedLocation"))
                If tmpReferencedRow IsNot Nothing AndAlso TypeOf tmpReferencedRow Is IfcSpatialStructureElement Then
                    Return DirectCast(tmpReferencedRow, IfcSpatialStructureElement)
                End If
                Return Nothing
            End Get
            Set(value As IfcSpatialStructureElement)
                ' value.Row is read here, so passing Nothing throws instead of clearing the
                ' reference.
                SetReferencedRow("RequestedLocation", value.Row)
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
            Dim table = model.Tables.Item("IfcSpaceProgram")
            SetTable(table, False)
        End Sub
    End Class
End Namespace
