''' <summary>
''' Holds a replaceable list of TemplateInfo items and finds one by file name. TryGetInfo compares
''' names ordinally, ignoring case. It returns True with the first match in info, or False with info
''' left untouched when nothing matches.
''' </summary>
Public Class TemplateInfoCollection

    Private _templates As List(Of TemplateInfo)

    Public Sub New()
        _templates = New List(Of TemplateInfo)
    End Sub

    Public Property Templates() As List(Of TemplateInfo)
        Get
            Return _templates
        End Get
        Set(ByVal value As List(Of TemplateInfo))
            _templates = value
        End Set
    End Property

    Public Function TryGetInfo(fileName As String, ByRef info As TemplateInfo) As Boolean
        For Each item As TemplateInfo In _templates
            If item.FileName.Equals(fileName, StringComparison.OrdinalIgnoreCase) Then
                info = item
                Return True
            End If
        Next
        Return False
    End Function

End Class
