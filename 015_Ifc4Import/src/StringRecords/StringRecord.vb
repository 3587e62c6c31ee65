' A value type that groups seven strings and compares them field by field through IEquatable, with
' Matches wrapping the same check for a boxed argument. The hash uses only the name and type, so
' records that differ in other fields can share a hash and are separated by Equals.
Namespace StringRecords

        Friend Structure StringRecord
            Implements IEquatable(Of StringRecord)

            Friend _name As String
            Friend _type As String
            Friend _path As String
            Friend _title As String
            Friend _label As String
            Friend _category As String
            Friend _description As String


            Public Overrides Function GetHashCode() As Int32
                ' Needs _name and _type to be set: a default StringRecord has both fields as
                ' Nothing, and calling GetHashCode on Nothing throws a NullReferenceException.
                Return (_name.GetHashCode() Xor _type.GetHashCode())
            End Function
            Public Function Matches(obj As Object) As Boolean
                If obj Is Nothing OrElse Not TypeOf obj Is StringRecord Then Return False
                Return Me.Equals(CType(obj, StringRecord))
            End Function
            Public Overloads Function Equals(other As StringRecord) As Boolean Implements IEquatable(Of StringRecord).Equals
                ' All seven fields must match, and the first field that differs returns False.
                If Me._name <> other._name Then Return False
                If Me._type <> other._type Then Return False
                If Me._label <> other._label Then Return False
                If Me._category <> other._category Then Return False

                If Me._title <> other._title Then Return False
                If Me._path <> other._path Then Return False

                If Me._description <> other._description Then Return False
                Return True
            End Function
        End Structure


    End Namespace
