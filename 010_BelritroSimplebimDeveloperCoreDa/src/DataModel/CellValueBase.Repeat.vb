' Abstract base for one cell's value in the data cube. Its = and <> operators and Equals(Object)
' all route to the typed Equals(CellValueBase) overload that each subclass supplies. Subclasses
' also supply a display string, a type name, a column type, an aggregation kind, an item count and
' a raw value. They write themselves in binary to either a StreamSectionWriter or a
' ContiguousMemoryStream, optionally preceded by a one-byte field code.
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns

Namespace DataModel
    Public MustInherit Class CellValueBase

        ''' <summary>
        ''' Is the cell empty
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable ReadOnly Property IsEmpty As Boolean
            Get
                ' Default for every value; subclasses override this to report an empty cell.
                Return False
            End Get
        End Property

        Public Shared Operator =(ByVal left As CellValueBase, ByVal right As CellValueBase) As Boolean
            ' Nothing equals only Nothing. A non-null left is passed to its own typed Equals, so
            ' comparing a value with Nothing depends on the subclass's Equals override.
            If left Is Nothing Then
                Return right Is Nothing
            Else
                Return left.Equals(right)
            End If
        End Operator

        Public Shared Operator <>(ByVal left As CellValueBase, ByVal right As CellValueBase) As Boolean
            Return Not (left = right)
        End Operator

        Public Overrides Function Equals(ByVal other As Object) As Boolean
            ' The type test rejects non-cell objects. The = operator then binds to the
            ' Equals(CellValueBase) overload rather than this method, so the two do not call each
            ' other endlessly.
            Return TypeOf other Is CellValueBase AndAlso Me = DirectCast(other, CellValueBase)
        End Function

        Public MustOverride Overrides Function ToString() As String

        Public MustOverride ReadOnly Property Type As String

        Public MustOverride ReadOnly Property DataType As ColumnType

        Public MustOverride ReadOnly Property AggregationType As AggregationType

        ''' <summary>
        '''  Returns the count of the value which is always 1 for a single value 
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public MustOverride ReadOnly Property Count As Integer

        ''' <summary>
        ''' When prefixWithFieldCode is True, the subclasses shown write a one-byte code identifying
        ''' the value kind before the payload.
        ''' </summary>
        Friend MustOverride Sub AppendToStreamSection(ByVal writer As StreamSectionWriter,
                                                      Optional ByVal prefixWithFieldCode As Boolean = True)

        Friend MustOverride Sub AppendToStream(ByVal stream As ContiguousMemoryStream, ByVal prefixWithFieldCode As Boolean)

        Friend MustOverride ReadOnly Property ValueInternal As Object

        Public MustOverride Overloads Function Equals(ByVal other As CellValueBase) As Boolean
    End Class
End Namespace
