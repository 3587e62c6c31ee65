Imports DM = Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' Adds only InteriorOrExteriorSpace. LongName and CompositionType come from
    ''' IfcSpatialStructureElement.
    ''' </summary>
    Public Class IfcSpace
        Inherits IfcSpatialStructureElement


#Region "Entity Property"

        Public Property InteriorOrExteriorSpace As String
            Get
                Return GetStringValue("InteriorOrExteriorSpace")
            End Get
            Set(value As String)
                SetStringValueIfChanged("InteriorOrExteriorSpace", value)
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
            ' The dummy base build runs first, then the instance is bound to the "IfcSpace" table.
            ' Renaming the table key without this string breaks construction.
            Dim table = model.Tables.Item("IfcSpace")
            SetTable(table, False)
        End Sub

    End Class
End Namespace
