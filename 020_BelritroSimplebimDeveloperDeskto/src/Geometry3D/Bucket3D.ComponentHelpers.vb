' Gives the rest of Bucket3D a flat set of forwarding helpers. Each one takes its inputs typed as
' Object, narrows them with DirectCast to the exact class the target member needs, and makes one
' call into the 3D component, the model view and its rows, units, the rewind history, or a
' framework type such as Stopwatch, Random or Thread. No helper keeps state of its own, so helpers
' interact only through the objects passed to them. Results returned as Object can be handed to
' another helper here whose cast expects that class. For example, GetModelRow feeds
' GetReferenceGeometry3D and GetRowHelper, which both cast to Row.
Option Strict Off
Option Explicit On

Imports Belritro.Simplebim.Developer.Core.Math.[Double]
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Basics
Imports Belritro.Simplebim.Developer.Core.Units
Imports System.Threading
Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Geometry3D
    Partial Public Class Bucket3D

        ''' <summary>
        ''' Every helper carries NoInlining, so the JIT keeps each one as its own call instead of
        ''' folding it into the caller. This one empties the collection in place, so the same
        ''' instance can be refilled through AddActorKey. An argument of another class raises
        ''' InvalidCastException, and Nothing fails on the Clear call with NullReferenceException.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub ClearActorKeys(ByVal collection As Object)
            DirectCast(collection, ActorKeyValueCollection).Clear()
        End Sub

        ''' <summary>
        ''' Passes viewport and id through unchanged with no range check, so any validation belongs
        ''' to I3DComponent. It pairs with SetComponentTransformation further down, which sets
        ''' explicit X, Y and Z values for the same viewport and id.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub ResetComponentTransformation(ByVal component As Object, ByVal viewport As Integer, ByVal id As Integer)
            DirectCast(component, I3DComponent).resetTransformation(viewport, id)
        End Sub

        ''' <summary>
        ''' Forwards one scalar offset to the component's frustum planes. Nothing is scaled or
        ''' clamped here, so units and sign are whatever I3DComponent defines.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub OffsetComponentFrustumPlanes(ByVal component As Object, ByVal offset As Double)
            DirectCast(component, I3DComponent).offsetFrustumPlanes(offset)
        End Sub

        ''' <summary>
        ''' No setter in this file calls CommitAllChanges itself. A caller that relies on committing
        ''' must call this after its color, material, transparency or visibility helpers.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub CommitComponentChanges(ByVal component As Object)
            DirectCast(component, I3DComponent).CommitAllChanges()
        End Sub

        ''' <summary>
        ''' The column only has to be an IdentityBase. The summing is done by RowViewBucket, and
        ''' HasSum, SumName and SumString below read properties of the same bucket instance.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub CalculateBucketSum(ByVal bucket As Object, ByVal column As Object)
            DirectCast(bucket, RowViewBucket).CalculateSum(DirectCast(column, IdentityBase))
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function BucketHasSum(ByVal bucket As Object) As Boolean
            Return DirectCast(bucket, RowViewBucket).HasSum
        End Function

        ''' <summary>
        ''' SumName and SumString come back as Object. They can go straight into ConcatTexts or
        ''' ToUpperText, which cast back to String.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetBucketSumName(ByVal bucket As Object) As Object
            Return DirectCast(bucket, RowViewBucket).SumName
        End Function

        ''' <summary>
        ''' Both inputs must be String or Nothing. VB's &amp; treats Nothing as an empty string, so
        ''' ConcatTexts(Nothing, "mm") gives "mm" rather than failing. A boxed Integer raises
        ''' InvalidCastException, because DirectCast does no conversion.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function ConcatTexts(ByVal first As Object, ByVal second As Object) As Object
            Return DirectCast(first, String) & DirectCast(second, String)
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetBucketSumString(ByVal bucket As Object) As Object
            Return DirectCast(bucket, RowViewBucket).SumString
        End Function

        ''' <summary>
        ''' Clipping planes are addressed per viewport, so this enables them only for the viewport
        ''' number given.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub EnableComponentClippingPlanes(ByVal component As Object, ByVal viewport As Integer)
            DirectCast(component, I3DComponent).EnableClippingPlanes(viewport)
        End Sub

        ''' <summary>
        ''' The same name string is what the remove, show, hide and select clipping plane helpers
        ''' below take for that viewport. Origin and normal must already be Vector3. The Boolean
        ''' result from the component is returned without being checked here.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function AddComponentClippingPlane(ByVal component As Object, ByVal viewport As Integer, ByVal name As Object, ByVal origin As Object, ByVal normal As Object) As Boolean
            Return DirectCast(component, I3DComponent).AddClippingPlane(viewport, DirectCast(name, String), DirectCast(origin, Vector3), DirectCast(normal, Vector3))
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function RemoveComponentClippingPlane(ByVal component As Object, ByVal viewport As Integer, ByVal name As Object) As Boolean
            Return DirectCast(component, I3DComponent).RemoveClippingPlane(viewport, DirectCast(name, String))
        End Function

        ''' <summary>
        ''' Only a Dictionary(Of String, Boolean) is accepted. Clear keeps the instance, so every
        ''' other reference to it sees it empty, and GetFlagDictionaryCount then returns 0.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub ClearFlagDictionary(ByVal dictionary As Object)
            DirectCast(dictionary, Dictionary(Of String, Boolean)).Clear()
        End Sub

        ''' <summary>
        ''' Show, hide and select all take the same viewport-and-name pair used when the plane was
        ''' added through AddComponentClippingPlane.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub ShowComponentClippingPlaneFrame(ByVal component As Object, ByVal viewport As Integer, ByVal name As Object)
            DirectCast(component, I3DComponent).ShowClippingPlaneFrame(viewport, DirectCast(name, String))
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub HideComponentClippingPlaneFrame(ByVal component As Object, ByVal viewport As Integer, ByVal name As Object)
            DirectCast(component, I3DComponent).HideClippingPlaneFrame(viewport, DirectCast(name, String))
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SelectComponentClippingPlane(ByVal component As Object, ByVal viewport As Integer, ByVal name As Object)
            DirectCast(component, I3DComponent).SelectClippingPlane(viewport, DirectCast(name, String))
        End Sub

        ''' <summary>
        ''' Hands the Boolean to the component's Measure call as is. Individual measurements are
        ''' added and removed by name through the two helpers below.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetComponentMeasure(ByVal component As Object, ByVal value As Boolean)
            DirectCast(component, I3DComponent).Measure(value)
        End Sub

        ''' <summary>
        ''' Each call returns a new random Guid that has no relation to earlier ones. This makes it
        ''' usable as a fresh name for a plane or a measurement.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function CreateGuid() As Guid
            Return Guid.NewGuid()
        End Function

        ''' <summary>
        ''' Like AddComponentClippingPlane, this keys the measurement by viewport and name and needs
        ''' two Vector3 end points. The component's Boolean result is passed back unchanged.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function AddComponentMeasurement(ByVal component As Object, ByVal viewport As Integer, ByVal name As Object, ByVal startPoint As Object, ByVal endPoint As Object) As Boolean
            Return DirectCast(component, I3DComponent).AddMeasurement(viewport, DirectCast(name, String), DirectCast(startPoint, Vector3), DirectCast(endPoint, Vector3))
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub RemoveComponentMeasurement(ByVal component As Object, ByVal viewport As Integer, ByVal name As Object)
            DirectCast(component, I3DComponent).RemoveMeasurement(viewport, DirectCast(name, String))
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetFlagDictionaryCount(ByVal dictionary As Object) As Integer
            Return DirectCast(dictionary, Dictionary(Of String, Boolean)).Count
        End Function

        ''' <summary>
        ''' With two arguments, this overload is chosen. The three-argument SetComponentVisibility
        ''' further down targets one id with a Boolean instead. AddToComponentVisibility and
        ''' RemoveFromComponentVisibility hand the same kind of collection to the component's add
        ''' and remove methods.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetComponentVisibility(ByVal component As Object, ByVal actors As Object)
            DirectCast(component, I3DComponent).setVisibility(DirectCast(actors, ActorKeyValueCollection))
        End Sub

        ''' <summary>
        ''' The view's filtered-in actors are returned as Object. They can be passed to
        ''' SetComponentVisibility or the add and remove visibility helpers, which cast to
        ''' ActorKeyValueCollection.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetFilteredInActors(ByVal view As Object) As Object
            Return DirectCast(view, ModelView).FilteredInActors
        End Function

        ''' <summary>
        ''' The returned table is consumed by GetTableRowClassifications and GetModelTable, which
        ''' both cast it to TableView.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetRowTable(ByVal row As Object) As Object
            Return DirectCast(row, RowView).Table
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetTableRowClassifications(ByVal table As Object) As Object
            Return DirectCast(table, TableView).RowClassifications
        End Function

        ''' <summary>
        ''' The two overloads differ only by the extra Boolean. It is forwarded untouched, and its
        ''' meaning is set by RowViewClassificationCollection.HasClassification.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function RowHasClassification(ByVal classifications As Object, ByVal classification As Object, ByVal row As Object) As Boolean
            Return DirectCast(classifications, RowViewClassificationCollection).HasClassification(DirectCast(classification, ClassificationBase), DirectCast(row, RowView))
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function RowHasClassification(ByVal classifications As Object, ByVal classification As Object, ByVal flag As Boolean, ByVal row As Object) As Boolean
            Return DirectCast(classifications, RowViewClassificationCollection).HasClassification(DirectCast(classification, ClassificationBase), flag, DirectCast(row, RowView))
        End Function

        ''' <summary>
        ''' The view row answers whether 3D reference geometry exists. The geometry itself is read
        ''' from the model row obtained through GetModelRow.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function RowHasReferenceGeometry3D(ByVal row As Object) As Boolean
            Return DirectCast(row, RowView).HasReferenceGeometry3D
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetModelRow(ByVal row As Object) As Object
            Return DirectCast(row, RowView).ModelRow
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetReferenceGeometry3D(ByVal modelRow As Object) As Object
            Return DirectCast(modelRow, Row).ReferenceGeometry3D
        End Function

        ''' <summary>
        ''' Reads HasGeometry from an Actor3D. A 2D actor or any other class raises
        ''' InvalidCastException.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function ActorHasGeometry(ByVal actor As Object) As Boolean
            Return DirectCast(actor, Actor3D).HasGeometry
        End Function

        ''' <summary>
        ''' The two AddActorKey overloads are picked by the key's compile-time type, Actor3DKey or
        ''' Actor2DKey. Both return whatever Boolean ActorKeyValueCollection.Add reports.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function AddActorKey(ByVal collection As Object, ByVal key As Actor3DKey) As Boolean
            Return DirectCast(collection, ActorKeyValueCollection).Add(key)
        End Function

        ''' <summary>
        ''' This is the 2D counterpart of RowHasReferenceGeometry3D, with GetReferenceGeometry2D
        ''' reading the geometry from the model row.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function RowHasReferenceGeometry2D(ByVal row As Object) As Boolean
            Return DirectCast(row, RowView).HasReferenceGeometry2D
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetReferenceGeometry2D(ByVal modelRow As Object) As Object
            Return DirectCast(modelRow, Row).ReferenceGeometry2D
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function AddActorKey(ByVal collection As Object, ByVal key As Actor2DKey) As Boolean
            Return DirectCast(collection, ActorKeyValueCollection).Add(key)
        End Function

        ''' <summary>
        ''' String.ToUpper uses the current culture, so results can differ between cultures. Under a
        ''' Turkish culture, "i" becomes a dotted capital I. Nothing raises NullReferenceException.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function ToUpperText(ByVal text As Object) As Object
            Return DirectCast(text, String).ToUpper()
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetFilteredInMotherRows(ByVal view As Object) As Object
            Return DirectCast(view, ModelView).FilteredInMotherRows
        End Function

        ''' <summary>
        ''' Rows must be a RowViewCollection. The view decides which actors those rows reference and
        ''' returns them as Object.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetActorsReferencedByRows(ByVal view As Object, ByVal rows As Object) As Object
            Return DirectCast(view, ModelView).GetActorsReferencedByRows(DirectCast(rows, RowViewCollection))
        End Function

        ''' <summary>
        ''' Chains with GetTableColumns. TableView.ModelTable gives the Table whose Columns are then
        ''' cast to TableColumnCollection in ColumnsContain and GetColumnByKey.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetModelTable(ByVal table As Object) As Object
            Return DirectCast(table, TableView).ModelTable
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetTableColumns(ByVal table As Object) As Object
            Return DirectCast(table, Table).Columns
        End Function

        ''' <summary>
        ''' Produces the IdentityKey used for lookups. ColumnsContain offers the membership test for
        ''' the same key that GetColumnByKey passes to the collection's indexer.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetIdentityKey(ByVal identity As Object) As IdentityKey
            Return DirectCast(identity, IdentityBase).Key
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function ColumnsContain(ByVal columns As Object, ByVal key As IdentityKey) As Boolean
            Return DirectCast(columns, TableColumnCollection).Contains(key)
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetColumnByKey(ByVal columns As Object, ByVal key As IdentityKey) As Object
            Return DirectCast(columns, TableColumnCollection)(key)
        End Function

        ''' <summary>
        ''' The typed cell getters below each accept only their own value class: BooleanValue,
        ''' DoubleValue, IntegerValue or MeasureValue. Any mismatch raises InvalidCastException.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetColumnType(ByVal column As Object) As ColumnType
            Return DirectCast(column, ColumnBase).ColumnType
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetRowHelper(ByVal modelRow As Object) As Object
            Return DirectCast(modelRow, Row).Helper
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetBooleanCellValue(ByVal cellValue As Object) As Boolean
            Return DirectCast(cellValue, BooleanValue).Value
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetDoubleCellValue(ByVal cellValue As Object) As Double
            Return DirectCast(cellValue, DoubleValue).Value
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetIntegerCellValue(ByVal cellValue As Object) As Integer
            Return DirectCast(cellValue, IntegerValue).Value
        End Function

        ''' <summary>
        ''' Returns the bare Double held by the MeasureValue. No unit is applied or converted here.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetMeasureCellValue(ByVal cellValue As Object) As Double
            Return DirectCast(cellValue, MeasureValue).Value
        End Function

        ''' <summary>
        ''' Fills an already allocated array from the static data attached to the field whose handle
        ''' is given. The runtime rejects an array whose layout does not fit that data.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub InitializeArrayData(ByVal array As Object, ByVal fieldHandle As RuntimeFieldHandle)
            RuntimeHelpers.InitializeArray(DirectCast(array, Array), fieldHandle)
        End Sub

        ''' <summary>
        ''' Returns the geometry's length unit as Object. GetUnitName casts it to DimensionalUnit,
        ''' and GetUnitConversionFactor casts it to UnitDefinitionBase.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetGeometryLengthUnit(ByVal geometry As Object) As Object
            Return DirectCast(geometry, ReferenceGeometryBase).LengthUnit
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetUnitName(ByVal unit As Object) As DimensionalUnitName
            Return DirectCast(unit, DimensionalUnit).UnitName
        End Function

        ''' <summary>
        ''' Reads the application-wide UnitUtility each time it is called. Callers pass the result
        ''' to GetUnitConversionFactor as its first argument.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetUnitUtility() As Object
            Return Belritro.Simplebim.Developer.Core.Application.UnitUtility
        End Function

        ''' <summary>
        ''' Both units must be UnitDefinitionBase instances. The factor is computed entirely by
        ''' UnitUtility.GetConversionFactor and returned unchanged.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetUnitConversionFactor(ByVal utility As Object, ByVal fromUnit As Object, ByVal toUnit As Object) As Double
            Return DirectCast(utility, UnitUtility).GetConversionFactor(DirectCast(fromUnit, UnitDefinitionBase), DirectCast(toUnit, UnitDefinitionBase))
        End Function

        ''' <summary>
        ''' The owner must be a Windows Forms Form or Nothing. Message and caption must be String or
        ''' Nothing.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub ShowInfoMessage(ByVal message As Object, ByVal caption As Object, ByVal owner As Object)
            Messages.ShowInfo(DirectCast(message, String), DirectCast(caption, String), DirectCast(owner, System.Windows.Forms.Form))
        End Sub

        ''' <summary>
        ''' Returns the thread that runs this call. Used with SetThreadPriority, it changes the
        ''' caller's own priority.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetCurrentThread() As Object
            Return Thread.CurrentThread
        End Function

        ''' <summary>
        ''' The new priority stays on the thread until it is set again. A caller that changes it for
        ''' one task has to restore it afterwards.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetThreadPriority(ByVal thread As Object, ByVal priority As ThreadPriority)
            DirectCast(thread, Thread).Priority = priority
        End Sub

        ''' <summary>
        ''' Refreshes only the viewport number given, not the other viewports.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub RefreshComponentViewport(ByVal component As Object, ByVal viewport As Integer)
            DirectCast(component, I3DComponent).refreshViewport(viewport)
        End Sub

        ''' <summary>
        ''' Reset stops the stopwatch and sets its count to zero. Calling it before StartStopwatch
        ''' makes GetElapsedMilliseconds measure from that start only.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub ResetStopwatch(ByVal stopwatch As Object)
            DirectCast(stopwatch, Stopwatch).Reset()
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub StartStopwatch(ByVal stopwatch As Object)
            DirectCast(stopwatch, Stopwatch).Start()
        End Sub

        ''' <summary>
        ''' GetPointX, GetPointY and GetPointZ read one coordinate each from a BelriTroPoint.
        ''' Reading a whole point therefore takes three casts and three calls.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetPointX(ByVal point As Object) As Double
            Return DirectCast(point, BelriTroPoint).x
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetPointY(ByVal point As Object) As Double
            Return DirectCast(point, BelriTroPoint).y
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetPointZ(ByVal point As Object) As Double
            Return DirectCast(point, BelriTroPoint).z
        End Function

        ''' <summary>
        ''' Returns whatever the component reports for that viewport and id, typed as Object.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetComponentTransformation(ByVal component As Object, ByVal viewport As Integer, ByVal id As Integer) As Object
            Return DirectCast(component, I3DComponent).getTransformation(viewport, id)
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetActorTransformationMatrix(ByVal actor As Object) As Object
            Return DirectCast(actor, Actor3D).TransformationMatrix
        End Function

        ''' <summary>
        ''' Reads the values of a Matrix4, such as the one returned by GetActorTransformationMatrix.
        ''' SetComponentTransformationMatrix and SetComponentModelViewMatrix take a Matrix4 in the
        ''' other direction.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetMatrixValues(ByVal matrix As Object) As Object
            Return DirectCast(matrix, Matrix4).Get()
        End Function

        ''' <summary>
        ''' The Actor3DKey returned here fits the 3D overload of AddActorKey.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetActorKey(ByVal actor As Object) As Actor3DKey
            Return DirectCast(actor, Actor3D).Key
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetComponentTransformationMatrix(ByVal component As Object, ByVal viewport As Integer, ByVal id As Integer, ByVal matrix As Object)
            DirectCast(component, I3DComponent).SetTransformationMatrix(viewport, id, DirectCast(matrix, Matrix4))
        End Sub

        ''' <summary>
        ''' The axis and the angle are forwarded unchanged. No degree-to-radian conversion happens
        ''' here.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetComponentRotation(ByVal component As Object, ByVal viewport As Integer, ByVal id As Integer, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal degree As Double)
            DirectCast(component, I3DComponent).setRotation(viewport, id, X, Y, Z, degree)
        End Sub

        ''' <summary>
        ''' Reports whole elapsed milliseconds, so 1.8 ms of running time reads as 1.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetElapsedMilliseconds(ByVal stopwatch As Object) As Long
            Return DirectCast(stopwatch, Stopwatch).ElapsedMilliseconds
        End Function

        ''' <summary>
        ''' Clears a Dictionary(Of String, BelriTroPoint) in place. Other holders of the same
        ''' instance see it empty.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub ClearPointDictionary(ByVal dictionary As Object)
            DirectCast(dictionary, Dictionary(Of String, BelriTroPoint)).Clear()
        End Sub

        ''' <summary>
        ''' DateTime.Now is local wall-clock time and can jump when the clock or time zone changes.
        ''' The Stopwatch helpers above are the steady way to measure intervals.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetCurrentTime() As DateTime
            Return DateTime.Now
        End Function

        ''' <summary>
        ''' The upper bound is exclusive, so Next(1, 4) yields 1, 2 or 3. Equal bounds return
        ''' minValue, and a minValue above maxValue raises ArgumentOutOfRangeException.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function NextRandomNumber(ByVal random As Object, ByVal minValue As Integer, ByVal maxValue As Integer) As Integer
            Return DirectCast(random, Random).Next(minValue, maxValue)
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetMaterialDictionaryCount(ByVal dictionary As Object) As Integer
            Return DirectCast(dictionary, Dictionary(Of Integer, ActorMaterials)).Count
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetMaterial2D(ByVal materials As Object) As Object
            Return DirectCast(materials, ActorMaterials).Material2D
        End Function

        ''' <summary>
        ''' The material must already be a Double array. A Single array or a list raises
        ''' InvalidCastException, because DirectCast does no element conversion.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetComponentMaterialOverride(ByVal component As Object, ByVal id As Integer, ByVal material As Object, ByVal override As Boolean)
            DirectCast(component, I3DComponent).setMaterialOverride(id, DirectCast(material, Double()), override)
        End Sub

        ''' <summary>
        ''' Unlike most component helpers, the material, transparency, color and id-based visibility
        ''' setters take no viewport.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetComponentTransparency(ByVal component As Object, ByVal id As Integer, ByVal transparency As Double, ByVal override As Boolean)
            DirectCast(component, I3DComponent).setTransparency(id, transparency, override)
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetComponentMaterials(ByVal component As Object, ByVal id As Integer, ByVal materials As Object)
            DirectCast(component, I3DComponent).setMaterials(id, DirectCast(materials, ActorMaterials))
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetComponentColor(ByVal component As Object, ByVal id As Integer, ByVal color As System.Drawing.Color)
            DirectCast(component, I3DComponent).setColor(id, color)
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetComponentVisibility(ByVal component As Object, ByVal id As Integer, ByVal visible As Boolean)
            DirectCast(component, I3DComponent).setVisibility(id, visible)
        End Sub

        ''' <summary>
        ''' Adds the given collection to the component's visibility. RemoveFromComponentVisibility
        ''' takes the same kind of collection back out.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub AddToComponentVisibility(ByVal component As Object, ByVal actors As Object)
            DirectCast(component, I3DComponent).addToVisibility(DirectCast(actors, ActorKeyValueCollection))
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub RemoveFromComponentVisibility(ByVal component As Object, ByVal actors As Object)
            DirectCast(component, I3DComponent).removeFromVisibility(DirectCast(actors, ActorKeyValueCollection))
        End Sub

        ''' <summary>
        ''' Transformation and orientation are set per viewport and id from three doubles.
        ''' GetComponentOrientation reads the orientation back for the same pair.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetComponentTransformation(ByVal component As Object, ByVal viewport As Integer, ByVal id As Integer, ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
            DirectCast(component, I3DComponent).setTransformation(viewport, id, X, Y, Z)
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetComponentOrientation(ByVal component As Object, ByVal viewport As Integer, ByVal id As Integer, ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
            DirectCast(component, I3DComponent).setOrientation(viewport, id, X, Y, Z)
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetComponentOrientation(ByVal component As Object, ByVal viewport As Integer, ByVal id As Integer) As Object
            Return DirectCast(component, I3DComponent).getOrientation(viewport, id)
        End Function

        ''' <summary>
        ''' Checks a single actor by its integer id, where GetFilteredInActors returns the whole
        ''' filtered set.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function IsActorFilteredIn(ByVal view As Object, ByVal actorId As Integer) As Boolean
            Return DirectCast(view, ModelView).IsActorFilteredIn(actorId)
        End Function

        ''' <summary>
        ''' The item must be a RewindItem. RewindHistory and ForwardHistory then step through what
        ''' the Rewinder holds, and the two availability helpers report whether a step is possible.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub AddRewindItem(ByVal rewinder As Object, ByVal item As Object)
            DirectCast(rewinder, Rewinder).add(DirectCast(item, RewindItem))
        End Sub

        ''' <summary>
        ''' Control.ModifierKeys reads the Shift, Control and Alt state at the moment of the call,
        ''' not the state stored in any earlier input event.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetModifierKeys() As System.Windows.Forms.Keys
            Return System.Windows.Forms.Control.ModifierKeys
        End Function

        ''' <summary>
        ''' The projection mode applies to the whole component, because unlike the camera helpers
        ''' below it takes no viewport.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetComponentProjectionMode(ByVal component As Object, ByVal mode As ProjectionType)
            DirectCast(component, I3DComponent).setProjectionMode(mode)
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetComponentModelViewMatrix(ByVal component As Object, ByVal viewport As Integer, ByVal matrix As Object)
            DirectCast(component, I3DComponent).SetModelViewMatrix(viewport, DirectCast(matrix, Matrix4))
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetComponentZoomLevel(ByVal component As Object, ByVal viewport As Integer, ByVal zoomLevel As Double)
            DirectCast(component, I3DComponent).SetZoomLevel(viewport, zoomLevel)
        End Sub

        ''' <summary>
        ''' The rotation point must be a Vector3 and is set for one viewport only.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetComponentRotationPoint(ByVal component As Object, ByVal viewport As Integer, ByVal point As Object)
            DirectCast(component, I3DComponent).setRotationPoint(viewport, DirectCast(point, Vector3))
        End Sub

        ''' <summary>
        ''' Returns the Rewinder's own Boolean result. IsRewindAvailable lets a caller check before
        ''' stepping back.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function RewindHistory(ByVal rewinder As Object) As Boolean
            Return DirectCast(rewinder, Rewinder).rewind()
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function ForwardHistory(ByVal rewinder As Object) As Boolean
            Return DirectCast(rewinder, Rewinder).forward()
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function IsRewindAvailable(ByVal rewinder As Object) As Boolean
            Return DirectCast(rewinder, Rewinder).rewindAvailable()
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function IsForwardAvailable(ByVal rewinder As Object) As Boolean
            Return DirectCast(rewinder, Rewinder).forwardAvailable()
        End Function

        ''' <summary>
        ''' Math.Pow(10, -3) gives 0.001, and any value raised to 0 gives 1. A negative base with a
        ''' fractional exponent, such as Pow(-8, 1/3), returns NaN rather than -2.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function RaiseToPower(ByVal value As Double, ByVal exponent As Double) As Double
            Return System.Math.Pow(value, exponent)
        End Function

    End Class
End Namespace
