' Holds one built-in template entry: the template's name or GUID, a free-text sequence label and a
' list of extra parameter strings. SequenceResolved turns the label into a BuiltInTemplateSequence
' value, warning and falling back to BeforeTemplate for text it does not recognise. Parameters
' always hands out a fresh copy with the silent-mode entry appended, and
' ParametersAsModuleConfiguration parses that copy into a ModuleConfiguration. The constructor
' must run before AddParameter, because it creates the list that AddParameter writes into.
Imports Belritro.Simplebim.Developer.Core

Namespace TemplateItem
Public Class BuiltInTemplate
    Inherits ModelDataItemBase

    Private _nameOrGuid As String
    Private _sequence As String
    Private _parameters As List(Of String)
    Public Property NameOrGuid() As String
        Get
            Return _nameOrGuid
        End Get
        Set(ByVal value As String)
            _nameOrGuid = value
        End Set
    End Property

    Public Property Sequence() As String
        Get
            Return _sequence
        End Get
        Set(ByVal value As String)
            _sequence = value
        End Set
    End Property

    Public ReadOnly Property SequenceResolved() As BuiltInTemplateSequence
        Get
            ' A missing sequence is treated as BeforeTemplate without a warning; only non-empty
            ' unknown text reaches the warning branch.
            If String.IsNullOrEmpty(_sequence) Then
                Return BuiltInTemplateSequence.BeforeTemplate
            End If
            ' Matching ignores case, so "Before Model Changes" and "before model changes" both
            ' resolve to BeforeModelChanges, but extra spaces or other wording fall through to
            ' Case Else.
            Select Case _sequence.ToLower
                Case "before template"
                    Return BuiltInTemplateSequence.BeforeTemplate
                Case "before model changes"
                    Return BuiltInTemplateSequence.BeforeModelChanges
                Case "before model view changes"
                    Return BuiltInTemplateSequence.BeforeModelViewChanges
                Case "before model view validation"
                    Return BuiltInTemplateSequence.BeforeModelViewValidation
                Case "after template"
                    Return BuiltInTemplateSequence.AfterTemplate
                Case Else
                    Application.ReportWarning($"Unknown sequence for built-in template, defaulting to Before Template: {_sequence}")
                    Return BuiltInTemplateSequence.BeforeTemplate
            End Select
        End Get
    End Property

    Public Sub AddParameter(item As String)
        _parameters.Add(item)
    End Sub

    Public ReadOnly Property Parameters As List(Of String)
        Get
            ' Callers get a new list each time, so changing it does not touch _parameters;
            ' "SILENT=TEMPLATE" is added after the copied items, e.g. ["A=1"] becomes ["A=1",
            ' "SILENT=TEMPLATE"].
            Return New List(Of String)(_parameters) From {"SILENT=TEMPLATE"}
        End Get
    End Property

    Public ReadOnly Property ParametersAsModuleConfiguration As ModuleConfiguration
        Get
            Dim result As New ModuleConfiguration
            ' Goes through Parameters rather than _parameters, so the appended silent entry is
            ' parsed into the configuration too.
            For Each item In Parameters
                result.ParseAndAdd(item)
            Next
            Return result
        End Get
    End Property

    Public Overrides ReadOnly Property IsValid As Boolean
        Get
            ' Only the name or GUID is checked; an unknown sequence still counts as valid.
            Return Not String.IsNullOrEmpty(NameOrGuid)
        End Get
    End Property

    Public Sub New(nameOrGuid As String, sequence As String)
        _nameOrGuid = nameOrGuid
        _sequence = sequence
        _parameters = New List(Of String)
    End Sub
End Class
End Namespace
