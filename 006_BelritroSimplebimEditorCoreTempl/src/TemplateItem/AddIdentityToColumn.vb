' Holds the table, existing column and identity references and a default flag for adding an
' identity to a column. IsValid requires all three references to be non-empty. MakeDefaultResolved
' turns the MakeDefault text into a Boolean through TemplateItemBase.ResolveBoolean.
Namespace TemplateItem
''' <summary>
''' Adds an identity to a column of a table.
''' </summary>
Public Class AddIdentityToColumn
    Inherits ModelSchemaItemBase

    Public Property TableKeyOrName As String
    Public Property ExistingColumnKeyOrName As String
    Public Property IdentityKeyOrName As String
    ''' <summary>
    ''' If True or Boolean then sets the column as default. Otherwise does not.
    ''' </summary>
    Public Property MakeDefault As String
    Public ReadOnly Property MakeDefaultResolved As Boolean
        Get
            Dim isBoolean = TemplateItemBase.ResolveBoolean(MakeDefault)
            ' Any MakeDefault text that ResolveBoolean leaves without a value counts as False, so
            ' the flag is only on when the text resolves to True.
            If isBoolean.HasValue Then Return isBoolean.Value
            Return False
        End Get
    End Property


    Public Overrides ReadOnly Property IsValid As Boolean
        Get
            ' IsNullOrEmpty lets through a reference made only of spaces, unlike a whitespace
            ' check.
            If String.IsNullOrEmpty(TableKeyOrName) Then Return False
            If String.IsNullOrEmpty(ExistingColumnKeyOrName) Then Return False
            If String.IsNullOrEmpty(IdentityKeyOrName) Then Return False
            Return True
        End Get
    End Property

    Public Sub New(tableKeyOrName As String, existingColumnKeyOrName As String, identityKeyOrName As String, makeDefault As String)
        Me.TableKeyOrName = tableKeyOrName
        Me.ExistingColumnKeyOrName = existingColumnKeyOrName
        Me.IdentityKeyOrName = identityKeyOrName
        Me.MakeDefault = makeDefault
    End Sub
End Class
End Namespace
