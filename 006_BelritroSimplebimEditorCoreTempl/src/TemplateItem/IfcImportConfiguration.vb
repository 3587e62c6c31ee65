' Holds one IFC import rule as three raw strings (an action, a property key and a value) and turns
' the action text into an IfcImportAction only when it is read. ToString and the debugger display
' both use the resolved action, so they show how the action will be interpreted rather than the
' text as typed. An item counts as valid once it has a key, whatever its action or value.
Namespace TemplateItem

    <DebuggerDisplay("{ToString}")>
    Public Class IfcImportConfiguration
        Inherits TemplateItemBase

        Public Property Action As String 'how to process the IFC property: add, remove, append value
        Public ReadOnly Property ActionResolved As IfcImportAction
            Get
                ' A null or empty action gives ERROR rather than falling through to Set.
                If String.IsNullOrEmpty(Action) Then
                    Return IfcImportAction.ERROR
                Else
                    ' Trimming and lowercasing first means " Remove " and "REMOVE" both give
                    ' Remove; any other non-empty text, such as "add" or a misspelling, ends up as
                    ' Set.
                    Select Case Trim(Action).ToLower
                        Case "remove"
                            Return IfcImportAction.Remove
                        Case "append value"
                            Return IfcImportAction.Append
                        Case Else
                            Return IfcImportAction.Set
                    End Select
                End If
            End Get
        End Property

        Public Property Key As String 'name of the IFC property: Reference, ...
        Public Property Value As String 'value of the IFC property

        Public Overrides Function ToString() As String
            ' For example, Action "append value", Key "Reference" and an empty Value give "Append
            ' / Reference".
            If String.IsNullOrEmpty(Key) Then
                Return ActionResolved.ToString
            Else
                If String.IsNullOrEmpty(Value) Then
                    Return $"{ActionResolved} / {Key}"
                Else
                    Return $"{ActionResolved} / {Key}={Value}"
                End If
            End If
        End Function

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                ' Only the key is checked, so an item whose action resolves to ERROR still passes.
                Return Not String.IsNullOrEmpty(Key)
            End Get
        End Property


        Public Sub New(action As String, key As String, value As String)
            Me.Action = action
            Me.Key = key
            Me.Value = value
        End Sub
    End Class

End Namespace
