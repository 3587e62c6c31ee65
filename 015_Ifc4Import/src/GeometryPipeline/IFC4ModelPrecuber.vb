' Holds the shared state for reading IFC4 geometry into the data model: lookup codes resolved from
' the native IFC engine, unit conversion settings, geometry caches, and blocking queues of
' GeometryItem objects. The class cannot be instantiated, so all of this lives in Shared fields.
' ReadModelProperties must run before any code that relies on these codes or units. It stores the
' model handle, decides whether unit conversion is needed, resolves entity and property codes by
' name against that handle, and records the rounding precision for geometry optimization. Three
' IFCEngine.dll entry points are declared: one saves an instance tree through a chunk callback,
' one opens a model through a size-query callback, and one builds an instance.
Imports System.Collections.Concurrent
Imports System.Runtime.InteropServices
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Developer.Core.Modules.IFC4Dravarex
Imports GeometryItems
Imports Ifc2
Imports Interop
Imports ResourceStrings
Imports [Handles]

Namespace GeometryPipeline
    ''' <summary>
    ''' INTERNAL PART ... this is simple part performing adding Model data (geometry) to DC Model.DataModel (DC phase 1)
    ''' </summary>
    Partial Class IFC4ModelPrecuber

        ''' <summary>
        ''' MaxCacheBytes starts at 2,500,000 and MaxGeometryBytes at 3,320,000. Because they are
        ''' Friend Shared fields rather than constants, any code in the assembly can reassign them.
        ''' </summary>
        Friend Shared MaxCacheBytes As Long = 2500000L
        Friend Shared MaxGeometryBytes As Long = 3320000L
        ''' <summary>
        ''' ReadModelProperties sets this field last, to the rounding decimal count that ActorHelper
        ''' returns for the model.
        ''' </summary>
        Friend Shared ExportFlags As Integer
        ''' <summary>
        ''' This is the engine model handle, written at the start of ReadModelProperties. Every
        ''' entity and property lookup in that method is made against it.
        ''' </summary>
        Friend Shared ModelHandle As Long
        Friend Shared ProductCountLimit As Long
        Friend Shared BeamTypeCode As Long
        Friend Shared PropertyCodeB As Long
        Friend Shared PropertyCodeC As Long
        Friend Shared PropertyCodeD As Long
        Friend Shared PropertyCodeE As Long
        Friend Shared ColumnTypeCode As Long
        Friend Shared PropertyCodeG As Long
        Friend Shared ChildListKey As Long
        Friend Shared PropertyCodeI As Long
        Friend Shared PropertyCodeJ As Long
        Friend Shared PropertyCodeK As Long
        Friend Shared PropertyCodeL As Long
        Friend Shared PropertyCodeM As Long
        Friend Shared PropertyCodeN As Long
        Friend Shared ChildCountKey2 As Long
        Friend Shared PropertyCodeP As Long
        Friend Shared PropertyCodeQ As Long
        Friend Shared PropertyCodeR As Long
        Friend Shared ProfileKey As Long
        Friend Shared HeaderKey As Long
        Friend Shared HeaderCountKey As Long
        Friend Shared FirstVectorKey As Long
        Friend Shared PropertyCodeW As Long
        Friend Shared PropertyCodeX As Long
        Friend Shared AltKeyX As Long
        Friend Shared AltKeyY As Long
        Friend Shared AltKeyZ As Long
        Friend Shared AltKeyW As Long
        Friend Shared PropertyCodeAC As Long
        Friend Shared PropertyCodeAD As Long
        Friend Shared PropertyCodeAE As Long
        Friend Shared PropertyCodeAF As Long
        Friend Shared PropertyCodeAG As Long
        Friend Shared PropertyCodeAH As Long
        Friend Shared PropertyCodeAI As Long
        Friend Shared PropertyCodeAJ As Long
        Friend Shared PropertyCodeAK As Long
        Friend Shared PropertyCodeAL As Long
        Friend Shared PropertyCodeAM As Long
        Friend Shared PropertyCodeAN As Long
        ''' <summary>
        ''' ProductTypeCode through LeafTypeCode hold entity codes returned by Engine.GetEntity in
        ''' ReadModelProperties. Like any Long field, they read as 0 until that method has run.
        ''' </summary>
        Friend Shared ProductTypeCode As Long
        Friend Shared MappedTypeCode As Long
        Friend Shared PropertyCodeAQ As Long
        Friend Shared MatrixTypeCode As Long
        Friend Shared PropertyCodeAS As Long
        Friend Shared PropertyCodeAT As Long
        Friend Shared PropertyCodeAU As Long
        Friend Shared PropertyCodeAV As Long
        Friend Shared LeafTypeCode As Long
        ''' <summary>
        ''' PropertyCodeAX through ExtentKey hold property codes returned by
        ''' Engine.GetPropertyByName in ReadModelProperties.
        ''' </summary>
        Friend Shared PropertyCodeAX As Long
        Friend Shared PropertyCodeAY As Long
        Friend Shared ChildCountKey As Long
        Friend Shared MatrixKey As Long
        Friend Shared PropertyCodeBB As Long
        Friend Shared NestedKey As Long
        Friend Shared ChildrenKey As Long
        Friend Shared ChildIdsKey As Long
        Friend Shared LongKeyA As Long
        Friend Shared PropertyCodeBG As Long
        Friend Shared PropertyCodeBH As Long
        Friend Shared IdKey As Long
        Friend Shared HandleKey As Long
        Friend Shared ColorKey As Long
        Friend Shared PropertyCodeBL As Long
        Friend Shared ItemKey As Long
        Friend Shared ItemIndexKey As Long
        Friend Shared PropertyCodeBO As Long
        Friend Shared PropertyCodeBP As Long
        Friend Shared PropertyCodeBQ As Long
        Friend Shared PropertyCodeBR As Long
        Friend Shared PropertyCodeBS As Long
        Friend Shared OffsetXKey As Long
        Friend Shared OffsetYKey As Long
        Friend Shared OffsetZKey As Long
        Friend Shared PropertyCodeBW As Long
        Friend Shared AxisXKey As Long
        Friend Shared AxisYKey As Long
        Friend Shared AxisZKey As Long
        Friend Shared PropertyCodeCA As Long
        Friend Shared PropertyCodeCB As Long
        Friend Shared PropertyCodeCC As Long
        Friend Shared ExtentKey As Long
        ''' <summary>
        ''' BlockingCollection lets threads add and take GeometryItem objects concurrently. A Take
        ''' call blocks until an item arrives, or throws once adding has been completed and the
        ''' collection is empty.
        ''' </summary>
        Friend Shared PendingGeometryQueue As BlockingCollection(Of GeometryItem)
        Friend Shared InputQueue As BlockingCollection(Of GeometryItem)
        Friend Shared OutputItems As BlockingCollection(Of GeometryItem)
        Friend Shared PendingTextureQueue As BlockingCollection(Of GeometryItem)
        ''' <summary>
        ''' This is a fixed array of 255 slots, indices 0 to 254. Each slot maps a Long key to a
        ''' thread-safe map from SimilarReferenceGeometry to GeometryItem. Array slots start as
        ''' Nothing, so each dictionary must be created before it is used.
        ''' </summary>
        Private Shared GeometryCacheByModel(254) As Dictionary(Of Long, ConcurrentDictionary(Of SimilarReferenceGeometry, GeometryItem))
        Private Shared CoordinateBuffer As Double()
        Private Shared ColorBuffer As Double()
        ''' <summary>
        ''' ConcurrentDictionary permits reads and writes from several threads without external
        ''' locking, but a value factory passed to GetOrAdd may run more than once for the same key.
        ''' </summary>
        Private Shared GeometryKeyByItem As ConcurrentDictionary(Of ItemId, Geometry3DItemKey)
        Private Shared ItemKeyByGeometry As ConcurrentDictionary(Of SimilarReferenceGeometry, Geometry3DItemKey)
        Private Shared MappedItemCache As ConcurrentDictionary(Of Long, MappedItemInfo)
        Private Shared AppearanceOverrideCache As ConcurrentDictionary(Of Long, Appearance3DNodeOverride)
        Private Shared IsSurfaceEnabled As Boolean
        Private Shared IsMeshEnabled As Boolean
        Private Shared IsLineEnabled As Boolean
        Private Shared IsOptimizationEnabled As Boolean
        Private Shared ExportFlags2 As Long
        Private Shared PolygonCruncher As PolygonCruncherWrapper.MyPolygonCruncher
        Private Shared Geometry3D As ReferenceGeometry3D
        Private Shared Geometry2D As ReferenceGeometry2D
        Private Shared DataTable As Table
        Private Shared PropertyTable As Table
        ''' <summary>
        ''' ReadModelProperties sets both units. If either one is Nothing, ConvertUnits is False.
        ''' </summary>
        Private Shared SourceUnit As LengthUnit
        Private Shared TargetUnit As LengthUnit
        Private Shared ConvertUnits As Boolean
        ''' <summary>
        ''' CountdownEvent.Wait returns only after Signal has been called as many times as the
        ''' current count.
        ''' </summary>
        Friend Shared PendingLoadSignal As System.Threading.CountdownEvent
        Private Shared ScaleFactor As Double
        Private Shared ChunkBuffers As List(Of Byte())
        Private Shared FirstGeometryItem As GeometryItem
        Private Shared RootNode As GeometryItem
        Private Shared PrimaryBufferIndex As Integer
        Private Shared SecondaryBufferIndex As Integer

        ''' <summary>
        ''' The ChunkCallback delegate is marshaled as a native function pointer. The delegate
        ''' instance must stay referenced for as long as the native side can call it, or the garbage
        ''' collector may reclaim it. SuppressUnmanagedCodeSecurity skips the security stack walk on
        ''' each call.
        ''' </summary>
        <System.Security.SuppressUnmanagedCodeSecurity>
        Private Declare Function SaveInstanceTree Lib "IFCEngine.dll" Alias "SaveInstanceTreeS" _
    (ByVal i As Long, <MarshalAs(UnmanagedType.FunctionPtr)> ByVal fileName As ChunkCallback, ByVal otl As Long) As Long

        ''' <summary>
        ''' The parameter named fileName is actually a NativeSizeQuery delegate marshaled as a
        ''' function pointer, so the same lifetime rule as for SaveInstanceTree applies.
        ''' </summary>
        <System.Security.SuppressUnmanagedCodeSecurity>
        Private Declare Function OpenModel Lib "IFCEngine.dll" Alias "OpenModelS" (<MarshalAs(UnmanagedType.FunctionPtr)> ByVal fileName As NativeSizeQuery) As Long

        ''' <summary>
        ''' This maps to owlBuildInstance. Because pId is ByRef, the native function writes its
        ''' result into the caller's variable.
        ''' </summary>
        <System.Security.SuppressUnmanagedCodeSecurity>
        Private Declare Sub BuildInstance Lib "IFCEngine.dll" Alias "owlBuildInstance" (ByVal modelID As Long, ByVal entityInstanceHandle As Long, ByRef pId As Long)

        ''' <summary>
        ''' The constructor is private and empty, so no instance can be created from outside the
        ''' class. All state and behavior are Shared.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' This method prepares the shared lookup state for one model. The steps keep this order
        ''' because every GetEntity and GetPropertyByName call below takes ModelHandle as its model
        ''' argument. Calling the method again overwrites the units, the conversion flag, the
        ''' resolved codes and ExportFlags, so they describe the last model read.
        ''' </summary>
        Friend Shared Sub ReadModelProperties(ByVal i As Long, ByVal model As Model, ByVal lu As LengthUnit, ByVal DisplayUnit As LengthUnit)

            ' ModelHandle is passed to ListAccessor.GetValue together with i. It has to hold the
            ' engine's model before the lookups that follow.
            ListAccessor.GetValue(i, ModelHandle)

            SourceUnit = lu

            TargetUnit = DisplayUnit

            ' Conversion is turned on only when both units are present and differ. If lu is
            ' Nothing, or DisplayUnit IsEqualTo lu, ConvertUnits ends up False. For example,
            ' metres as the source and millimetres as the display unit give True. A Nothing
            ' display unit gives False, even though the two values differ.
            If Not SourceUnit Is Nothing AndAlso Not TargetUnit Is Nothing AndAlso Not SourceUnit.IsEqualTo(TargetUnit) Then
                ConvertUnits = True
            Else
                ConvertUnits = False
            End If

            ' Each name is taken from StringTable by index and turned into a pinned UTF-8 address.
            ' That address goes to Engine.GetEntity, and the returned code is kept in a Shared
            ' field for reuse.
            ProductTypeCode = Engine.GetEntity(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(1598)))
            MappedTypeCode = Engine.GetEntity(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(1630)))
            PropertyCodeAQ = Engine.GetEntity(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(1654)))
            MatrixTypeCode = Engine.GetEntity(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(1670)))
            PropertyCodeAS = Engine.GetEntity(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(1714)))
            PropertyCodeAT = Engine.GetEntity(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(1762)))
            PropertyCodeAU = Engine.GetEntity(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(1796)))
            PropertyCodeAV = Engine.GetEntity(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(1832)))
            LeafTypeCode = Engine.GetEntity(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(1852)))
            ' From here on, names are resolved with Engine.GetPropertyByName. This yields property
            ' codes rather than entity codes, still against ModelHandle.
            ChildCountKey = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(1876)))
            MatrixKey = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(1904)))
            ' This name, like a few others below, goes through GetUtf8PinnedAddressFromObject
            ' instead of GetUtf8PinnedAddress. The result is still passed as the name address.
            PropertyCodeBB = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddressFromObject(StringTable.GetString(1920)))
            NestedKey = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddressFromObject(StringTable.GetString(1946)))
            ChildrenKey = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(1974)))
            ChildIdsKey = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(1990)))
            LongKeyA = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(2008)))
            PropertyCodeBG = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(2030)))
            PropertyCodeBH = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(2072)))
            PropertyCodeAX = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(2120)))
            PropertyCodeAY = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(2146)))
            IdKey = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(2174)))
            HandleKey = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddressFromObject(StringTable.GetString(2194)))
            ColorKey = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(2208)))
            ' Here the string comes from GetStringResource and is cast with DirectCast. DirectCast
            ' throws InvalidCastException if the resource is not a String.
            PropertyCodeBL = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(DirectCast(GetStringResource(2226), String)))
            ItemKey = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(2244)))
            ItemIndexKey = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(2264)))
            PropertyCodeBO = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(DirectCast(GetStringResource(2284), String)))
            PropertyCodeBP = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(2290)))
            PropertyCodeBQ = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(2296)))
            PropertyCodeBR = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(2302)))
            PropertyCodeBS = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(DirectCast(GetStringResource(2308), String)))
            OffsetXKey = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(2318)))
            OffsetYKey = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(DirectCast(GetStringResource(2328), String)))
            OffsetZKey = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(2338)))
            PropertyCodeBW = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(2348)))
            AxisXKey = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(2358)))
            AxisYKey = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(2368)))
            AxisZKey = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(DirectCast(GetStringResource(2378), String)))
            PropertyCodeCA = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(2388)))
            PropertyCodeCB = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(2398)))
            PropertyCodeCC = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(2408)))
            ' ExtentKey is the last property code resolved. After it, only the rounding precision
            ' remains to be set.
            ExtentKey = Engine.GetPropertyByName(ModelHandle, GetUtf8PinnedAddress(StringTable.GetString(2418)))

            'geometry precision
            ExportFlags = Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers.ActorHelper.GetRoundingDecimalsForGeometryOptimization(model)

        End Sub

    End Class
End Namespace
