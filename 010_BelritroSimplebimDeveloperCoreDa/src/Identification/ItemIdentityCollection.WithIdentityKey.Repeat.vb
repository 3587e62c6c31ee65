Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Tools
Imports System
Imports System.Collections
Imports System.Collections.Generic
Namespace Identification

    ''' <summary>
    ''' Wraps an integer identity key. Equality, hashing and ordering all go by that integer alone.
    ''' </summary>
    Public Structure IdentityKey
        Implements IIdentificationKey
        Implements IComparable(Of IdentityKey)

        Private mValueInt As Int32

        Public Sub New(ByVal key As Int32)
            mValueInt = key
        End Sub

        ''' <summary>
        ''' gets the integer value of the identity key
        ''' </summary>
        Public ReadOnly Property Value As Int32 Implements IIdentificationKey.Value
            Get
                Return mValueInt
            End Get
        End Property

        ''' <summary>
        ''' Check if this key is valid
        ''' </summary>
        Public ReadOnly Property IsValid As Boolean Implements IIdentificationKey.IsValid
            Get
                ' Zero and negative values count as invalid.
                Return mValueInt > 0
            End Get
        End Property

        ''' <summary>
        ''' Hash basic
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer Implements IIdentificationKey.GetHashCode
            ' The hash is the raw value, so equal keys hash alike.
            Return mValueInt
        End Function

        ''' <summary>
        ''' override base equals
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean

            Dim xKey As IdentityKey

            If obj Is Nothing Then
                Return False

            ElseIf TypeOf obj Is IdentityKey Then
                xKey = obj
                Return xKey.Value = Me.Value

            ElseIf TypeOf obj Is Int32 Then
                Return CInt(obj) = Me.Value

            End If

            Return False

        End Function

        ''' <summary>
        ''' equality operator
        ''' </summary>
        Public Shared Operator =(ByVal left As IdentityKey, ByVal right As IdentityKey) As Boolean

            If CObj(left) Is Nothing Then
                Return CObj(right) Is Nothing

            Else
                Return left.Equals(right)

            End If

        End Operator

        ''' <summary>
        ''' not equal operator
        ''' </summary>
        Public Shared Operator <>(ByVal left As IdentityKey, ByVal right As IdentityKey) As Boolean

            Return Not left = right

        End Operator

        ''' <summary>
        ''' match with another identity key
        ''' </summary>
        Public Overloads Function Equals(ByVal obj As IdentityKey) As Boolean

            Return Value = obj.Value

        End Function

        ''' <summary>
        ''' convert to string
        ''' </summary>
        Public Overrides Function ToString() As String

            Return mValueInt.ToString

        End Function

        ''' <summary>
        ''' implementation of the comparable interface
        ''' </summary>
        Public Function CompareTo(ByVal other As IdentityKey) As Integer Implements IComparable(Of IdentityKey).CompareTo

            ' Keys sort by their integer value, e.g. 3 before 7.
            Return mValueInt.CompareTo(other.mValueInt)

        End Function

    End Structure


    ''' <summary>
    ''' Holds the identities of one item, keyed by integer identity key. The first one added is the
    ''' source and is kept until disposal.
    ''' </summary>
    Public Class ItemIdentityCollection
        Implements IEnumerable(Of IdentityBase)

        Private m_model As Tools.IIdentificationModel

        ''' <summary>
        ''' Key is the integer value of each entry's IdentityKey.
        ''' </summary>
        Private mIdentificationCollection As Dictionary(Of Int32, IdentityBase)

        Private mSourceIdentity As IdentityBase

        Private mIsDisposed As Boolean

        ''' <summary>
        ''' constructor default with parent model and cube
        ''' </summary>
        Friend Sub New(ByVal parent As IIdentificationModel)

            MyBase.New

            mIdentificationCollection = New Dictionary(Of Int32, IdentityBase)

            ' assign cube model
            m_model = parent

        End Sub

        ''' <summary>
        ''' returns back cube that the collection belongs to
        ''' </summary>
        Friend ReadOnly Property ParentCube() As Cube
            Get
                ' The cube is read through the current model on each call, so it follows
                ' SetParentModel.
                Return m_model.IdentityCube
            End Get
        End Property

        ''' <summary>
        ''' returns the parent model
        ''' </summary>
        Friend ReadOnly Property ParentModel() As Belritro.simplebim.Developer.Core.DataCube.DataModel.Model
            Get
                Return m_model.IdentityModel
            End Get
        End Property

        ''' <summary>
        ''' replaces the parent model
        ''' </summary>
        Friend Sub SetParentModel(ByVal parent As IIdentificationModel)
            ' Only the reference is swapped. Entries already registered with the previous model
            ' are not moved by this code.
            m_model = parent
        End Sub

        ''' <summary>
        ''' number of items in identities
        ''' </summary>
        Public ReadOnly Property Count() As Int32
            Get
                Return mIdentificationCollection.Count
            End Get
        End Property

        ''' <summary>
        ''' returns the the item based on key
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal key As String) As IdentityBase
            Get
                CheckDisposed()
                Dim ixParent As CubeIdentityCollection = ParentCube.Identities
                Dim ixID As Int32

                ' A key unknown to the cube gives Nothing. A key the cube knows but this
                ' collection lacks throws from the dictionary lookup instead.
                If Not ixParent.TryGetValue(key, ixID) Then Return Nothing
                Return Me.item(ixID)

            End Get
        End Property

        ''' <summary>
        ''' get item based on their unique key
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal key As IdentityKey) As IdentityBase
            Get
                Return Item(key.Value)

            End Get
        End Property

        ''' <summary>
        ''' get item based on their unique key as integer value
        ''' </summary>
        Default Friend ReadOnly Property Item(ByVal identityKeyValue As Int32) As IdentityBase
            Get
                ' A missing key throws KeyNotFoundException rather than returning Nothing.
                Return mIdentificationCollection(identityKeyValue)
            End Get
        End Property

        ''' <summary>
        ''' add identity based on its unique key
        ''' </summary>
        Public Overloads Function Add(ByVal key As String) As Boolean
            Dim ixIdentity As IdentityBase = Nothing
            ' Returns False when the cube has no identity for this text.
            If Not ParentCube.Identities.TryGetValue(key, ixIdentity) Then Return False
            Return Me.Add(ixIdentity)
        End Function

        ''' <summary>
        ''' add identity based on its unique key
        ''' </summary>
        Public Overloads Function Add(ByVal key As IdentityKey) As Boolean
            Return Me.Add(key.Value)

        End Function

        ''' <summary>
        ''' add based on cube identity key
        ''' </summary>
        Friend Overloads Function Add(ByVal identityKeyValue As Int32) As Boolean
            Dim ixIdentity As IdentityBase = Nothing
            If Not ParentCube.Identities.TryGetValue(identityKeyValue, ixIdentity) Then Return False
            Return Me.Add(ixIdentity)
        End Function

        ''' <summary>
        ''' Add identity based on Key
        ''' </summary>
        Public Overloads Function Add(ByVal item As IdentityBase) As Boolean

            CheckDisposed()

            ' A duplicate key returns False without asking the model, so it is never registered
            ' twice.
            If Contains(item.IdentityKey) Then
                ' already in collection
                Return False
            End If

            If m_model.CheckAddIdentity(item) Then

                mIdentificationCollection.Add(item.IdentityKey, item)


                ' The first identity added to an empty collection becomes the source. Later adds
                ' never replace it.
                If mIdentificationCollection.Count = 1 Then
                    ' set source item
                    mSourceIdentity = item
                End If

                ' Registration happens only after the entry is stored and the source is set, and
                ' only when the model has accepted it through CheckAddIdentity.
                m_model.RegisterIdentity(item)

                Return True

            Else
                ' not valid identity
                Return False

            End If

        End Function

        ''' <summary>
        ''' check if the collection has identity based on its string key
        ''' </summary>
        Public ReadOnly Property Contains(ByVal key As String) As Boolean
            Get
                CheckDisposed()
                Dim ixID As Int32

                If Not ParentCube.Identities.TryGetValue(key, ixID) Then Return False
                Return Contains(ixID)

            End Get
        End Property

        ''' <summary>
        ''' check if the collection has this item
        ''' </summary>
        Public ReadOnly Property Contains(ByVal item As IdentityBase) As Boolean
            Get
                Return Contains(item.IdentityKey)

            End Get
        End Property

        ''' <summary>
        ''' check if the collection has identty based on the unique key
        ''' </summary>
        Public ReadOnly Property Contains(ByVal key As IdentityKey) As Boolean
            Get
                Return Contains(key.Value)

            End Get
        End Property

        ''' <summary>
        ''' check if same identity is in collection
        ''' </summary>
        Friend ReadOnly Property Contains(ByVal identityKeyValue As Int32) As Boolean
            Get
                CheckDisposed()
                Return mIdentificationCollection.ContainsKey(identityKeyValue)

            End Get
        End Property

        ''' <summary>
        ''' remove item from collection based on its unique key
        ''' </summary>
        Public Function Remove(ByVal key As String) As Boolean

            Dim ixKey As Int32

            CheckDisposed()

            ' Null or empty text is rejected with an exception. Unknown text just returns False.
            If String.IsNullOrEmpty(key) Then
                Throw New ArgumentException("", "")
            End If

            If Not ParentCube.Identities.TryGetValue(key, ixKey) Then
                Return False

            Else
                Return Remove(ixKey)

            End If

        End Function

        Public Function Remove(ByVal item As IdentityBase) As Boolean

            Return Remove(item.IdentityKey)

        End Function

        ''' <summary>
        ''' remove item from collection based on their unique key
        ''' </summary>
        Public Function Remove(ByVal key As IdentityKey) As Boolean

            Return Remove(key.Value)

        End Function

        ''' <summary>
        ''' Removes by identity key. Internal core function
        ''' </summary>
        Friend Function Remove(ByVal identityKeyValue As Int32) As Boolean

            ' Count 1 is refused whatever key is asked for, so the last entry, the source, can
            ' never be removed. An empty collection falls through to the Contains check and
            ' returns False.
            CheckDisposed()
            If Me.Count = 1 Then
                ' the source identity is kept
                Return False

            ElseIf Not Contains(identityKeyValue) Then
                Return False

            End If

            ' remove and dereference. 
            m_model.UnregisterIdentity(identityKeyValue)

            mIdentificationCollection.Remove(identityKeyValue)

            ' If the source is removed, whichever remaining entry the dictionary enumerates first
            ' becomes the source. No particular order is guaranteed. At least one entry remains,
            ' because a count of 1 was refused above.
            If identityKeyValue = mSourceIdentity.IdentityKey Then
                ' select another item from the list
                mSourceIdentity = mIdentificationCollection.First.Value
            End If

            Return True

        End Function

        ''' <summary>
        ''' Throws once disposed. While entries exist it is never Nothing.
        ''' </summary>
        Public ReadOnly Property SourceIdentity() As IdentityBase
            Get
                CheckDisposed()
                Return mSourceIdentity
            End Get
        End Property

        Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of IdentityBase) Implements System.Collections.Generic.IEnumerable(Of IdentityBase).GetEnumerator
            Return mIdentificationCollection.Values.GetEnumerator
        End Function

        Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return mIsDisposed
            End Get
        End Property

        ''' <summary>
        ''' A second call returns at once because Clear sets the disposed flag.
        ''' </summary>
        Friend Sub Dispose()

            ' disposing object
            If IsDisposed Then Exit Sub

            ' Dispose all 
            For Each kvp As KeyValuePair(Of Integer, IdentityBase) In mIdentificationCollection

                ' Each unregister failure is swallowed so every entry is still attempted and Clear
                ' always runs.
                Try
                    m_model.UnregisterIdentity(kvp.Key)

                Catch ex As Exception
                    ' don't block
                End Try

            Next

            ' clear up the mess. 
            Clear()

        End Sub

        ''' <summary>
        ''' This marks the collection disposed and drops all references. Called on its own, it skips
        ''' unregistering the entries with the model.
        ''' </summary>
        Friend Sub Clear()

            mIdentificationCollection.Clear()

            mIdentificationCollection = Nothing

            m_model = Nothing

            mSourceIdentity = Nothing

            mIsDisposed = True

        End Sub

        ''' <summary>
        ''' Guards public access, since Clear sets the dictionary and model to Nothing.
        ''' </summary>
        Protected Sub CheckDisposed()
            If IsDisposed Then
                Throw New ObjectDisposedException(Me.GetType.FullName)
            End If
        End Sub

    End Class


End Namespace
