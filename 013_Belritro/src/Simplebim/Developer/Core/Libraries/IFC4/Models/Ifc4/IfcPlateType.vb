Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    ''' Description for ifc schema is unavailable.
    ''' </summary>
    Public Class IfcPlateType
        Inherits IfcBuildingElementType


        ' --------------------------------------------------------------------------------------------------------------------------------
        ' -- Constructors --
        ' --------------------------------------------------------------------------------------------------------------------------------

#Region "Constructors"

        ''' <summary>
        ''' The constructor
        ''' </summary>
        ''' <param name="row">The table row containing the entity</param>
        Public Sub New(ByVal row As Row)
            ' Wraps an existing row as a plate type; no table lookup is done.
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' The constructor
        ''' </summary>
        ''' <param name="model">A model, which is default table container</param>
        Public Sub New(ByVal model As DataCube.DataModel.Model)
            ' Uses the dummy overload of the base so the base does not pick a table before this
            ' class does.
            MyBase.New(True)

            ' The table name must match the model's table under the IFC4 module.
            Dim table As Table = model.Tables("IfcPlateType")
            SetTable(table, False)
        End Sub

#End Region

        ' --------------------------------------------------------------------------------------------------------------------------------
        ' -- Attribute getters and setters --
        ' --------------------------------------------------------------------------------------------------------------------------------

#Region "Attributes"

        ''' <summary>
        ''' Description for ifc schema is not available.
        ''' </summary>
        Public Property PredefinedType() As String
            Get
                 ' A plain string with no check against allowed type values. It is stored in the
                 ' IfcPlateType table, apart from IfcPlate.PredefinedType.
                 Return Me.GetStringValue("PredefinedType")
            End Get
            Set
                Me.SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property

#End Region
    End Class
End Namespace
