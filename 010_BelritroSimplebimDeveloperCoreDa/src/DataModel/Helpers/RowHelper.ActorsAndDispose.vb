Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModel.Helpers
    Partial Public NotInheritable Class RowHelper

#Region "Private Fields"

        ''' <summary>
        ''' The dispose flag.
        ''' </summary>
        Private _disposed As Boolean


#End Region ' Private Fields

#Region "Public Methods"

        ''' <summary>
        ''' Removes the cell with the particular <paramref name="columnKey"/>
        ''' from the current <see cref="Row"/>.
        ''' </summary>
        ''' <param name="columnKey">
        ''' The column key of the cell to be removed.
        ''' </param>
        ''' <returns>
        ''' True, if the cell has been removed. False, otherwise.
        ''' </returns>
        Public Function RemoveCell(ByVal columnKey As String) As Boolean
            ' The lookup resolves the column first so that an unknown key returns False without
            ' touching the cells. The removal then uses the column's own Key rather than the
            ' argument as passed.
            Dim column As ColumnBase = _parentRow.Table.Columns(columnKey)
            If column Is Nothing Then Return False
            Return _parentRow.Cells.Remove(column.Key)
        End Function

        ''' <summary>
        ''' Try to get first Actor which positioned this Row.
        ''' </summary>
        ''' <param name="actor">
        ''' The actor to be set.
        ''' </param>
        ''' <returns>
        ''' True, if success, False otherwise.
        ''' </returns>
        Public Function TryGetFirstActor(ByRef actor As Actor3D) As Boolean
            Dim refGeometry As RowReferenceGeometry3D = Nothing

            ' Without 3D reference geometry on the model there are no actors to look up, so this
            ' returns False before asking the row.
            If Not _parentRow.Model.HasReferenceGeometry3D Then Return False

            If Not _parentRow.TryGetGeometryObjects3D(refGeometry) Then Return False

            ' Only the first actor key is tried, because the loop returns on its first pass. If
            ' that lookup fails, the result is False and later keys are ignored. DirectCast throws
            ' if Actors is not an Actor3DCollection.
            For Each actorKey As Actor3DKey In refGeometry.ActorKeys
                Return _parentRow.Model.ReferenceGeometry3D.Actors.TryGetActor(actorKey, actor)
            Next

            ' This is reached only when the row's reference geometry has no actor keys.
            Return False
        End Function

        ''' <summary>
        ''' Try to get Transformation of first Actor which positioned this Row;
        ''' on success method return transformation, and true,
        ''' on other case return false.
        ''' </summary>
        ''' <param name="transformation">
        ''' The matrix of transformation to be set.
        ''' </param>
        ''' <returns>
        ''' True, if success, False otherwise.
        ''' </returns>
        Public Function TryGetTransformationOfFirstActor( _
            ByRef transformation As Math.Double.Matrix4) As Boolean
            Dim actor As Actor3D = Nothing

            ' The Do block runs once. Each failed check exits to Return False, and success returns
            ' from inside, so it never repeats.
            Do
                If Not TryGetFirstActor(actor) Then Exit Do

                If Not actor.HasTransformation Then Exit Do

                transformation = New Math.Double.Matrix4(actor.TransformationMatrix)
                Return True
            Loop

            Return False
        End Function

        ''' <summary>
        ''' Try to get Transformation of first Actor which positioned this Row,
        ''' with its translation converted into the length unit of the model;
        ''' on failure method return false.
        ''' </summary>
        ''' <param name="transformation">
        ''' The matrix of transformation to be set.
        ''' </param>
        ''' <returns>
        ''' True, if success, False otherwise.
        ''' </returns>
        Public Function TryGetTransformationOfFirstActorInModelUnits( _
            ByRef transformation As Math.Double.Matrix4) As Boolean
            Dim actor As Actor3D = Nothing
            Dim rowModel As Model = _parentRow.Model

            ' AndAlso keeps actor from being read when no actor was found.
            If TryGetFirstActor(actor) AndAlso actor.HasTransformation Then
                transformation = New Math.Double.Matrix4(actor.TransformationMatrix)
                ' Only the translation is converted, at indices 12–14, the fourth column of a
                ' column-major 4x4. The rotation and scale parts have no length unit. For example,
                ' with reference geometry in millimetres and the model in metres, a translation of
                ' 2500 becomes 2.5.
                If Not (rowModel.ReferenceGeometry3D.LengthUnit = rowModel.Units.LengthUnit) Then
                    transformation.Get()(12) = Application.UnitUtility.ConvertMeasureValue( _
                        transformation.Get()(12), _
                        rowModel.ReferenceGeometry3D.LengthUnit, rowModel.Units.LengthUnit)
                    transformation.Get()(13) = Application.UnitUtility.ConvertMeasureValue( _
                        transformation.Get()(13), _
                        rowModel.ReferenceGeometry3D.LengthUnit, rowModel.Units.LengthUnit)
                    transformation.Get()(14) = Application.UnitUtility.ConvertMeasureValue( _
                        transformation.Get()(14), _
                        rowModel.ReferenceGeometry3D.LengthUnit, rowModel.Units.LengthUnit)
                End If
                Return True
            End If

            Return False
        End Function

#End Region ' Public Methods

#Region "Internal Methods"

        ''' <summary>
        ''' Clears <see cref="Row"/>.
        ''' </summary>
        Friend Sub Dispose()
            ' Calling Dispose again has no effect. Afterwards _parentRow is Nothing, so the other
            ' methods throw NullReferenceException.
            If IsDisposed Then Exit Sub

            _parentRow = Nothing
            _disposed = True
        End Sub
#End Region

#Region "Public Properties"

        ''' <summary>
        ''' Indicates whether object has already been disposed.
        ''' </summary>
        Public ReadOnly Property IsDisposed() As Boolean
            Get
                Return _disposed
            End Get
        End Property

#End Region ' Public Properties

    End Class ' End Class RowHelper

End Namespace
