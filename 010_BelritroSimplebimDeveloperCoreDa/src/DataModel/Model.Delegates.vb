' Declares six event-handler delegate types for Model, each taking the sending model and an
' event-argument object. Four cover changes to 2D and 3D actors, split into geometry changes and
' transformation changes. The other two cover row groups: one for a property value change and one
' for a rule change.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.Drawing
Imports Infragistics.Win.UltraWinCalcManager
Imports Belritro.Simplebim.Developer.Core.DataCube.Settings
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Classifications
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.RowGroups
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Calculation
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Colorings
Imports Belritro.Simplebim.Developer.Core.DataCube.Views.Core
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Tagging

Imports Belritro.Simplebim.Developer.Core.DataCube.Primitives
Imports Belritro.Simplebim.Developer.Core.DataCube.Views
Imports Belritro.Simplebim.Developer.Core.DataCube.Views.Base
Imports Belritro.Simplebim.Developer.Core.DataCube.Views.Interactors

Namespace DataModel

''' <content>
''' Defines the Model class.
''' </content>
Partial Public NotInheritable Class Model
    Implements IDisposable
    Implements IWithAppearance3D
    Implements IWithAppearance2D
    Implements IComparable(Of Model)

#Region " Delegates "

    ''' <summary>
    ''' The 2D and 3D handlers differ only in their argument types, so a subscriber needs a separate
    ''' handler for each dimension and kind of change.
    ''' </summary>
    Public Delegate Sub Actor2DGeometryChangedEventHandler(sender As Model, e As Actor2DGeometryChangedEventArgs)
    Public Delegate Sub Actor2DTransformationChangedEventHandler(sender As Model, e As Actor2DTransformationChangedEventArgs)
    Public Delegate Sub Actor3DGeometryChangedEventHandler(sender As Model, e As Actor3DGeometryChangedEventArgs)
    Public Delegate Sub Actor3DTransformationChangedEventHandler(sender As Model, e As Actor3DTransformationChangedEventArgs)
    ''' <summary>
    ''' Both row group handlers receive the model as sender, not the row group itself.
    ''' </summary>
    Public Delegate Sub RowGroupPropertyValueChangedEventHandler(sender As Model, e As RowGroupPropertyValueChangeEventArgs)
    Public Delegate Sub RowGroupRuleChangedEventHandler(sender As Model, e As RowGroupRuleChangedEventArgs)

#End Region 'Delegates

End Class 'Model

''' <summary>
''' Contains the arguments for a model event.
''' </summary>

End Namespace 'DataModel
