Namespace TemplateItem
''' <summary>
''' Adds an identity to a match table.
''' </summary>
Public Class AddIdentityToTable
    Inherits ModelSchemaItemBase

    Public Property TableKeyOrName As String
    Public Property IdentityKeyOrName As String
    ''' <summary>
    ''' If True or Boolean then sets the column as default. Otherwise does not.
    ''' </summary>
    Public Property MakeDefault As String
    ''' <summary>
    ''' Any MakeDefault that does not resolve to a Boolean counts as False.
    ''' </summary>
    Public ReadOnly Property MakeDefaultResolved As Boolean
        Get
            Dim isBoolean = TemplateItemBase.ResolveBoolean(MakeDefault)
            If isBoolean.HasValue Then Return isBoolean.Value
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Both references are required, and an identity with the same text as its table is rejected.
    ''' </summary>
    Public Overrides ReadOnly Property IsValid As Boolean
        Get
            If String.IsNullOrEmpty(TableKeyOrName) Then Return False
            If TableKeyOrName = IdentityKeyOrName Then Return False
            If String.IsNullOrEmpty(IdentityKeyOrName) Then Return False
            Return True
        End Get
    End Property

    Public Sub New(tableKeyOrName As String, identityKeyOrName As String, makeDefault As String)
        Me.TableKeyOrName = tableKeyOrName
        Me.IdentityKeyOrName = identityKeyOrName
        Me.MakeDefault = makeDefault
    End Sub
End Class
End Namespace
