' Gives a read-only table collection value equality with a mutable TableViewCollection or another
' read-only collection. Both typed overloads apply the same test: the counts must match, then
' every table in this collection must be found by the other's Contains, regardless of order.
Namespace DataModelView

    ''' <summary>
    '''     Represents a read-only strongly-typed collection of tables that can be individually accessed (see <see cref="TableViewCollection"/>).
    ''' </summary>
    Public Class TableViewReadOnlyCollection
        Inherits Collections.ChainedReadOnlyCollection(Of TableView)
        Implements IEquatable(Of TableViewReadOnlyCollection)
        Implements IEquatable(Of TableViewCollection)

        Public Overrides Function Equals(obj As Object) As Boolean
            ' The mutable collection type is checked first; any other type, including Nothing,
            ' falls through to False.
            If TypeOf obj Is TableViewCollection Then
                Return Equals(DirectCast(obj, TableViewCollection))
            ElseIf TypeOf obj Is TableViewReadOnlyCollection Then
                Return Equals(DirectCast(obj, TableViewReadOnlyCollection))
            End If

            Return False
        End Function

        Public Overloads Function Equals(other As TableViewCollection) As Boolean _
            Implements IEquatable(Of TableViewCollection).Equals

            ' Comparing counts first rejects, for example, {A,B} against {A,B,C} without a
            ' membership scan; a Nothing argument is not handled here and fails at Count.
            If other.Count <> Me.Count Then
                Return False
            End If

            ' Order does not matter: {A,B} equals {B,A} because each table only has to be found by
            ' Contains.
            For Each row In Me
                If other.Contains(row) = False Then
                    Return False
                End If
            Next

            Return True
        End Function

        Public Overloads Function Equals(other As TableViewReadOnlyCollection) As Boolean _
            Implements IEquatable(Of TableViewReadOnlyCollection).Equals

            If other.Count <> Me.Count Then
                Return False
            End If

            For Each row In Me
                If other.Contains(row) = False Then
                    Return False
                End If
            Next

            Return True
        End Function

    End Class

End Namespace
