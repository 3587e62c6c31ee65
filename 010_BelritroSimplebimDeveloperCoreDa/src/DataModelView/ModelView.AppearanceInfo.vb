Option Strict On
Option Explicit On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace DataModelView

    Partial Public MustInherit Class ModelView
        Implements IDisposable
        Implements ReferenceGeometry.IWithAppearance3D, ReferenceGeometry.IWithAppearance2D
        Implements IComparable(Of ModelView)

#Region "Members"

        ''' <summary>
        ''' Nothing means no override, and 2D appearance then comes from the parent model.
        ''' </summary>
        Private m_appearance2DOverride As ReferenceGeometry.Appearance2D

#End Region

#Region "Properties"

        ''' <summary>
        ''' Transparency override, if any, of this model view.
        ''' </summary>
        ''' <returns>Is there any transparency override for the model view.</returns>
        Friend Function TryGetTransparencyOverride(ByRef transparency As ReferenceGeometry.Transparency) As Boolean
            ' When this returns False, the ByRef transparency argument is left unchanged.
            If HasAppearance3DOverride Then
                If Appearance3DOverride.DefinesTransparency Then
                    transparency = Appearance3DOverride.Transparency
                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Get the resolved appearance info for this model view.
        ''' </summary>
        ''' <returns>Resolved appearance info.</returns>
        Public Function GetAppearance3DInfo() As ReferenceGeometry.Appearance3DInfo Implements ReferenceGeometry.IWithAppearance3D.GetAppearance3DInfo
            ' A new info is created on each call, so resolution always starts from empty.
            Dim info = New ReferenceGeometry.Appearance3DInfo()
            ResolveAppearance3DInfo(info)
            Return info
        End Function

        ''' <summary>
        ''' Provides the resolved appearance info.
        ''' </summary>
        ''' <param name="info">Extending info with appearance info.</param>
        Friend Sub ResolveAppearance3DInfo(ByRef info As ReferenceGeometry.Appearance3DInfo)
            If HasAppearance3DOverride Then
                Appearance3DOverride.ResolveInfo(info)
            End If

            ' The nearest appearance resolves first and fills the info. The parent model is asked
            ' only for what is still missing, so values from this view's override win over the
            ' model's.
            If info.DefinesAll Then
                Exit Sub
            End If

            Model.ResolveAppearance3DInfo(info)
        End Sub

        ''' <summary>
        ''' The interface member forwards to the Friend method so that both paths resolve in the
        ''' same order.
        ''' </summary>
        Private Sub IWithAppearance3D_ResolveAppearance3DInfo(ByRef info As ReferenceGeometry.Appearance3DInfo) Implements ReferenceGeometry.IWithAppearance3D.ResolveAppearance3DInfo
            ResolveAppearance3DInfo(info)
        End Sub


        ''' <summary>Tells if there is a parent object for the Appearance2D info.</summary>
        ''' <returns>boolean</returns>
        Public ReadOnly Property HasAppearance2DParent As Boolean Implements ReferenceGeometry.IWithAppearance2D.HasAppearance2DParent
            Get
                CheckDisposed()
                ' A model view always has a parent for 2D appearance, namely its Model.
                Return True
            End Get
        End Property

        ''' <summary>Parent IWithAppearance2D object in the inheritance hierarchy.</summary>
        ''' <returns>Model</returns>
        Public ReadOnly Property Appearance2DParent As ReferenceGeometry.IWithAppearance2D Implements ReferenceGeometry.IWithAppearance2D.Appearance2DParent
            Get
                CheckDisposed()
                Return Me.Model
            End Get
        End Property

#Region "IWithAppearance2D Members"

        ''' <summary>Tells if there is an Appearance2D override. Without one the IWithAppearance2D gets the appearance from its parent object.</summary>
        Public ReadOnly Property HasAppearance2DOverride As Boolean
            Get
                CheckDisposed()
                Return m_appearance2DOverride IsNot Nothing
            End Get
        End Property

        ''' <summary>The Appearance2D override, if any.</summary>
        ''' <returns>Appearance2D</returns>
        Public ReadOnly Property Appearance2DOverride As ReferenceGeometry.Appearance2D
            Get
                CheckDisposed()
                Return m_appearance2DOverride
            End Get
        End Property

        ''' <summary>Sets the default appearance of this object to an appearance from the project by known appearance Key.</summary>
        ''' <param name="key">Key of an appearance in the project.</param>
        Public Sub SetAppearance2DOverride(key As String) Implements ReferenceGeometry.IWithAppearance2D.SetAppearance2DOverride
            CheckDisposed()

            ' A null or empty key is rejected. Clearing the override is done only through
            ' RemoveAppearance2DOverride.
            If String.IsNullOrEmpty(key) Then
                Throw New ArgumentException("Setting the same appearance as null is not the same as removing appearance completely.", "key")
            End If

            ' This check runs before the current override is cleared, so an unknown key throws and
            ' the existing override stays in place.
            If Not Model.Cube.Appearances2D.ContainsKey(key) Then
                Throw New ArgumentException($"Appearance with key [{key}] not in this poject.", "key")
            End If

            ' The old override is cleared before the new one is taken from the cube's 2D
            ' appearances.
            RemoveAppearance2DOverride()
            m_appearance2DOverride = Model.Cube.Appearances2D.Item(key)
        End Sub

        ''' <summary>Removes the default appearance of this object.</summary>
        Public Sub RemoveAppearance2DOverride() Implements ReferenceGeometry.IWithAppearance2D.RemoveAppearance2DOverride
            CheckDisposed()

            If m_appearance2DOverride IsNot Nothing Then
                m_appearance2DOverride = Nothing
            End If
        End Sub

        ''' <summary>CollectAppearance2DInfo implements the IWithAppearance2D Interface Method</summary>
        ''' <returns>Appearance2DInfo</returns>
        ''' <remarks>
        ''' Collects the appearance2D info for a actor to be passed to the rendering pipeline 
        ''' </remarks>
        Public Function GetAppearance2DInfo() As ReferenceGeometry.Appearance2DInfo Implements ReferenceGeometry.IWithAppearance2D.GetAppearance2DInfo
            Dim info = New ReferenceGeometry.Appearance2DInfo()
            ResolveAppearance2DInfo(info)
            Return info
        End Function

        ''' <summary>ResolveAppearance2DInfo calculates the Appearance2DInfo to be used</summary>
        ''' <param name="info">The info parameter represents the accumulated info of the structure calculated so far.</param>
        ''' <remarks>
        ''' Appearance info is collected by overriding to appearances, starting with the closest in the hierarchy and ending with the most generic of the appearances.
        ''' </remarks>
        Friend Sub ResolveAppearance2DInfo(ByRef info As ReferenceGeometry.Appearance2DInfo)
            If HasAppearance2DOverride Then
                Appearance2DOverride.ResolveInfo(info)
            End If

            ' Same order as the 3D case. The override fills first, and the model fills only the
            ' gaps left, so the override keeps precedence.
            If info.DefinesAll Then
                Exit Sub
            End If

            Model.ResolveAppearance2DInfo(info)
        End Sub

        Private Sub IWithAppearance2D_ResolveAppearance2DInfo(ByRef info As ReferenceGeometry.Appearance2DInfo) Implements ReferenceGeometry.IWithAppearance2D.ResolveAppearance2DInfo
            ResolveAppearance2DInfo(info)
        End Sub

#End Region

#Region "Filtering Mechanism"

        ''' <summary>
        ''' These collections are keyed by an Integer that is also used as the actor key when
        ''' looking up geometry actors.
        ''' </summary>
        Private m_filteredInMotherRows3D As FilteredInRowCollection
        Private m_filteredInMotherRows2D As FilteredInRowCollection


        ''' <summary>
        ''' Rows filtered in for this model view including 3D tables only.
        ''' </summary>
        Public ReadOnly Property FilteredInMotherRows3D As RowViewCollection
            Get
                CheckDisposed()
                Return GetFilteredInMotherRows(m_filteredInMotherRows3D)
            End Get
        End Property

        ''' <summary>
        ''' Rows filtered in for this model view including 2D tables only.
        ''' </summary>
        Public ReadOnly Property FilteredInMotherRows2D As RowViewCollection
            Get
                CheckDisposed()
                Return GetFilteredInMotherRows(m_filteredInMotherRows2D)
            End Get
        End Property

        ''' <summary>
        ''' A row is kept only if its mother table is filtered into this view and the row is still
        ''' among that table's filtered-in rows. Rows whose Id was already added in this call are
        ''' skipped.
        ''' </summary>
        Private Function GetFilteredInMotherRows(filteredInMotherRows As FilteredInRowCollection) As RowViewCollection
            Dim rowViews As New RowViewCollection
            For Each r As KeyValuePair(Of Integer, RowView) In filteredInMotherRows
                Dim rowView As RowView = r.Value
                Dim motherTable As TableView = rowView.Table

                If Not FilteredInTables.Contains(motherTable.ModelTable) Then Continue For

                If Not motherTable.FilteredInRows.Contains(rowView) Then Continue For

                If rowViews.Contains(rowView.KeyValue) Then Continue For

                rowViews.Add(rowView)
            Next
            Return rowViews
        End Function

#End Region

        Public ReadOnly Property InScopeActors3D As Query.Actor3DKeyCollection
            Get
                Dim a As ReferenceGeometry.Actor3D = Nothing

                CheckDisposed()

                Dim inScope As New Query.Actor3DKeyCollection()

                ' Without 3D geometry the result is an empty collection, never Nothing.
                If Not Model.HasReferenceGeometry3D Then
                    Return inScope
                End If

                Dim actor3DCollection As ReferenceGeometry.Actor3DCollection
                actor3DCollection = Model.ReferenceGeometry3D.Actors

                For Each r As KeyValuePair(Of Integer, RowView) In m_filteredInMotherRows3D
                    ' A row counts only if a 3D actor exists under its key and that actor has
                    ' geometry.
                    If Not actor3DCollection.TryGetActor(r.Key, a) Then
                        Continue For
                    End If

                    If Not a.HasGeometry Then
                        Continue For
                    End If

                    inScope.Add(New Identification.Actor3DKey(r.Key))
                Next
                Return inScope
            End Get
        End Property

        Public ReadOnly Property InScopeActors2D As Query.Actor2DKeyCollection
            Get
                Dim a As ReferenceGeometry.Actor2D = Nothing

                CheckDisposed()

                Dim inScope As New Query.Actor2DKeyCollection()

                If Not Model.HasReferenceGeometry2D Then
                    Return inScope
                End If

                Dim actor2DCollection As ReferenceGeometry.Actor2DCollection
                actor2DCollection = Model.ReferenceGeometry2D.Actors

                For Each r As KeyValuePair(Of Integer, RowView) In m_filteredInMotherRows2D
                    ' A 2D actor counts as soon as it is found under the row key. No geometry
                    ' check is made here.
                    If Not actor2DCollection.TryGetActor(r.Key, a) Then
                        Continue For
                    End If

                    inScope.Add(New Identification.Actor2DKey(r.Key))
                Next
                Return inScope
            End Get
        End Property

        Public ReadOnly Property InScopeActors3D(exclude As Identification.ClassificationBase) As Query.Actor3DKeyCollection
            Get
                Dim a As ReferenceGeometry.Actor3D = Nothing

                CheckDisposed()

                ' A null classification means nothing is left out, so this gives the same set as
                ' the parameterless InScopeActors3D.
                If exclude Is Nothing Then
                    Return Me.InScopeActors3D
                End If

                Dim inScopeObjects3D As New Query.Actor3DKeyCollection()

                If Not Model.HasReferenceGeometry3D Then
                    Return inScopeObjects3D
                End If

                Dim actor3DCollection As ReferenceGeometry.Actor3DCollection
                actor3DCollection = Model.ReferenceGeometry3D.Actors

                For Each r As KeyValuePair(Of Integer, RowView) In m_filteredInMotherRows3D
                    Dim key As Integer = r.Key
                    Dim rowView As RowView = r.Value
                    Dim tableView As TableView = rowView.Table

                    ' As InScopeActors2D(exclude): rows of a table classified with the excluded
                    ' classification, and rows the classification covers even in part, are dropped.
                    If tableView.Classifications.Contains(exclude.Key) Then Continue For
                    If tableView.RowClassifications.HasClassification(exclude, True, rowView) Then Continue For
                    If Not actor3DCollection.TryGetActor(key, a) Then Continue For
                    If Not a.HasGeometry Then Continue For

                    inScopeObjects3D.Add(New Identification.Actor3DKey(key))
                Next

                Return inScopeObjects3D
            End Get
        End Property

#End Region


        ''' <summary>
        ''' Actors in scope of this model view.
        ''' </summary>
        Public ReadOnly Property InScopeActors As Identification.ActorKeyValueCollection
            Get
                ' The disposed check happens inside the InScopeActors3D and InScopeActors2D
                ' getters.
                Return New Identification.ActorKeyValueCollection(InScopeActors3D, InScopeActors2D)
            End Get
        End Property
    End Class
End Namespace
