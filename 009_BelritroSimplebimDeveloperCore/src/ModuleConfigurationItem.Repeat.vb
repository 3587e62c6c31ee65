''' <summary>
''' Class that represents a single configuration item
''' </summary>
<DebuggerDisplay("{ToString}")>
Public Class ModuleConfigurationItem
    Private m_Key As String
    Private m_Value As String

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ModuleConfigurationItem" /> class.
    ''' </summary>
    ''' <param name="key">The key.</param>
    ''' <param name="value">The value.</param>
    Public Sub New(key As String, value As String)
        ' A null value is stored as empty, so Value is not null right after construction. The key
        ' is kept as given, even null.
        If value Is Nothing Then
            value = String.Empty
        End If
        m_Key = key
        m_Value = value
    End Sub

    ''' <summary>
    ''' Gets the configuration items key.
    ''' </summary>
    Public ReadOnly Property Key As String
        Get
            Return m_Key
        End Get
    End Property

    ''' <summary>
    ''' Gets the configuration items value.
    ''' </summary>
    Public ReadOnly Property Value As String
        Get
            Return m_Value
        End Get
    End Property

    ''' <summary>
    ''' Internal set accessor for the value.
    ''' </summary>
    ''' <param name="value">The values new value.</param>
    Friend Sub setvalue(value As String)
        ' Unlike the constructor, this stores null as given rather than turning it into empty.
        m_Value = value
    End Sub

    ''' <summary>
    ''' Returns a <see cref="System.String" /> that represents this instance.
    ''' </summary>
    ''' <returns>
    ''' A <see cref="System.String" /> that represents this instance.
    ''' </returns>
    Public Overrides Function ToString() As String
        ' Without a key the item shows as empty, whatever its value.
        If String.IsNullOrEmpty(m_Key) Then
            Return String.Empty
        End If

        ' A key with no value shows alone, for example "Path" rather than "[Path] ".
        If String.IsNullOrEmpty(m_Value) Then
            Return m_Key
        End If

        ' For example, key "Path" and value "C:\x" give "[Path] C:\x".
        Return String.Format("[{0}] {1}", m_Key, m_Value)
    End Function
End Class
