#Region "Imports/Options"

Option Strict On
Option Explicit On
Option Infer On

Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

#End Region

Namespace ReferenceGeometry

    Public NotInheritable Class Appearance2DCollection

#Region "Private fields & Constructor"

        ''' <summary>
        ''' Owner cube for this collection.
        ''' </summary>
        Private m_parent As Cube

        ''' <summary>
        ''' Containing appearances.
        ''' </summary>
        Private m_items As Dictionary(Of String, Appearance2D)

        ''' <summary>
        ''' Indicates whether this object is disposed.
        ''' </summary>
        Private m_disposed As Boolean

        Friend Sub New(ByVal parent As Cube)
            m_parent = parent
            m_items = New Dictionary(Of String, Appearance2D)(5)
        End Sub

        ''' <summary>Reads the appearances of a cube stream (Cube's stream constructor).</summary>
        Friend Sub New(ByVal parent As Cube, ByVal reader As StreamSectionReader)
            Me.New(parent)
            Read(reader, False)
        End Sub

#End Region

#Region "public properties"

        ''' <summary>
        ''' Get Appearance2D according to its key.
        ''' </summary>
        Public ReadOnly Property Item(ByVal key As String) As Appearance2D
            Get
                ' Throws KeyNotFoundException for a missing key; TryGetItem does not.
                Return m_items(key)
            End Get
        End Property

#End Region

#Region "public members"

        Public Function ContainsKey(ByVal key As String) As Boolean
            ' Null or blank keys return False, so they never reach the dictionary lookup.
            If String.IsNullOrWhiteSpace(key) Then Return False
            Return m_items.ContainsKey(key)
        End Function

        Public Function TryGetItem(ByVal key As String, ByRef item As Appearance2D) As Boolean

            Return m_items.TryGetValue(key, item)
        End Function

        Public Function Add(ByVal key As String, ByVal info As Appearance2DInfo) As Appearance2D

            Dim a As New Appearance2D(m_parent, key, info)
            Me.add_intenal(a)
            Return a
        End Function

        Private Sub add_intenal(ByVal a As Appearance2D)
            Me.CheckDisposed()
            ' An existing key is not replaced; the stored instance stays and Copy is called on it.
            If Not m_items.ContainsKey(a.Key) Then
                m_items.Add(a.Key, a)
            Else
                m_items.Item(a.Key).SetValueTo(a)
            End If

        End Sub

        Friend Sub Dispose()

            If m_items IsNot Nothing Then
                For Each a In m_items.Values
                    a.dispose()
                Next
            End If
            m_items = Nothing
            m_parent = Nothing
            m_disposed = True
        End Sub

#End Region

#Region "Public Properties"

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return m_disposed
            End Get
        End Property

#End Region

#Region "Private helpers"

        Private Sub CheckDisposed()

            If Me.IsDisposed Then
                Throw (New ObjectDisposedException(Me.GetType.FullName))
            End If
        End Sub
#End Region

#Region "Read/Write"

        Friend Sub Read(ByVal s As StreamSectionReader, Optional ByVal skipKeys As Boolean = True)

            Dim appearancesCount As Integer
            appearancesCount = s.ReadInt32()

            Dim key As String
            Dim info As Appearance2DInfo

            ' A count of zero or less reads no items.
            For i As Integer = 1 To appearancesCount
                key = s.ReadString
                ' The info is read even for a key that gets skipped, so the next key is read from
                ' the right place.
                info = New Appearance2DInfo(s)
                ' On a duplicate key the first entry read is kept.
                If ContainsKey(key) = True Then
                    Continue For
                End If

                Add(key, info)

            Next

            ' The two strings that Write puts after the items are read and dropped here so the
            ' reader ends at the end of this section, unless the caller reads them (the cube's
            ' stream constructor applies them as the override and null appearance).
            If skipKeys Then
                s.ReadString()
                s.ReadString()
            End If

        End Sub

        Friend Sub Write(ByVal s As StreamSectionWriter,
                        ByVal models As ModelCollection)
            'write only those appearances, which are used by object in given models.

            'appearances used by elements
            Dim eused As New List(Of Appearance2D)

            Dim a As Appearance2D

            ' With no models given, every appearance is written.
            If models Is Nothing Then
                For Each a In m_items.Values
                    eused.Add(a)
                Next
            Else

                For Each a In m_items.Values
                    ' The cube's override and null appearances are written as keys below: they are kept.
                    If a Is Me.m_parent.Appearance2DOverride OrElse a Is Me.m_parent.NullAppearance2D Then
                        eused.Add(a)
                        Continue For
                    End If
                    For Each m As Model In models
                        If m.UsesAppearance2D(a) = True Then
                            eused.Add(a)
                            ' Stops at the first model that uses it, so each appearance is listed
                            ' once.
                            Exit For
                        End If
                    Next
                Next


            End If


            ' Read loops exactly this many times, so the count must equal the number of items
            ' written below.
            s.WriteInt32(eused.Count)

            For Each a In eused
                Call a.Serialize(s)
            Next
            s.WriteString(Me.m_parent.Appearance2DOverride.Key)
            s.WriteString(Me.m_parent.NullAppearance2D.Key)
        End Sub

#End Region


    End Class
End Namespace
