Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Enums
Imports Belritro.simplebim.Developer.Core.DataCube.Fileformat
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.Units

Namespace DataModel
  ''' <summary>
  ''' A Model holds data for a designated object and creates the containment where metadata and quantitative data can be placed as sets of tables. Models are stored inside a Cube.
  ''' </summary>
Partial Public NotInheritable Class Model
  Implements IDisposable
  Implements ReferenceGeometry.IWithAppearance3D
  Implements IComparable(Of Model)
#Region "Model units"
  ''' <summary>
  ''' Seventeen private key strings, each ending in _INTERNAL: one for the model name and sixteen
  ''' for unit kinds. Each unit key has a matching unit field further down.
  ''' </summary>
  Private Const C_INTERNAL_NAME As String = "NAME_INTERNAL"
  Private Const C_INTERNAL_COUNTUNIT As String = "COUNTUNIT_INTERNAL"

  Private Const C_INTERNAL_LENGTHUNIT As String = "LENGTHUNIT_INTERNAL"

  Private Const C_INTERNAL_AREAUNIT As String = "AREAUNIT_INTERNAL"

  Private Const C_INTERNAL_VOLUMEUNIT As String = "VOLUMEUNIT_INTERNAL"

  Private Const C_INTERNAL_MASSUNIT As String = "MASSUNIT_INTERNAL"

  Private Const C_INTERNAL_ANGLEUNIT As String = "ANGLEUNIT_INTERNAL"

  Private Const C_INTERNAL_TEMPERATUREUNIT As String = "TEMPERATUREUNIT_INTERNAL"

  Private Const C_INTERNAL_TIMEUNIT As String = "TIMEUNIT_INTERNAL"

  Private Const C_INTERNAL_POWERUNIT As String = "POWERUNIT_INTERNAL"

  Private Const C_INTERNAL_PRESSUREUNIT As String = "PRESSUREUNIT_INTERNAL"

  Private Const C_INTERNAL_SOUNDPRESSUREUNIT As String = "SOUNDPRESSUREUNIT_INTERNAL"

  Private Const C_INTERNAL_FORCEUNIT As String = "FORCEUNIT_INTERNAL"

  Private Const C_INTERNAL_ELECTRICCURRENTUNIT As String = "ELECTRICCURRENTUNIT_INTERNAL"

  Private Const C_INTERNAL_THERMALTRANSMITTANCEUNIT As String = "THERMALTRANSMITTANCEUNIT_INTERNAL"

  Private Const C_INTERNAL_LINEARVELOCITYUNIT As String = "LINEARVELOCITY_INTERNAL"

  Private Const C_INTERNAL_VOLUMETRICFLOWRATEUNIT As String = "VOLUMETRICFLOWRATEUNIT_INTERNAL"

#End Region

  ''' <summary>
  ''' These four keys share the TABLES_ prefix, so none of them equals any _INTERNAL key above.
  ''' </summary>
  Private Const C_WRITEONCETABLES As String = "TABLES_WRITEONCE"
  Private Const C_READONLYTABLES As String = "TABLES_READONLY"
  Private Const C_SQLITETABLES As String = "TABLES_SQLITE"
  Private Const C_MEMORYSTREAMTABLES As String = "TABLES_MEMORYSTREAM"

#Region "Private variables"

  ''Central
  ''' <summary>
  ''' Holds a reference to the Cube containing this model
  ''' </summary>
  Private m_cube As Cube
  ''' <summary>
  ''' Each model keeps its own id here. The Shared counter below is a single value for all Model
  ''' instances and starts at 0 until code assigns it.
  ''' </summary>
  Private m_instanceId As Int32
  Private Shared m_nextInstanceId As Int32

  ''Tables

  ''Rows

  ''RowGroups
  ''' <summary>
  ''' Holds references to all RowGroups in this model
  ''' </summary>
  Private m_rowgroups As ModelRowGroupCollection

  ''' <summary>
  ''' Holds references to all RowGroupCategories in this model
  ''' </summary>
  Private m_rowgroupcategories As ModelRowGroupCategoryCollection

  ''' <summary>
  ''' -1 means no reference value list id has been set.
  ''' </summary>
  Private m_lastRefValId As Integer = -1
  ''' <summary>
  ''' This is declared without New, so it stays Nothing until some code assigns a dictionary.
  ''' Calling a member on it before then throws NullReferenceException.
  ''' </summary>
  Private m_lastReferencedValues As Dictionary(Of Integer, ReferenceValueList)

#End Region

  Private m_appearance3D As Appearance3D

  ''' <summary>
  ''' Helper for the model
  ''' </summary>
  Private m_geometryHelper As ModelHelper

  ''' <summary>
  ''' Model Views Collection
  ''' </summary>
  Private m_Views As ModelViewCollection

  ''' <summary>
  ''' Of these four, only m_eventsEnabled starts True, so events are on for a new model.
  ''' m_validReadFromOutOfMemory starts False, and both id trackers start at -1, the same start
  ''' value m_lastRefValId uses to mean none set.
  ''' </summary>
  Private m_validReadFromOutOfMemory As Boolean
  Private m_eventsEnabled As Boolean = True
  Private m_lastTableId As Integer = -1
  Private m_lastRowId As Integer = -1

#Region "Units"

  ''' <summary>
  ''' Each of the sixteen unit fields here matches one unit key at the top, for example m_lengthUnit
  ''' with C_INTERNAL_LENGTHUNIT. The thermal transmittance field comes last here, while its key
  ''' sits fourth from last among the keys.
  ''' </summary>
  Private m_countUnit As CountUnit
  Private m_lengthUnit As LengthUnit
  Private m_areaUnit As AreaUnit
  Private m_volumeUnit As VolumeUnit
  Private m_massUnit As MassUnit
  Private m_angleUnit As AngleUnit
  Private m_temperatureUnit As TemperatureUnit
  Private m_timeUnit As TimeUnit
  Private m_powerUnit As PowerUnit
  Private m_pressureUnit As PressureUnit
  Private m_soundPressureUnit As SoundPressureUnit

  Private m_forceUnit As ForceUnit

  Private m_electricCurrentUnit As ElectricCurrentUnit

  Private m_linearVelocityUnit As LinearVelocityUnit
  Private m_volumetricFlowrateUnit As VolumetricFlowrateUnit

  Private m_thermalTransmittanceUnit As ThermalTransmittanceUnit

#End Region

  ''' <summary>
  ''' The three message flags start False, and m_changeEventArgs is Nothing until a
  ''' ModelChangeEventArgs is assigned.
  ''' </summary>
  Private m_messageongeometrychange As Boolean
  Private m_messageonCellvalueChange As Boolean
  Private m_messageonrowgroupparentchange As Boolean
  Private m_changeEventArgs As ModelChangeEventArgs

  ''' <summary>
  ''' This starts False. It is a separate field from _isDisposed, which is the one IsDisposed
  ''' reports.
  ''' </summary>
  Private disposedValue As Boolean

#Region "Initialisation"




#End Region

#Region "update / change events"

  ''' <summary>
  ''' These events are Friend, so only code in the same assembly can add handlers, and VB lets only
  ''' Model's own code raise them with RaiseEvent. A raise with no handler attached does nothing.
  ''' </summary>
  Friend Event InternalTableAdded As TableAddedInternalEventHandler
  Friend Event InternalTableRemoved As TableRemovedInternalEventHandler
  Friend Event InternalRowRemoved As RowRemovedInternalEventHandler
  Friend Event InternalRowGroupAdded As RowGroupAddedEventHandler
  Friend Event InternalRowGroupRemoved As RowGroupRemovedEventHandler

#End Region

End Class
End Namespace
