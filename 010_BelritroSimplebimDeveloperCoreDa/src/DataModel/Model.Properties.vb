' Routes change notifications for a model and exposes its key, name, address, settings and unit
' objects. Row-group changes on non-temporary groups go first to every model view. Those changes,
' like actor changes, are then either raised as events or, while events are suspended, added to
' _collectedEvents when collecting is on and dropped otherwise. Name and Address are not held in
' fields; they live in the Metadata collection under fixed keys. The Friend constructor builds an
' empty model whose key comes from the shared NextKeyValue counter, and it creates the metadata,
' settings, unit objects and collections.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Settings
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Math


Namespace DataModel
    Partial Public NotInheritable Class Model
        Implements IDisposable, IWithAppearance3D, IWithAppearance2D, IComparable(Of Model)
        ''' <summary>
        ''' Assigned once in the constructor from the incremented shared counter and read through
        ''' KeyValue.
        ''' </summary>
        Private ReadOnly _keyValue As Integer
        Private _settings As ModelSettings
        Private _units As ModelUnits
        Private _userUnits As ModelUserUnits

#Region "Event raising"
        ''' <summary>
        ''' Passes a row-group property value change to every view. It then raises the change or
        ''' records it in _collectedEvents, depending on _eventsSuspended and _collectingEvents.
        ''' </summary>
        Friend Sub OnRowGroupPropertyValueChanged(ByVal e As RowGroupPropertyValueChangeEventArgs)
            ' Changes on temporary groups stop here, so no view is told, no event is raised and
            ' nothing is collected.
            If e.Group.IsTemporary Then
                Return
            End If

            ' Views are notified before the suspension check, so they see the change even while
            ' events are suspended.
            For i As Integer = 0 To Me._modelViews.Count - 1
                Me._modelViews(i).modelview_rowgroupPropertyvaluechanged(e)
            Next

            ' While _eventsSuspended is set, no event is raised. The change is kept only if _collectingEvents
            ' is also set, and is otherwise discarded.
            If Me._eventsSuspended Then
                If Me._collectingEvents Then
                    Me._collectedEvents.Add(e)
                End If
            Else
                RaiseEvent RowGroupPropertyValueChanged(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' Follows the same order as the property-value handler: temporary groups are skipped,
        ''' views are updated first, and the change is then raised or collected.
        ''' </summary>
        Friend Sub OnRowGroupRuleChanged(ByVal e As RowGroupRuleChangedEventArgs)
            If e.Group.IsTemporary Then
                Return
            End If

            For i As Integer = 0 To Me._modelViews.Count - 1
                Me._modelViews(i).ModelView_RowGroupRuleChanged(e)
            Next

            If Me._eventsSuspended Then
                If Me._collectingEvents Then
                    Me._collectedEvents.Add(e)
                End If
            Else
                RaiseEvent RowGroupRuleChanged(Me, e)
            End If
        End Sub



        ''' <summary>
        ''' Actor changes are not passed to the model views; only the suspend-and-collect rule
        ''' applies. The event args object is built only on the branch that uses it.
        ''' </summary>
        Friend Sub OnActor3DTransformationChanged(ByVal actor As Actor3D)
            If Me._eventsSuspended Then
                If Me._collectingEvents Then
                    Me._collectedEvents.Add(New Actor3DTransformationChangedEventArgs(actor))
                End If
            Else
                RaiseEvent Actor3DTransformationChanged(Me, New Actor3DTransformationChangedEventArgs(actor))
            End If
        End Sub

        Friend Sub OnActor3DGeometryChanged(ByVal actor As Actor3D, ByVal changeType As ActorChangeType)
            If Me._eventsSuspended Then
                If Me._collectingEvents Then
                    Me._collectedEvents.Add(New Actor3DGeometryChangedEventArgs(actor, changeType))
                End If
            Else
                RaiseEvent Actor3DGeometryChanged(Me, New Actor3DGeometryChangedEventArgs(actor, changeType))
            End If
        End Sub

        Friend Sub OnActor2DTransformationChanged(ByVal actor As Actor2D)
            If Me._eventsSuspended Then
                If Me._collectingEvents Then
                    Me._collectedEvents.Add(New Actor2DTransformationChangedEventArgs(actor))
                End If
            Else
                RaiseEvent Actor2DTransformationChanged(Me, New Actor2DTransformationChangedEventArgs(actor))
            End If
        End Sub

        Friend Sub OnActor2DGeometryChanged(ByVal actor As Actor2D, ByVal changeType As ActorChangeType)
            If Me._eventsSuspended Then
                If Me._collectingEvents Then
                    Me._collectedEvents.Add(New Actor2DGeometryChangedEventArgs(actor, changeType))
                End If
            Else
                RaiseEvent Actor2DGeometryChanged(Me, New Actor2DGeometryChangedEventArgs(actor, changeType))
            End If
        End Sub
#End Region

#Region "Properties"

        ''' <summary>
        ''' Like the other getters that call ThrowIfDisposed, this fails once the model has been
        ''' disposed.
        ''' </summary>
        Public ReadOnly Property KeyValue As Integer
            Get
                Me.ThrowIfDisposed()
                Return Me._keyValue
            End Get
        End Property


        Public Property Name As String
            Get
                Dim value As String
                Me.ThrowIfDisposed()

                ' When the metadata has no name entry, the name reads as an empty string rather
                ' than Nothing.
                If Not Me.Metadata.TryGetValue(MetadataKey.ModelName, value) Then
                    value = String.Empty
                End If

                Return value
            End Get

            Set(ByVal v As String)
                Me.ThrowIfDisposed()
                ' Nothing is stored as an empty string, so clearing the name still writes a
                ' metadata entry.
                Me.Metadata.SetItem(MetadataKey.ModelName, If(v, ""))
            End Set
        End Property

        Public Property Address As String
            Get
                Dim value As String
                Me.ThrowIfDisposed()

                ' Uses the same empty-string fallback as Name, but under the address key.
                If Not Me.Metadata.TryGetValue(MetadataKey.ModelAddress, value) Then
                    value = String.Empty
                End If

                Return value
            End Get

            Set(ByVal v As String)
                Me.ThrowIfDisposed()
                Me.Metadata.SetItem(MetadataKey.ModelAddress, If(v, ""))
            End Set
        End Property


        Public ReadOnly Property Settings() As ModelSettings
            Get
                Me.ThrowIfDisposed()
                ' Returns the ModelSettings instance that the constructor creates.
                Return Me._settings
            End Get
        End Property


        ''' <summary>
        ''' A new, empty model (CubeModelCollection.Add): the collections the stream constructor
        ''' creates, nothing read; the key comes from the shared counter.
        ''' </summary>
        Friend Sub New(parent As Cube)
            Me._cube = parent
            ' The counter is incremented before it is read. With NextKeyValue at 4, this model
            ' gets key 5 and the next new model gets 6.
            NextKeyValue += 1
            Me._keyValue = NextKeyValue
            ' Reference geometry is set up before any collection is created.
            Me.InitReferenceGeometry()
            Me._metadata = New MetadataCollection()
            Me._settings = New ModelSettings()
            Me.InitializeModelUnits()
            Me._modelViews = New ModelViewCollection(Me)
            Me._tables = New ModelTableCollection(Me)
            Me._groupCategories = New ModelRowGroupCategoryCollection(Me)
            Me._groups = New ModelRowGroupCollection(Me)
            Me._identities = New ModelIdentityCollection(Me)
            Me._classifications = New ModelClassificationCollection(Me)
            ' Both dictionaries start empty. They map integer keys to reference-value lists, one
            ' for projections and one for 2D appearance.
            Me._projectionReferenceValues = New Dictionary(Of Integer, CellValues.ReferenceValueList)()
            Me._appearance2DReferenceValues = New Dictionary(Of Integer, CellValues.ReferenceValueList)()
            Me._modelHelper = New ModelHelper(Me)
        End Sub

        ''' <summary>
        ''' Creates both unit objects, and each one receives this model.
        ''' </summary>
        Private Sub InitializeModelUnits()
            Me._units = New ModelUnits(Me)
            Me._userUnits = New ModelUserUnits(Me)
        End Sub

        Public ReadOnly Property Units As ModelUnits
            Get
                ' Returns the object that InitializeModelUnits created during construction.
                Return Me._units
            End Get
        End Property

        Public ReadOnly Property UserUnits As ModelUserUnits
            Get
                Return Me._userUnits
            End Get
        End Property
#End Region

    End Class
End Namespace
