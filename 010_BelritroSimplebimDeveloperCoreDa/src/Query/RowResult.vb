' Pairs a query Row with the ExpressionResult computed for it, and exposes that result's error,
' value and unit through IExpressionResult by forwarding each member to Result. Results are
' ordered and matched by the row's key value. ExpressionErrorResult carries an exception, a
' message, or both, and reports which of them is present.
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Query
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public Class RowResult
        Implements IComparable(Of RowResult), IEquatable(Of RowResult), IExpressionResult
        ''' <summary>Initializes a new instance of the <see cref="RowResult"/> class.</summary>
        ''' <param name="row">The row.</param>
        Friend Sub New(row As Row)
            Me.Row = row
        End Sub

        Public ReadOnly Property Row As Row

        Private _result As ExpressionResult
        ''' <summary>
        ''' The getter creates an empty ExpressionResult on first read. The forwarding properties
        ''' and SetError therefore always have an instance to work with, and assigning Nothing only
        ''' causes a fresh empty result on the next read.
        ''' </summary>
        Public Property Result As ExpressionResult
            Get
                If _result Is Nothing Then
                    _result = New ExpressionResult
                End If
                Return _result
            End Get
            Set(value As ExpressionResult)
                _result = value
            End Set
        End Property

        Public ReadOnly Property IsError As Boolean Implements IExpressionResult.IsError
            Get
                Return Result.IsError
            End Get
        End Property
        Public ReadOnly Property ErrorResult As ExpressionErrorResult Implements IExpressionResult.ErrorResult
            Get
                Return Result.ErrorResult
            End Get
        End Property
        Public ReadOnly Property Value As CellValueBase Implements IExpressionResult.Value
            Get
                Return Result.Value
            End Get
        End Property
        Public ReadOnly Property HasUnit As Boolean Implements IExpressionResult.HasUnit
            Get
                Return Result.HasUnit
            End Get
        End Property
        Public ReadOnly Property Unit As UnitDefinitionBase Implements IExpressionResult.Unit
            Get
                Return Result.Unit
            End Get
        End Property

        ''' <summary>
        ''' Orders only by Row.KeyValue, ignoring the table and the result. Two results for rows
        ''' with equal keys from different tables therefore compare as 0. The other result must not
        ''' be Nothing.
        ''' </summary>
        Public Function CompareTo(other As RowResult) As Integer Implements IComparable(Of RowResult).CompareTo
            Return Row.KeyValue.CompareTo(other.Row.KeyValue)
        End Function
        ''' <summary>
        ''' Equality also looks only at the row key value, matching CompareTo, so the computed
        ''' results are not compared.
        ''' </summary>
        Public Overloads Function Equals(other As RowResult) As Boolean Implements IEquatable(Of RowResult).Equals
            Return Row.KeyValue.Equals(other.Row.KeyValue)
        End Function

        ''' <summary>
        ''' Going through Result means an error can be recorded even before any result was assigned.
        ''' </summary>
        Public Sub SetError(message As String)
            Result.SetError(message)
        End Sub

        <EditorBrowsable(EditorBrowsableState.Never)>
        Public ReadOnly Property DebuggerDisplayValue As String
            Get
                ' Any failure while building the text is returned as the exception message, so the
                ' debugger display never throws.
                Try
                    Dim str = Result.DebuggerDisplayValue

                    ' Produces text such as "Dict Walls / 42: …", where the row's table name and
                    ' key come before the result's own display text.
                    Dim r As String = $"Dict {Row.Table.Name} / {Row.KeyValue}"

                    str = $"{r}: {str}"
                    Return str
                Catch ex As Exception
                    Return ex.Message
                End Try
            End Get
        End Property
    End Class

    Public Class ExpressionErrorResult
        Public Sub New(ex As Exception)
            Exception = ex
        End Sub
        Public Sub New(message As String)
            Me.Message = message
        End Sub
        Public Sub New(ex As Exception, message As String)
            Exception = ex
            Me.Message = message
        End Sub

        Public ReadOnly Property Exception As Exception
        ''' <summary>
        ''' True only for the constructors that take an exception.
        ''' </summary>
        Public ReadOnly Property HasExeption As Boolean
            Get
                Return Exception IsNot Nothing
            End Get
        End Property
        Public ReadOnly Property Message As String
        ''' <summary>
        ''' False for a missing, empty or whitespace-only message, so the exception-only constructor
        ''' gives False.
        ''' </summary>
        Public ReadOnly Property HasMessage As Boolean
            Get
                Return Not String.IsNullOrWhiteSpace(Message)
            End Get
        End Property
    End Class
End Namespace
