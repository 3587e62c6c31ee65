' Written for the build: SR, the column-type names the list and binary columns return from
' ColumnTypeAsString (no resource file holds them). Like DoubleListColumn's "Double", a list column
' names its element type; ColumnBase.ToString appends the list suffix.
Namespace DataModel.Columns

    Friend NotInheritable Class SR

        Friend Shared ReadOnly Property SR_Binary As String
            Get
                Return "Binary"
            End Get
        End Property

        Friend Shared ReadOnly Property SR_BooleanList As String
            Get
                Return "Boolean"
            End Get
        End Property

        Friend Shared ReadOnly Property SR_IntegerList As String
            Get
                Return "Integer"
            End Get
        End Property

        Friend Shared ReadOnly Property SR_LogicalList As String
            Get
                Return "Logical"
            End Get
        End Property

    End Class

End Namespace
