' Holds a read-only snapshot of one cell: a status, an optional value and an optional type name.
' The constructors either derive the status from whether a value is given, take it directly, or
' copy all three members from a Cell. Equality treats two cells with the same non-Available status
' as equal whatever their value or type name. Available cells must also match on type name and
' value. The = and <> operators and GetHashCode follow the same rule.
Namespace DataModel

    Public Class CellData

        ''' <summary>
        ''' (Serialized) Get the CellStatus
        ''' </summary>
        ''' <value>The CellStatus.</value>
        Public ReadOnly Property Status As CellStatus

        ''' <summary>
        ''' (Serialized) Get the Cell-Range.
        ''' </summary>
        ''' <value>The cell-range.</value>
        Public ReadOnly Property Value As CellValueBase

        ''' <summary>
        ''' Get the type's name if the cell value. It will be queried from the column if needed, in order to avoid unnecessary serialization.
        ''' </summary>
        ''' <value>The type name.</value>
        Public ReadOnly Property TypeName As String

        ''' <summary>
        ''' A Nothing value gives Unavailable and any other value gives Available, so the status
        ''' always agrees with the value here; TypeName is left Nothing.
        ''' </summary>
        Public Sub New(value As CellValueBase)
            If value Is Nothing Then
                Me.Status = CellStatus.Unavailable
                Me.Value = Nothing
                Me.TypeName = Nothing
            Else
                Me.Status = CellStatus.Available
                Me.Value = value
                Me.TypeName = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Same status rule as the single-argument constructor, but the type name is stored even
        ''' when the value is Nothing.
        ''' </summary>
        Public Sub New(value As CellValueBase, typeName As String)
            If value Is Nothing Then
                Me.Status = CellStatus.Unavailable
                Me.Value = Nothing
                Me.TypeName = typeName
            Else
                Me.Status = CellStatus.Available
                Me.Value = value
                Me.TypeName = typeName
            End If
        End Sub

        ''' <summary>
        ''' Value is always Nothing here whatever status is passed, so an Available cell built this
        ''' way has no value.
        ''' </summary>
        Public Sub New(status As CellStatus)
            Me.Status = status
            Me.Value = Nothing
            Me.TypeName = Nothing
        End Sub

        Public Sub New(status As CellStatus, typeName As String)
            Me.Status = status
            Me.Value = Nothing
            Me.TypeName = typeName
        End Sub

        ''' <summary>
        ''' Copies Status, Value and TypeName from the cell; passing Nothing would fail on the first
        ''' member access.
        ''' </summary>
        Public Sub New(cell As Cell)
            Me.Status = cell.Status
            Me.Value = cell.Value
            Me.TypeName = cell.TypeName
        End Sub

        ''' <summary>
        ''' Two Nothing operands are equal; a Nothing left with a non-null right is unequal;
        ''' otherwise Equals decides.
        ''' </summary>
        Public Overloads Shared Operator =(left As CellData, right As CellData) As Boolean
            If left Is Nothing Then
                Return right Is Nothing
            End If
            Return left.Equals(right)
        End Operator

        Public Overloads Shared Operator <>(left As CellData, right As CellData) As Boolean
            Return Not (left = right)
        End Operator

        Public Overloads Overrides Function Equals(other As Object) As Boolean
            If other Is Nothing Then
                Return False
            End If
            If TypeOf other Is CellData Then
                Return Equals(DirectCast(other, CellData))
            End If
            Return False
        End Function

        Public Overloads Function Equals(other As CellData) As Boolean
            If other Is Nothing Then
                Return False
            Else
                If Status = other.Status Then
                    ' Value and type name only matter for Available cells; for example two
                    ' Unavailable cells with different values fall through to True.
                    If Status = CellStatus.Available Then
                        If TypeName <> other.TypeName Then
                            Return False
                        End If
                        ' Relies on the = operator of CellValueBase for the value comparison.
                        Return Value = other.Value
                    Else
                        Return True
                    End If
                End If
            End If
            Return False
        End Function


        Public Overloads Overrides Function GetHashCode() As Integer
            ' Hashing only the status for non-Available cells keeps equal objects on equal hashes,
            ' since Equals ignores value and type name there.
            If Status <> CellStatus.Available Then
                Return Status.GetHashCode()
            End If
            If Value IsNot Nothing AndAlso TypeName IsNot Nothing Then
                Return Value.GetHashCode() Xor TypeName.GetHashCode()
            ElseIf Value IsNot Nothing AndAlso TypeName Is Nothing Then
                Return Value.GetHashCode()
            ElseIf Value Is Nothing AndAlso TypeName IsNot Nothing Then
                Return Status.GetHashCode() Xor TypeName.GetHashCode()
            End If
            Return Status.GetHashCode()
        End Function

    End Class

End Namespace
