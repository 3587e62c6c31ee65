' Abstract base for database-backed tables that adds forwarding constructors and a formatted key
' string built from an error resource.
Namespace DataModel
    Public MustInherit Class DatabaseTable
        Inherits Table

        Friend Sub New(ByVal identity As Identification.IdentityBase, ByVal parent As Model, ByVal keyValue As Int32, ByVal initialColumnCapacity As Int32)
            MyBase.New(identity, parent, keyValue, initialColumnCapacity)
        End Sub

        Friend Sub New(ByVal source As Table)
            MyBase.New(source)
        End Sub

        ''' <summary>
        ''' Inserts the table's Key into the resource format string as its only argument, so the
        ''' resource may use no placeholder above {0}, or String.Format throws FormatException.
        ''' </summary>
        Friend ReadOnly Property FormatTableKey() As String
            Get
                Return [String].Format(My.Resources.error3_debugTableString, Key)
            End Get
        End Property

    End Class
End Namespace
