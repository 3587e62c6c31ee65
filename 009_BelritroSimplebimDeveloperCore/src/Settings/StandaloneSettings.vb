' Defines a root settings node that has no parent and can carry an optional file path. It can be
' built from a key, from a key and path, from XML read by the XML serializer, or from the byte
' layout that AsByteArray produces. AsByteArray writes the key, a path flag with the path, the
' values that have a value, and then each child node. The byte constructor reads these back in
' exactly that order, so any change to one side must be made on the other.
Imports System.IO

Namespace Settings

    Partial Public Class StandaloneSettings
        Inherits SettingsNode

        Public Const NodeKeySeparator As String = "\"

        Public Sub New(key As String)
            MyBase.New(key, Nothing)
        End Sub

        Public Sub New(key As String, path As String)
            Me.New(key)
            _path = path
        End Sub

        ''' <summary>
        ''' Reads the settings XML that ToString writes.
        ''' </summary>
        Public Sub New(stream As Stream)
            Me.New(My.Resources.TopLevelSettingsKey)
            Xml.XmlFileSerializer.ReadStream(Me, stream)
        End Sub

        ''' <summary>
        ''' Reads the layout that AsByteArray writes.
        ''' </summary>
        Public Sub New(data As Byte())
            ' The key is not known until it is read from the buffer, so the base is built empty
            ' and SetKeyInternal assigns the key afterwards.
            MyBase.New(Nothing, Nothing)
            Dim reader As New BinaryReader(New MemoryStream(data))
            SetKeyInternal(reader.ReadString())
            ' The path string is present only when the flag is True, which mirrors how AsByteArray
            ' writes it.
            If reader.ReadBoolean() Then _path = reader.ReadString()
            AddValuesFromStream(reader)
            ' The child count is read once as the loop bound, so a count of zero adds no nodes.
            For i As Integer = 1 To reader.ReadInt32()
                Nodes.AddNodeFromStream(reader)
            Next
        End Sub

        Public Function AsByteArray() As Byte()
            Dim s As New MemoryStream
            Dim bw As New BinaryWriter(s)

            'Write Base values
            bw.Write(Key)
            ' HasPath is False for a null, empty or whitespace path, so such a path is written as
            ' False and comes back as Nothing.
            If HasPath Then
                bw.Write(True)
                bw.Write(Path)
            Else
                bw.Write(False)
            End If
            bw.Write(Values.AssignedCount)
            For Each Setting In Values
                If Setting.HasValue Then
                    bw.Write(Setting.Name)
                    Setting.WriteToStream(bw)
                End If
            Next

            'Write Child values
            bw.Write(Nodes.Count)
            For Each o In Nodes
                o.WriteToStream(bw)
            Next

            Return s.ToArray
        End Function

        ''' <summary>
        ''' Shadows means a caller holding a SettingsNode reference gets the base Clone and not this
        ''' one.
        ''' </summary>
        Public Shadows Function Clone() As StandaloneSettings
            ' The new root gets the same key and path. Child content is copied by
            ' MergeContentTo.
            Dim cpy As New StandaloneSettings(Key, Path)
            MergeContentTo(cpy, True)
            Return cpy
        End Function


#Region "Internal Overrides"
        ''' <summary>
        ''' This shadows the base Key and adds a setter that goes through SetKeyInternal, the same
        ''' route the byte constructor uses.
        ''' </summary>
        Public Shadows Property Key As String
            Get
                Return MyBase.Key
            End Get
            Set(value As String)
                SetKeyInternal(value)
            End Set
        End Property

        ''' <summary>
        ''' Every instance reports itself as a root, whatever its key.
        ''' </summary>
        Public Overrides ReadOnly Property IsRoot As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property HasPath As Boolean
            Get
                Return Not String.IsNullOrWhiteSpace(_path)
            End Get
        End Property

        Private _path As String = Nothing
        Public Overrides ReadOnly Property Path As String
            Get
                Return _path
            End Get
        End Property

#End Region

#Region "Public Methods"
        ''' <summary>
        ''' Sets the Path value.
        ''' </summary>
        ''' <param name="value"></param>
        Public Sub SetPath(value As String)
            ' The value is stored unchecked, and a whitespace value still counts as having no
            ' path.
            _path = value
        End Sub
#End Region

    End Class


End Namespace
