' Reads cell text and collects actor normals for a bucket. isObjectContent turns the
' m_ColumnIdentity cell of a row view into text according to the column's type.
' GetNormalsForSelected and GetNormalsForVisible fill one dictionary, keyed by actor key text,
' from m_ActorKeyValues3D and m_ActorKeyValuesView1. Both use GetActorNormal with the given centre
' point. SetupMaterialOverrides applies a colour only to actors without a material.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

' Members of Bucket3D.CentreAndCounts from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public Class Bucket3D

    ''' <summary>
    ''' Returns True with Value set to text only when the column exists and holds a readable value
    ''' of a handled type.
    ''' </summary>
    Private Function isObjectContent(rowView As DataModelView.RowView,
ByRef Value As String) As Boolean

        Dim column As DataModel.ColumnBase
        Dim columnType As DataModel.Columns.ColumnType
        Dim booleanValue As DataModel.CellValues.BooleanValue
        Dim doubleValue As DataModel.CellValues.DoubleValue
        Dim integerValue As DataModel.CellValues.IntegerValue
        Dim measureValue As DataModel.CellValues.MeasureValue
        Dim stringValue As String

        isObjectContent = False

        If rowView.View.DataModel.Columns.Contains(m_ColumnIdentity.Key) Then

            column = CType(rowView.View.DataModel.Columns(m_ColumnIdentity.Key), DataModel.ColumnBase)

            If column IsNot Nothing Then

                columnType = column.ColumnType

                ' Boolean, Double, Integer, MeasureValue and String are converted to text.
                ' Datetime, Object and Empty fall through to the end.
                Select Case columnType

                    Case DataModel.Columns.ColumnType.[Boolean]

                        If CType(rowView.ModelRow.Helper, DataModel.Helpers.RowHelper).TryGetBooleanValue(column, booleanValue) Then
                            ' Boolean.ToString gives "True" or "False".
                            Value = booleanValue.Value.ToString
                            Return True
                        End If

                    Case DataModel.Columns.ColumnType.[Double]

                        If CType(rowView.ModelRow.Helper, DataModel.Helpers.RowHelper).TryGetDoubleValue(column, doubleValue) Then
                            ' Double.ToString uses the current culture, so 1.5 can appear as
                            ' "1,5".
                            Value = doubleValue.Value.ToString
                            Return True
                        End If

                    Case DataModel.Columns.ColumnType.[Integer]

                        If CType(rowView.ModelRow.Helper, DataModel.Helpers.RowHelper).TryGetIntegerValue(column, integerValue) Then
                            Value = integerValue.Value.ToString
                            Return True
                        End If

                    Case DataModel.Columns.ColumnType.MeasureValue

                        If CType(rowView.ModelRow.Helper, DataModel.Helpers.RowHelper).TryGetMeasureValue(column, measureValue) Then
                            Value = measureValue.ToDouble.ToString
                            Return True
                        End If

                    Case DataModel.Columns.ColumnType.[String]

                        stringValue = String.Empty
                        If CType(rowView.ModelRow.Helper, DataModel.Helpers.RowHelper).TryGetString(column, stringValue) Then
                            Value = stringValue
                            Return True
                        End If

                    ' These types, like a failed read in the branches above, reach the end of the
                    ' function. There Value becomes empty and the result is False.
                    Case DataModel.Columns.ColumnType.[Datetime], DataModel.Columns.ColumnType.[Object], DataModel.Columns.ColumnType.Empty

                    Case Else

                        ' An unlisted column type returns False but leaves Value as the caller
                        ' passed it.
                        Return False

                End Select

            End If

        End If

        Value = String.Empty
        Return False


    End Function

    ''' <summary>
    ''' This function gets the normals for every actor in the bucket.
    ''' Normals that are already in the map are not added again.
    ''' </summary>
    ''' <param name="viewport"></param>
    ''' <param name="normals"></param>
    ''' <param name="COG_X"></param>
    ''' <param name="COG_Y"></param>
    ''' <param name="COG_Z"></param>
    Public Sub GetNormalsForSelected(ByVal viewport As Integer,
                                     ByRef normals As Dictionary(Of String, BelriTroPoint),
                                     ByVal COG_X As Double,
                                     ByVal COG_Y As Double,
                                     ByVal COG_Z As Double
                                     )
        Dim normalX As Double
        Dim normalY As Double
        Dim normalZ As Double

        ' Get all the normals
        For Each actorKey As Integer In m_ActorKeyValues3D
            ' When GetActorNormal fails, the jump to nextActor skips that actor.
            If Not GetActorNormal(viewport, normalX, normalY, normalZ, COG_X, COG_Y, COG_Z, actorKey) Then
                GoTo nextActor
            End If

            ' An existing key is kept, so the first normal stored for an actor wins. Actor 42 is
            ' stored under "42".
            If Not normals.ContainsKey(actorKey.ToString) Then
                normals.Add(actorKey.ToString, New BelriTroPoint(0, normalX, normalY, normalZ, 0, 0, 0))
            End If
nextActor:

        Next


    End Sub

    ''' <summary>
    ''' This matches GetNormalsForSelected but walks m_ActorKeyValuesView1. Filling the same
    ''' dictionary after the selected pass keeps the selected actors' normals.
    ''' </summary>
    Public Sub GetNormalsForVisible(ByVal viewport As Integer,
                                     ByRef normals As Dictionary(Of String, BelriTroPoint),
                                     ByVal COG_X As Double,
                                     ByVal COG_Y As Double,
                                     ByVal COG_Z As Double
                                     )
        Dim RNormX As Double
        Dim RNormY As Double
        Dim RNormZ As Double

        ' Get all the normals
        For Each keyVisible As Integer In m_ActorKeyValuesView1
            If Not GetActorNormal(viewport, RNormX, RNormY, RNormZ, COG_X, COG_Y, COG_Z, keyVisible) Then
                GoTo nextActor
            End If

            If Not normals.ContainsKey(keyVisible.ToString) Then
                normals.Add(keyVisible.ToString, New BelriTroPoint(0, RNormX, RNormY, RNormZ, 0, 0, 0))
            End If
nextActor:

        Next


    End Sub

    ''' <summary>
    ''' This function sets up materials
    ''' </summary>
    ''' <param name="actorKey"></param>
    ''' <param name="actorMaterials"></param>
    Private Sub SetupMaterialOverrides(actorKey As Integer, actorMaterials As ActorMaterials)

        ' An actor that has a material gets no colour here.
        If actorMaterials.Material Is Nothing Then
            'set the color
            Me._3dscene.ApplyColor(actorKey, actorMaterials)
        End If

    End Sub

End Class
End Namespace
