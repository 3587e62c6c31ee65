' The partial ModelView class resolves 3D appearance for a view and maps actor keys to the rows
' that own them. Color and transparency are read from the view's own override first and fall back
' to the model when the override does not define them. The Rows dictionary, filled by InsertRow,
' holds one row per actor key, and the actor queries read it through table membership, table and
' row filtering, classifications and in-scope rows. Every public member calls CheckDisposed first.
Imports System.Drawing
Imports System.Globalization
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView

    Partial Public MustInherit Class ModelView
        Implements IDisposable
        Implements Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.IWithAppearance3D
        Implements System.IComparable(Of ModelView)

        ''' <summary>
        ''' Maps each actor key to its mother row. When a key is inserted again, the row that was
        ''' inserted first stays.
        ''' </summary>
        Private Rows As Dictionary(Of ActorKey, RowView)
        ''' <summary>
        ''' Counts duplicate insertions across all calls and is never reset here. It limits how much
        ''' InsertRow traces.
        ''' </summary>
        Private RowCounter As Integer
        Private Const MaxRowCounter As Integer = 100

#Region "Appearance"

        Public Sub SetAppearance3DOverride(ByVal key As String) Implements ReferenceGeometry.IWithAppearance3D.SetAppearance3DOverride

            Me.CheckDisposed()

            ' Null and empty keys are both rejected before the cube lookup.
            If String.IsNullOrEmpty(key) Then
                Throw New ArgumentException("Key must not be empty, unable to set an override.", "key")
            End If

            ' The override is looked up by key among the cube's 3D appearances.
            With Me.Model.Cube.Appearances3D

                If Not .ContainsKey(key) Then
                    Throw New ArgumentException("Appearance3D with '" & key & "' coul not be found in model.Appearance3Ds, unable to set an override.", "key")
                End If

                ' The event is raised only after the key has been validated and before the field
                ' changes. A failed lookup therefore raises nothing, and listeners still see the
                ' previous override.
                Me.RaiseBeforeModelViewConfigurationChanged()

                Me._Appearance3DOverride = .Item(key)

            End With

        End Sub

        Public Sub RemoveAppearance3DOverride() Implements ReferenceGeometry.IWithAppearance3D.RemoveAppearance3DOverride

            Me.CheckDisposed()

            ' Removing when no override is set raises no event.
            If Me._Appearance3DOverride IsNot Nothing Then
                Me.RaiseBeforeModelViewConfigurationChanged()
                Me._Appearance3DOverride = Nothing
            End If

        End Sub

        Public Function TryGetAppearance3DColor(ByRef color As System.Drawing.Color) As Boolean Implements ReferenceGeometry.IWithAppearance3D.TryGetAppearance3DColor

            Me.CheckDisposed()

            ' The override wins per property. For example, an override that defines only
            ' transparency makes color come from the model while transparency comes from the
            ' override.
            If Me.TryGetOwnAppearance3DColor(color) Then
                Return True
            Else
                Return Me.Model.TryGetAppearance3DColor(color)
            End If

        End Function

        Friend Function TryGetOwnAppearance3DColor(ByRef color As Color) As Boolean

            Me.CheckDisposed()

            If Me.HasAppearance3DOverride AndAlso Me.Appearance3DOverride.DefinesColor Then
                color = Me.Appearance3DOverride.Color
                Return True
            Else
                Return False
            End If

        End Function

        Public Function TryGetAppearance3DTransparency(ByRef transparency As Transparency) As Boolean Implements ReferenceGeometry.IWithAppearance3D.TryGetAppearance3DTransparency

            Me.CheckDisposed()

            If Me.TryGetOwnAppearance3DTransparency(transparency) Then
                Return True
            Else
                Return Me.Model.TryGetAppearance3DTransparency(transparency)
            End If

        End Function

        ''' <summary>
        ''' Unlike the color counterpart, this method does not call CheckDisposed.
        ''' </summary>
        Friend Function TryGetOwnAppearance3DTransparency(ByRef transparency As Transparency) As Boolean

            If Me.HasAppearance3DOverride AndAlso Me.Appearance3DOverride.DefinesTransparency Then
                transparency = Me.Appearance3DOverride.Transparency
                Return True
            Else
                Return False
            End If

        End Function

#End Region

#Region "Actor controls"

        Public ReadOnly Property FilteredInMotherRows As RowViewCollection
            Get

                Me.CheckDisposed()

                Dim returnValue As New RowViewCollection

                ' Several actor keys can map to the same row, so rows already added are skipped by
                ' row key. A row whose table is no longer among this view's tables is left out
                ' even if it is filtered in.
                For Each item In Me.Rows
                    Dim row As RowView = item.Value
                    Dim table As TableView = row.Table
                    If Me.TablesByKey.ContainsKey(table.Key) AndAlso table.FilteredInRows.Contains(row) AndAlso Not returnValue.Contains(row.Key) Then
                        returnValue.Add(row)
                    End If
                Next

                Return returnValue

            End Get
        End Property


        Public ReadOnly Property InScopeActors(ByVal exclude As ClassificationBase) As ActorKeyCollection
            Get

                Me.CheckDisposed()

                ' With no classification to exclude, every mapped actor is in scope, including
                ' those whose rows are filtered out.
                If exclude Is Nothing Then
                    Return New ActorKeyCollection(Me.Rows.Keys)
                End If

                Dim actorKeys As New ActorKeyCollection

                For Each item In Me.Rows

                    Dim row As RowView = item.Value
                    Dim table = row.Table

                    ' An actor is kept only if neither its table nor its individual row carries
                    ' the excluded classification.
                    If Not table.Classifications.Contains(exclude.Key) Then
                        If Not table.RowClassifications.HasClassification(exclude, row) Then
                            actorKeys.Add(item.Key)
                        End If
                    End If

                Next

                Return actorKeys

            End Get
        End Property

        ''' <summary>
        ''' The base view accepts every actor. Derived views override this to narrow
        ''' IsActorFilteredIn after table and row filtering have passed.
        ''' </summary>
        Protected Overridable Function ActorFilter(ByVal key As ActorKey, ByVal row As RowView) As Boolean

            Return True

        End Function


        Public ReadOnly Property IsActorFilteredIn(key As ActorKey) As Boolean
            Get

                Me.CheckDisposed()

                Dim returnValue As Boolean = False
                Dim row As RowView = Nothing

                ' An unknown actor, a table rejected by table filtering, or a row filtered out by
                ' its table all give False. ActorFilter is consulted only when all of these pass.
                If Not Me.Rows.TryGetValue(key, row) Then
                    Return False
                End If

                Dim table As TableView = row.Table

                If Not Me.TableFilteringAllows(table) Then
                    Return False
                End If

                If table.IsRowFilteredIn(row) Then
                    Return Me.ActorFilter(key, row)
                Else
                    Return returnValue
                End If

            End Get
        End Property

        Public Overridable ReadOnly Property PickSolvers As PickSolverCollection
            Get

                Me.CheckDisposed()

                ' The base view returns a new, empty collection on each call.
                Return New PickSolverCollection

            End Get
        End Property

        Friend Sub InsertRow(key As ActorKey, row As RowView)

            ' On a duplicate key the existing row is kept and the new one is discarded. Calls 1 to
            ' 99 trace both table names, call 100 traces one marker line, and later calls trace
            ' nothing.
            If Me.Rows.ContainsKey(key) Then

                Me.RowCounter += 1

                If Me.RowCounter = MaxRowCounter Then
                    Trace.WriteLine("Exit loop df 909" & MaxRowCounter.ToString)
                ElseIf Me.RowCounter < MaxRowCounter Then
                    Dim message As String = String.Format(CultureInfo.InvariantCulture, "Item already in rows. Existing table: {0}, new table: {1}.", Me.Rows(key).Table.Name, row.Table.Name)
                    Trace.WriteLine(message)
                End If

            Else

                Me.Rows.Add(key, row)

            End If

        End Sub

        Public Function GetActorMotherRow(ByVal actor As ActorKey) As RowView

            Me.CheckDisposed()

            Dim motherRow As RowView = Nothing

            Me.Rows.TryGetValue(actor, motherRow)

            If motherRow IsNot Nothing Then
                ' A mapped row that its table no longer counts as in scope is treated as having no
                ' mother row, so Nothing is returned.
                If Not motherRow.Table.InScopeRows.Contains(motherRow.Key) Then
                    motherRow = Nothing
                End If
            End If

            Return motherRow

        End Function

        Public Function GetActorMotherRows(ByVal actors As ActorKeyCollection) As RowViewCollection

            Me.CheckDisposed()

            Dim returnValue As New RowViewCollection

            Dim row As RowView

            For Each key In actors
                row = Me.GetActorMotherRow(key)
                ' Actors without an in-scope mother row are skipped. A row shared by several
                ' actors appears once, at the position of the first actor that maps to it.
                If row IsNot Nothing AndAlso Not returnValue.Contains(row.Key) Then
                    returnValue.Add(row)
                End If
            Next

            Return returnValue

        End Function

#End Region

    End Class

End Namespace
