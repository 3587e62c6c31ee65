' Identity records that carry a name, description, source key, an integer key, an optional schema
' index, metadata, and case-insensitive sets of former names and keys. The integer key starts at
' -1, and equality, hashing and ordering all rest on it alone. After construction, the Friend
' methods Update_Key and UpdateSchema fill in the key and schema. The schema index is resolved to
' an object through a Cube's schema collection. Dispose drops the metadata and then hands
' subclass-specific cleanup to DisposeChild, at most once per successful call.
Imports System.Collections.ObjectModel

Namespace Identification
    Public MustInherit Class IdentityBase
        Implements IDisposable
        Implements IComparable(Of IdentityBase)

        ''' <summary>Which kind of identity this is, named or semantic (part 025 reads it).</summary>
        Public ReadOnly Property IdentityType As Identification.IdentityType
            Get
                ' Any subclass other than SemanticIdentity reports Named, so a new kind of
                ' identity needs no change here to be treated as named.
                Return If(TypeOf Me Is SemanticIdentity, Identification.IdentityType.Semantic, Identification.IdentityType.Named)
            End Get
        End Property


        ''' <summary>
        ''' Stays -1 until Update_Key assigns a value; Equals, GetHashCode and CompareTo read only
        ''' this field.
        ''' </summary>
        Private _key As Int32
        Private ReadOnly _sourceKey As String
        Private _name As String
        Private _description As String
        Private _metadata As MetadataCollection
        ''' <summary>
        ''' A value of -1 means no schema; HasSchema, the Schema indexer and the setters all test
        ''' against it.
        ''' </summary>
        Private _schema As Integer = -1
        ''' <summary>
        ''' Created on the first add and set back to Nothing when the last item is removed, so
        ''' Nothing and empty both mean no old names.
        ''' </summary>
        Private _oldNames As HashSet(Of String)
        Private _oldKeys As HashSet(Of String)

        Public MustOverride ReadOnly Property DebuggerDisplayValue As String
        Protected MustOverride Sub DisposeChild()

        Friend Sub New(ByVal sourceKey As String, ByVal name As String, ByVal description As String)
            _sourceKey = sourceKey
            _name = name
            _description = description
            ' The key -1 marks an identity that has not yet been keyed, and all such identities
            ' compare equal to each other.
            _key = -1
            _metadata = New MetadataCollection()
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property Description As String
            Get
                Return _description
            End Get
        End Property

        Public ReadOnly Property SourceKey As String
            Get
                Return _sourceKey
            End Get
        End Property

        Public ReadOnly Property Key As IdentityKey
            Get
                ' Each read wraps the raw integer in a new IdentityKey, including the unassigned
                ' value -1.
                Return New IdentityKey(_key)
            End Get
        End Property

        Public ReadOnly Property KeyValue As Integer
            Get
                Return _key
            End Get
        End Property

        Public ReadOnly Property Metadata As MetadataCollection
            Get
                Return _metadata
            End Get
        End Property

        Public ReadOnly Property HasSchema As Boolean
            Get
                Return _schema > -1
            End Get
        End Property

        Public Property SchemaKey As IdentificationSchemaKey
            Get
                Return New IdentificationSchemaKey(_schema)
            End Get
            Set(value As IdentificationSchemaKey)
                ' An invalid key clears the schema instead of being stored; for example, setting
                ' an invalid key on an identity with schema 3 leaves HasSchema False.
                If value.IsValid Then
                    _schema = value.Value
                    Return

                End If

                _schema = -1
            End Set
        End Property

        Default Public ReadOnly Property Schema(ByVal cube As Cube) As IdentificationSchema
            Get
                ' Returns before the cube is touched, so no lookup happens for an identity without
                ' a schema.
                If _schema = -1 Then
                    Return Nothing
                End If

                Dim collection = cube.IdentificationSchemas
                ' Rewraps the stored index as a key and looks it up in this cube's schemas, so the
                ' result depends on which cube is passed.
                Return collection.Item(New IdentificationSchemaKey(_schema))

            End Get
        End Property

        Public ReadOnly Property HasOldNames As Boolean
            Get
                ' Checking for Nothing first covers the lazily created set.
                Return _oldNames IsNot Nothing AndAlso _oldNames.Count > 0
            End Get
        End Property

        Public Function HasOldName(ByVal item As String) As Boolean
            If _oldNames IsNot Nothing Then
                Return _oldNames.Contains(item)
            End If

            Return False
        End Function

        Public ReadOnly Property OldNames As ReadOnlyCollection(Of String)
            Get
                ' Callers get a fresh empty read-only list rather than Nothing.
                If _oldNames Is Nothing Then
                    Dim temp = New List(Of String)
                    Return temp.AsReadOnly()
                Else
                    ' ToList copies the set, so later adds or removes do not change a collection
                    ' already returned.
                    Return _oldNames.ToList().AsReadOnly()

                End If

            End Get
        End Property

        Public Function AddOldName(ByVal item As String) As Boolean
            If _oldNames Is Nothing Then
                ' The comparer ignores case under the current culture, so after adding "Wall",
                ' adding "WALL" returns False.
                _oldNames = New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)
                _oldNames.Add(item)
                Return True
            ElseIf _oldNames.Contains(item) Then
                Return False
            Else
                _oldNames.Add(item)
                Return True

            End If
        End Function

        ''' <summary>
        ''' Removes a matching item from the <see cref="OldNames"/> collection.
        ''' </summary>
        ''' <param name="item">The string item to remove.</param>
        ''' <returns><c>true</c> if <paramref name="item"/> was successfully removed from the <see cref="OldNames"/> collection; otherwise, <c>false</c>.
        '''  This method also returns <c>false</c> if <paramref name="item"/> was not found in the <see cref="OldNames"/> collection.</returns>
        Public Function RemoveOldName(ByVal item As String) As Boolean
            If _oldNames Is Nothing Then
                Return False
            End If

            If Not _oldNames.Remove(item) Then
                Return False
            End If

            ' Dropping the empty set restores the never-used state that HasOldNames and OldNames
            ' already handle.
            If _oldNames.Count = 0 Then
                _oldNames = Nothing
            End If

            Return True
        End Function

        Public ReadOnly Property HasOldKeys As Boolean
            Get
                Return _oldKeys IsNot Nothing AndAlso _oldKeys.Count > 0
            End Get
        End Property

        Public Function HasOldKey(ByVal item As String) As Boolean
            If _oldKeys IsNot Nothing Then
                Return _oldKeys.Contains(item)
            End If

            Return False

        End Function

        Public ReadOnly Property OldKeys As ReadOnlyCollection(Of String)
            Get
                If _oldKeys Is Nothing Then
                    Dim temp = New List(Of String)
                    Return temp.AsReadOnly()

                Else
                    Return _oldKeys.ToList().AsReadOnly()

                End If

            End Get
        End Property

        Public Function AddOldKey(ByVal item As String) As Boolean
            If _oldKeys Is Nothing Then
                ' Uses the same case-insensitive current-culture comparer as the old names, so
                ' duplicates differing only by case are rejected.
                _oldKeys = New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)
                _oldKeys.Add(item)
                Return True
            ElseIf _oldKeys.Contains(item) Then
                Return False
            Else
                _oldKeys.Add(item)
                Return True

            End If
        End Function

        Public Function RemoveOldKey(ByVal item As String) As Boolean
            If _oldKeys Is Nothing Then
                Return False
            End If

            If Not _oldKeys.Remove(item) Then
                Return False
            End If

            ' Same cleanup as for old names: an emptied set returns to Nothing.
            If _oldKeys.Count = 0 Then
                _oldKeys = Nothing
            End If

            Return True
        End Function

        ''' <summary>
        ''' GetHashCode depends on this key, so rekeying an identity while it sits in a hash-based
        ''' collection would leave it under its old hash.
        ''' </summary>
        Friend Sub Update_Key(ByVal key As Integer)
            _key = key
        End Sub

        ''' <summary>
        ''' Overridable, so subclasses can extend renaming; the key and source key are not touched
        ''' here.
        ''' </summary>
        Protected Overridable Sub Update(ByVal name As String, ByVal description As String)
            _name = name

            _description = description
        End Sub

        Friend Sub UpdateSchema(ByVal schema As Integer)
            ' Values of -1 and above are stored as given, and anything lower becomes -1. For
            ' example, 5 stays 5, -1 stays -1, and -7 becomes -1.
            If schema > -2 Then
                _schema = schema
                Return
            End If

            _schema = -1
        End Sub

        Public Shared Operator =(left As IdentityBase, right As IdentityBase) As Boolean
            ' When left is Nothing, the result is equal only if right is also Nothing; otherwise
            ' the comparison delegates to Equals.
            If left IsNot Nothing Then
                Return left.Equals(right)
            End If

            Return right Is Nothing

        End Operator

        Public Shared Operator <>(left As IdentityBase,
                                  right As IdentityBase) As Boolean
            Return Not left = right
        End Operator

        Public Overrides Function GetHashCode() As Int32
            ' Hashes the same field Equals compares, so equal identities share a hash code.
            Return _key.GetHashCode()
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            ' Only the integer key is compared, so a named and a semantic identity with the same
            ' key count as equal, and any non-identity object does not.
            If TypeOf obj Is IdentityBase Then
                Return _key.Equals(DirectCast(obj, IdentityBase)._key)

            End If

            Return False
        End Function

        Public Function CompareTo(other As IdentityBase) As Integer Implements IComparable(Of IdentityBase).CompareTo
            ' Orders identities ascending by integer key, so unkeyed identities at -1 sort before
            ' keyed ones with non-negative keys.
            Return _key.CompareTo(other._key)
        End Function

        Protected ReadOnly Property DebuggerDisplayValueBase As String
            Get
                Try
                    Return String.Format("", Me.Name, Me.Key, Me.SourceKey)

                Catch ex As Exception
                    Return ex.Message
                End Try
            End Get
        End Property

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _disposedValue
            End Get
        End Property

        ' To detect redundant calls
        Private _disposedValue As Boolean = False

        ' IDisposable
        Public Sub Dispose() Implements IDisposable.Dispose
            ' The flag guard makes repeated calls do nothing once disposal has completed.
            If Not Me.IsDisposed Then
                ' After disposal, Metadata returns Nothing.
                _metadata = Nothing

                DisposeChild()

                ' The flag is set only after DisposeChild returns, so if DisposeChild throws, a
                ' later Dispose call runs the cleanup again.
                _disposedValue = True

            End If
        End Sub

        Private Sub ThrowIfDisposed()
            If Me.IsDisposed Then
                Throw New ObjectDisposedException(Me.GetType.FullName)
            End If

        End Sub

    End Class
End Namespace
