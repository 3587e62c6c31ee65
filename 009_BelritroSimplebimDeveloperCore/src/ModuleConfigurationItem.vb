''' <summary>
''' Represents one key/value pair in a <see cref="ModuleConfigurationFile"/> .</summary>
<DebuggerDisplay("{ToString}")>
Public Class ModuleConfigurationItem

    Private ReadOnly _key As String
    Private _value As String

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ModuleConfigurationItem"/> class.</summary>
    ''' <param name="key">The <c>key</c> part of the key/value pair.</param>
    ''' <param name="value">The <c>value</c> part of the key/value pair.</param>
    Public Sub New(ByVal key As String)
        ' Unlike the two-argument constructor, a blank key is kept, as ParseItemFromString needs.
        _key = key
        _value = String.Empty
    End Sub

    Public Sub New(ByVal key As String, ByVal value As String)
        MyBase.New()

        ' A null, empty or white-space key is rejected, so Key is never blank after
        ' construction.
        If String.IsNullOrWhiteSpace(key) Then Throw New ArgumentNullException(NameOf(key))

        _key = key
        ' A null value is stored as an empty string, so Value starts out non-null.
        If value Is Nothing Then value = String.Empty
        _value = value
    End Sub

    ''' <summary>
    ''' Gets the <c>key</c> part of the key/value pair.</summary>
    Public ReadOnly Property Key As String
        Get
            Return _key
        End Get
    End Property

    ''' <summary>
    ''' Gets a value that indicates whether the <see cref="Value"/> is not a <c>null</c>, empty string, 
    ''' or a string that consists only of white-space characters.</summary>
    Public ReadOnly Property HasValue As Boolean
        Get
            ' A white-space-only value counts as no value here, although Value still returns
            ' it unchanged.
            Return Not String.IsNullOrWhiteSpace(_value)
        End Get
    End Property

    ''' <summary>
    ''' Gets the <c>value</c> part of the key/value pair.</summary>
    Public ReadOnly Property Value As String
        Get
            Return _value
        End Get
    End Property

    ''' <summary>
    ''' Sets the value for this <see cref="ModuleConfigurationItem"/> .</summary>
    ''' <param name="newValue">The new value for the <see cref="ModuleConfigurationItem"/> .</param>
    Friend Sub SetValue(newValue As String)
        ' Unlike the constructor, a null is stored as given here, so Value can become Nothing
        ' after this call.
        _value = newValue
    End Sub

    Public Overrides Function ToString() As String
        If String.IsNullOrEmpty(_key) Then
            Return String.Empty
        ElseIf String.IsNullOrEmpty(_value) Then
            Return _key
        Else
            Return String.Format("{0} = {1}", _key, _value)
        End If
    End Function

End Class
