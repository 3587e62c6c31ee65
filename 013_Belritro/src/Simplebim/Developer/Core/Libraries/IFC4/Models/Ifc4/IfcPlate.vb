Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    ''' Description for ifc schema is unavailable.
    ''' </summary>
    Public Class IfcPlate
        Inherits IfcBuildingElement


        ' --------------------------------------------------------------------------------------------------------------------------------
        ' -- Constructors --
        ' --------------------------------------------------------------------------------------------------------------------------------

#Region "Constructors"

        ''' <summary>
        ''' The constructor
        ''' </summary>
        ''' <param name="row">The table row containing the entity</param>
        Public Sub New(ByVal row As Row)
            ' Wraps a row that already exists in the model; no table lookup happens here, so the
            ' row is used as given.
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' The constructor
        ''' </summary>
        ''' <param name="dummy">Dummy boolean (for overloading)</param>
        Protected Sub New(ByVal dummy As Boolean)
            ' Subclass model constructors call this overload so they skip the IfcPlate table
            ' lookup below and bind their own table instead.
            MyBase.New(dummy)
        End Sub

        ''' <summary>
        ''' The constructor
        ''' </summary>
        ''' <param name="model">A model, which is default table container</param>
        Public Sub New(ByVal model As DataCube.DataModel.Model)
            MyBase.New(True)

            ' The table name must match the one stored in the model under the IFC4 module;
            ' renaming the class does not rename the table.
            Dim table As Table = model.Tables("IfcPlate")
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
                 ' Kept as a plain string; this class does no check against a fixed list of plate
                 ' types.
                 Return Me.GetStringValue("PredefinedType")
            End Get
            Set
                Me.SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property

#End Region
    End Class
End Namespace
