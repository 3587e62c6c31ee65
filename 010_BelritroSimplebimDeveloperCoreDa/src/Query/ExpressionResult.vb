' Holds the outcome of evaluating an expression: either a cell value with an optional unit, or an
' error. Friend setters fill it in after construction, and read-only properties expose it through
' IExpressionResult. IsError and HasUnit only test whether the error or unit field is set, so
' setting an error leaves any stored value in place.
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Query
Public Class ExpressionResult
    Implements IExpressionResult

    ''' <summary>
    ''' Starts with no value, unit or error, so IsError and HasUnit are both false until a setter
    ''' runs.
    ''' </summary>
    Friend Sub New()
        ' do nothing
    End Sub

    ''' <summary>
    ''' The unit may be Nothing, in which case HasUnit is false and the display text uses the
    ''' value's plain ToString.
    ''' </summary>
    Friend Sub SetValue(valueBase As CellValueBase, valueUnitDef As UnitDefinitionBase)

        m_valueBase = valueBase
        m_Unit = valueUnitDef

    End Sub

    ''' <summary>
    ''' Each SetError overload replaces any error stored earlier.
    ''' </summary>
    Friend Sub SetError(message As String)
        m_ErrorResult = New ExpressionErrorResult(message)
    End Sub

    Friend Sub SetError(exeption As Exception)
        m_ErrorResult = New ExpressionErrorResult(exeption)
    End Sub

    Friend Sub SetError(exeption As Exception, message As String)
        m_ErrorResult = New ExpressionErrorResult(exeption, message)
    End Sub

    Public ReadOnly Property IsError As Boolean Implements IExpressionResult.IsError
        Get
            Return m_ErrorResult IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property ErrorResult As ExpressionErrorResult Implements IExpressionResult.ErrorResult
        Get
            Return m_ErrorResult
        End Get
    End Property

    Public ReadOnly Property Value As CellValueBase Implements IExpressionResult.Value
        Get
            Return m_valueBase
        End Get
    End Property

    Public ReadOnly Property HasUnit As Boolean Implements IExpressionResult.HasUnit
        Get
            Return m_Unit IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property Unit As UnitDefinitionBase Implements IExpressionResult.Unit
        Get
            Return m_Unit
        End Get
    End Property

    Private m_valueBase As CellValueBase
    Private m_Unit As UnitDefinitionBase
    Private m_ErrorResult As ExpressionErrorResult

    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Overridable ReadOnly Property DebuggerDisplayValue As String
        Get
            Try
                Dim result As String = String.Empty
                If IsError Then
                    If ErrorResult.HasMessage Then
                        result = ErrorResult.Message
                    End If
                    ' When both a message and an exception are present, the exception's message
                    ' wins because it is assigned last.
                    If ErrorResult.HasExeption Then
                        result = ErrorResult.Exception.Message
                    End If
                    Return result
                End If

                If HasUnit Then
                    ' A unit is taken to mean the value is a MeasureValue; if it is not, the cast
                    ' throws and the catch returns that exception's message.
                    result = DirectCast(Value, MeasureValue).ToString(Me.Unit)
                Else
                    result = Value.ToString()
                End If
                Return result
            Catch ex As Exception
                Return ex.Message
            End Try
        End Get
    End Property
End Class
End Namespace
