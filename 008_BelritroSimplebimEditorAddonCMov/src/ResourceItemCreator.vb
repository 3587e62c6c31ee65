' Defines the objects used to sort and display tasks backed by data cube rows. A comparer orders
' Task objects by planned start and then by planned end. TaskItem wraps a RowView and holds
' planned and actual times, a length and a derived-length flag. TaskType pairs a name with a
' color. TaskItem and TaskType override Equals and GetHashCode so they can serve as keys in hashed
' collections. TaskItem identity rests on its row plus its planned times, and TaskType identity
' rests on its name alone.
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

Namespace Belritro.Simplebim.Editor.Addon.CMovie

    ''' <summary>
    ''' Sorts tasks by earlier planned start first and breaks ties by planned end, so of two tasks
    ''' starting together the one ending sooner comes first; Compare returns 0 only when both times
    ''' match.
    ''' </summary>
    Public Class TaskChronologicalComparer
        Implements IComparer(Of Task)

        Public Function Compare(ByVal x As Task, ByVal y As Task) As Integer Implements System.Collections.Generic.IComparer(Of Task).Compare

            Dim returnValue As Integer = 1

            returnValue = x.PlannedStartTime.CompareTo(y.PlannedStartTime)
            If returnValue = 0 Then
                returnValue = x.PlannedEndTime.CompareTo(y.PlannedEndTime)
            End If

            Return returnValue

        End Function
    End Class

    ''' <summary>
    ''' Wraps one RowView for display and sorting; the times and length are plain values set from
    ''' outside, not read from the row.
    ''' </summary>
    Public Class TaskItem
        Implements IComparable(Of TaskItem)

        Private _row As RowView

        Private _plannedStartTime As Date
        Private _plannedEndTime As Date

        Private _actualStartTime As Date
        Private _actualEndTime As Date

        Private _length As TimeSpan

        ''' <summary>
        ''' Column whose string value becomes IdentificationPropertyValue; when it is Nothing that
        ''' property is empty.
        ''' </summary>
        Private _identCol As ColumnView

        ''' <summary>
        ''' Only stored and returned through SetDerivedLength and GetDerivedLength; nothing in this
        ''' class reads it to change Length.
        ''' </summary>
        Private _derivedLength As Boolean

        <DisplayName("Object Class")>
        Public ReadOnly Property ObjectClass As String
            Get
                ' Reports the name of the table that the wrapped row belongs to.
                Return _row.Table.Name
            End Get
        End Property

        Public Property Length() As TimeSpan
            Get
                Return _length
            End Get
            Set(ByVal value As TimeSpan)
                _length = value
            End Set
        End Property

        <DisplayName("Property")>
        Public ReadOnly Property IdentificationPropertyValue() As String
            Get
                Dim result As String
                If (Not _identCol Is Nothing) Then
                    result = String.Empty
                    ' Reads the identification column's value from the underlying model row by
                    ' key; a failed read falls through to the empty string instead of returning
                    ' whatever result holds.
                    If _row.ModelRow.Helper.TryGetString(_identCol.Key, result) Then
                        Return result
                    End If
                End If
                Return String.Empty
            End Get
        End Property

        <DisplayName("Planned Start Time")>
        Public Property PlannedStartTime() As Date
            Get
                Return _plannedStartTime
            End Get
            Set(ByVal value As Date)
                _plannedStartTime = value
            End Set
        End Property

        <DisplayName("Planned End Time")>
        Public Property PlannedEndTime() As Date
            Get
                Return _plannedEndTime
            End Get
            Set(ByVal value As Date)
                _plannedEndTime = value
            End Set
        End Property

        <DisplayName("Actual Start Time")>
        Public Property ActualStartTime() As Date
            Get
                Return _actualStartTime
            End Get
            Set(ByVal value As Date)
                _actualStartTime = value
            End Set
        End Property

        <DisplayName("Actual End Time")>
        Public Property ActualEndTime() As Date
            Get
                Return _actualEndTime
            End Get
            Set(ByVal value As Date)
                _actualEndTime = value
            End Set
        End Property

        Public Function GetRowView() As RowView
            Return _row
        End Function

        Public Function GetDerivedLength() As Boolean
            Return _derivedLength
        End Function

        Public Sub SetDerivedLength(ByVal value As Boolean)
            _derivedLength = value
        End Sub

        ''' <summary>
        ''' Hashes on the row alone, which stays consistent with Equals because equal items must
        ''' share the same row; items for one row with different planned times simply collide.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return _row.GetHashCode()
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Nothing OrElse Not TypeOf obj Is TaskItem Then
                Return False
            End If
            Dim other As TaskItem = DirectCast(obj, TaskItem)
            ' Uses the RowView = operator rather than reference identity, so two views that the
            ' operator judges equal count as the same row.
            If Not _row = other._row Then
                Return False
            End If

            If PlannedStartTime <> other.PlannedStartTime Then
                Return False
            End If
            If PlannedEndTime <> other.PlannedEndTime Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Orders by planned start only, unlike TaskChronologicalComparer, so CompareTo can return
        ''' 0 for items that Equals treats as different.
        ''' </summary>
        Public Function CompareTo(ByVal other As TaskItem) As Integer Implements IComparable(Of TaskItem).CompareTo
            Return Me.PlannedStartTime.CompareTo(other.PlannedStartTime)
        End Function

    End Class

    ''' <summary>
    ''' Pairs a task category name with a color.
    ''' </summary>
    Public Class TaskType

        Private _name As String
        Private _color As Color

        Public Sub New(name As String, color As Color)
            _name = name
            _color = color
        End Sub

        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        Public Property Color() As Color
            Get
                Return _color
            End Get
            Set(ByVal value As Color)
                _color = value
            End Set
        End Property

        ''' <summary>
        ''' Equality and hashing use only Name, so two instances with the same name but different
        ''' colors are equal and hash alike; Name should not change while an instance sits in a
        ''' hashed collection.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return Name.GetHashCode()
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Nothing OrElse Not TypeOf obj Is TaskType Then
                Return False
            End If
            Dim other As TaskType = DirectCast(obj, TaskType)
            If Name <> other.Name Then
                Return False
            End If

            Return True
        End Function

    End Class

End Namespace
