' Acts as a DataCube layer module whose Process call passes the whole model to
' Identities.AddBelritroIdentitiesToIfcTables, while its other members report fixed identity and
' display values that callers can read in any order.
Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace Simplebim.Developer.Core.Modules.IFC4Layers

    Public Class AddBelritroIdentitiesLayer
        Implements DataCube.Layers.ILayerModule
        ''' <summary>
        ''' Each read builds a new Guid object, but it always parses the same string, so value
        ''' comparisons stay stable.
        ''' </summary>
        Public ReadOnly Property Guid As Guid Implements DataCube.Layers.ILayerModule.Guid
            Get
                ' Keep this value fixed, as it is the module's identifier.
                Return New Guid("{FA25C808-DF5A-4CEA-9A36-9C59C6FB51C9}")
            End Get
        End Property

        Public ReadOnly Property Enabled As Boolean Implements DataCube.Layers.ILayerModule.Enabled
            Get
                Return True 'default to true
            End Get
        End Property

        Public ReadOnly Property Name As String Implements DataCube.Layers.ILayerModule.Name
            Get
                Return "Add Belritro Identities"
            End Get
        End Property

        Public ReadOnly Property Description As String Implements DataCube.Layers.ILayerModule.Description
            Get
                Return "Adds Belritro identities and metadata to IFC tables."
            End Get
        End Property

        ''' <summary>
        ''' No icon is supplied, so any read of Image returns Nothing.
        ''' </summary>
        Public ReadOnly Property Image As Bitmap Implements DataCube.Layers.ILayerModule.Image
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' This class holds no fields, so repeated Process calls share no state through it.
        ''' </summary>
        Public Sub Process(model As DataCube.DataModel.Model) Implements DataCube.Layers.ILayerModule.Process
            Call Identities.AddBelritroIdentitiesToIfcTables(model)
        End Sub

    End Class

End Namespace
