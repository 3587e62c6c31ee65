Imports System.Text.RegularExpressions
Imports System.IO

Namespace TemplateItem
Public Class CopyCellValues
    Inherits ModelDataItemBase

    ''' <summary>
    ''' These fields hold the raw values as last set. The public getters return them trimmed.
    ''' </summary>
    Private _tableKeyOrName As String
    Private _fromColumnKeyOrName As String
    Private _toColumnKeyOrName As String
    Private _refColumnKeyOrName As String
    Private _fromTableKeyOrName As String
    Private _refGroupClassificationKey As String
    Private _refParentGroupClassificationKey As String
    Private _refParentGroupName As String

    ''' <summary>
    ''' Replaces the list instead of appending to it, so after a call it holds at most one pattern.
    ''' A blank value leaves the list empty.
    ''' </summary>
    Private Sub AddRegularExpression(value As String)
        _RegularExpressions = New List(Of String)
        If Not String.IsNullOrWhiteSpace(value) Then _RegularExpressions.Add(value)
    End Sub

    ''' <summary>
    ''' Written from the Excel reader (ExcelEngine.ModelViewRows.vb): "[Space].Name" gives the reference column
    ''' (DC:CONTAINEDBY) and the table to copy from (DC:SPACE), force (">" or the main assembly)
    ''' copies from the last table of the chain, a group or classification reference gives the
    ''' group classification, parent classification and parent name. The three plain cells after
    ''' the target are read as the regular expression, whether non-empty target values are
    ''' overwritten and whether empty values are copied.
    ''' </summary>
    Public Sub New(tableKeyOrName As String, fromColumnKeyOrName As String, toColumnKeyOrName As String,
                   refColumnKeyOrName As String, fromTableKeyOrName As String, useLastFromTable As Boolean,
                   refGroupClassificationKey As String, refParentGroupClassificationKey As String, refParentGroupName As String,
                   regularExpression As String, overwriteNonEmptyValues As String, copyEmptyValues As String)
        Me.TableKeyOrName = tableKeyOrName
        Me.FromColumnKeyOrName = fromColumnKeyOrName
        Me.ToColumnKeyOrName = toColumnKeyOrName
        Me.RefColumnKeyOrName = refColumnKeyOrName
        Me.FromTableKeyOrName = fromTableKeyOrName
        Me.UseLastFromTable = useLastFromTable
        Me.RefGroupClassificationKey = refGroupClassificationKey
        Me.RefParentGroupClassificationKey = refParentGroupClassificationKey
        Me.RefParentGroupName = refParentGroupName
        Me.OverwriteNonEmptyValues = overwriteNonEmptyValues
        Me.CopyEmptyValues = copyEmptyValues
        AddRegularExpression(regularExpression)
        Try
            For Each pattern In _RegularExpressions
                Dim check As New Regex(pattern)
            Next
        Catch ex As ArgumentException
            _RegularExpressionException = ex
        End Try
    End Sub

    ' Property set by flat file translation
    Public Property TableKeyOrName As String
        Get
            ' Null, empty or whitespace-only text reads back as String.Empty, and anything else
            ' comes back trimmed. For example, "  Doors " gives "Doors". The setter keeps the raw
            ' text, and the other key properties below follow the same rule.
            If String.IsNullOrWhiteSpace(_tableKeyOrName) Then Return String.Empty
            Return _tableKeyOrName.Trim()
        End Get
        Set(value As String)
            _tableKeyOrName = value
        End Set
    End Property

    ' Property set by flat file translation interpreted
    Public Property FromColumnKeyOrName As String
        Get
            If String.IsNullOrWhiteSpace(_fromColumnKeyOrName) Then Return String.Empty
            Return _fromColumnKeyOrName.Trim()
        End Get
        Set(value As String)
            _fromColumnKeyOrName = value
        End Set
    End Property

    ' Property set by flat file translation
    Public Property ToColumnKeyOrName As String
        Get
            If String.IsNullOrWhiteSpace(_toColumnKeyOrName) Then Return String.Empty
            Return _toColumnKeyOrName.Trim()
        End Get
        Set(value As String)
            _toColumnKeyOrName = value
        End Set
    End Property

    Public Property RefColumnKeyOrName As String
        Get
            If String.IsNullOrWhiteSpace(_refColumnKeyOrName) Then Return String.Empty
            Return _refColumnKeyOrName.Trim()
        End Get
        Set(value As String)
            _refColumnKeyOrName = value
        End Set
    End Property

    Public Property FromTableKeyOrName As String
        Get
            If String.IsNullOrWhiteSpace(_fromTableKeyOrName) Then Return String.Empty
            Return _fromTableKeyOrName.Trim()
        End Get
        Set(value As String)
            _fromTableKeyOrName = value
        End Set
    End Property

    Public Property UseLastFromTable As Boolean

    ''' <summary>
    ''' Copy from entire group that has the RefClassificationKey as group classification
    ''' </summary>
    ReadOnly Property IsCopyFromGroup As Boolean
        Get
            ' Reads the trimmed getter, so a whitespace-only key does not switch on group copying.
            Return Not String.IsNullOrEmpty(RefGroupClassificationKey)
        End Get
    End Property

    ''' <summary>
    ''' Defines a group by having the same classification key.
    ''' This requires the spatial structure to be set and TemplateEditor to be used.
    ''' </summary>
    Public Property RefGroupClassificationKey As String
        Get
            If String.IsNullOrWhiteSpace(_refGroupClassificationKey) Then Return String.Empty
            Return _refGroupClassificationKey.Trim()
        End Get
        Set(value As String)
            _refGroupClassificationKey = value
        End Set
    End Property

    Public Property RefParentGroupClassificationKey As String
        Get
            If String.IsNullOrWhiteSpace(_refParentGroupClassificationKey) Then Return String.Empty
            Return _refParentGroupClassificationKey.Trim()
        End Get
        Set(value As String)
            _refParentGroupClassificationKey = value
        End Set
    End Property

    Public Property RefParentGroupName As String
        Get
            If String.IsNullOrWhiteSpace(_refParentGroupName) Then Return String.Empty
            Return _refParentGroupName.Trim()
        End Get
        Set(value As String)
            _refParentGroupName = value
        End Set
    End Property

    ''' <summary>
    ''' Original setting read back from flat file translation
    ''' </summary>
    Public Property CopyEmptyValues As String

    ''' <summary>
    ''' Interpreted setting from flat file translation
    ''' </summary>
    ReadOnly Property CopyEmptyValuesResolved As Boolean

        Get
            ' When ResolveBoolean gives no value, empty source values are copied by default.
            Dim resolvedValue As Boolean? = ResolveBoolean(CopyEmptyValues)
            If resolvedValue.HasValue Then
                Return resolvedValue.Value
            End If

            ' Default value
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Original setting read back from flat file translation
    ''' </summary>
    Public Property OverwriteNonEmptyValues As String

    ''' <summary>
    ''' Interpreted setting from flat file translation
    ''' </summary>
    ReadOnly Property OverwriteNonEmptyValuesResolved As Boolean
        Get
            ' When ResolveBoolean gives no value, existing non-empty target values are overwritten
            ' by default.
            Dim resolvedValue As Boolean? = ResolveBoolean(OverwriteNonEmptyValues)
            If resolvedValue.HasValue Then
                Return resolvedValue.Value
            End If

            ' Default value
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Does this CopyCellValues have regular expressions?
    ''' </summary>
    ReadOnly Property HasRegularExpressions As Boolean
        Get
            Return RegularExpressions.Count > 0
        End Get
    End Property

    ReadOnly Property RegularExpressions As List(Of String)

    ReadOnly Property IsRegularExpressionsValid As Boolean
        Get
            ' Validity depends only on whether an exception was recorded. The patterns are not
            ' parsed again here.
            Return RegularExpressionException Is Nothing
        End Get
    End Property

    ReadOnly Property RegularExpressionException As Exception

    ''' <summary>
    ''' Regular expressions are checked first, then the table and the target column. In group mode
    ''' FromColumnKeyOrName is not required, and the group branch cannot fail because
    ''' IsCopyFromGroup already demands the key. Otherwise the source column must be set.
    ''' </summary>
    Public Overrides ReadOnly Property IsValid As Boolean
        Get
            ' Guard
            If HasRegularExpressions Then
                ' Regular expressions are valid
                If Not IsRegularExpressionsValid Then Return False
            End If

            ' Guard
            If String.IsNullOrEmpty(TableKeyOrName) Then Return False

            ' Guard
            If String.IsNullOrEmpty(ToColumnKeyOrName) Then Return False

            ' There must be one from column
            If IsCopyFromGroup Then
                ' Copy from group
                Return Not String.IsNullOrEmpty(RefGroupClassificationKey)
            Else
                ' Copy From column
                Return Not String.IsNullOrEmpty(FromColumnKeyOrName)
            End If
        End Get
    End Property

End Class
End Namespace
