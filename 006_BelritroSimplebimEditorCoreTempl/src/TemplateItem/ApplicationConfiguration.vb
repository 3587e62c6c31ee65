Namespace TemplateItem
''' <summary>
''' Represents a configuration entry of the Simplebim App.
''' </summary>
<DebuggerDisplay("{ToString}")>
Public Class ApplicationConfiguration
    Inherits TemplateItemBase

    ''' <summary>
    ''' An example is: "DataCube.Version"
    ''' </summary>
    Public Property Key As String
    ''' <summary>
    ''' An example is the version string within the DataCube.
    ''' </summary>
    Public Property Value As String


#Region "Debugging & Trace"
    ''' <summary>
    ''' With no key the result is empty even if Value is set. With Key "K" and Value "V" the result
    ''' is "K=V", and with no value it is just "K".
    ''' </summary>
    Public Overrides Function ToString() As String
        If String.IsNullOrEmpty(Key) Then Return String.Empty
        If String.IsNullOrEmpty(Value) Then Return Key
        Return $"{Key}={Value}"
    End Function
#End Region

    ''' <summary>
    ''' Value is optional, so an entry with a key and an empty value is still valid.
    ''' </summary>
    Public Overrides ReadOnly Property IsValid As Boolean
        Get
            Return Not String.IsNullOrEmpty(Key)
        End Get
    End Property

    Public Sub New(key As String, value As String)
        Me.Key = key
        Me.Value = value
    End Sub
End Class
End Namespace
