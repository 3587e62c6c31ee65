Namespace ReferenceGeometry
''' <summary>
''' A collection of <see cref="Triangle3D"/> objects.
''' </summary>
Public Class Triangle3DCollection
    Implements IEnumerable(Of Triangle3D)


    ''' <summary>
    ''' Create a new <see cref="Triangle3DCollection"/> with limited ammount of capacity.
    ''' </summary>
    ''' <param name="capacity">Gets or sets the number of elements that the <see cref="Triangle3DCollection"/> can contain.</param>
    Public Sub New(capacity As Integer)

        Dim column As Integer = 1
        While True

            ' With "/" on Integers the division is done in Doubles, so Ceiling rounds up partial
            ' rows. For 5000: 5000 and 2500 are both 1770 or more, 3 rows give 1667, so rowSize is
            ' 1667 and rowCapacity is 3.
            If System.Math.Ceiling(capacity / column) >= 1770 Then
                column += 1
            Else
                Me.rowSize = If(capacity = 0, 1770, CInt(System.Math.Ceiling(capacity / column)))
                Me.rowCapacity = column
                Me.currentRow = 0
                ' rowCapacity only presizes the outer list. More rows are still added when needed.
                Me.rows = New List(Of List(Of Triangle3D))(rowCapacity)
                Me.currentColumn = 0
                Me.isEmpty = True
                Exit While
            End If
        End While
    End Sub

    Private rows As List(Of List(Of Triangle3D))
    Private rowCapacity As Integer
    Private currentRow As Integer
    Private currentColumn As Integer
    Private isEmpty As Boolean
    Private rowSize As Integer


    ''' <summary>
    ''' Creates a new empty <see cref="Triangle3DCollection"/>.
    ''' </summary>
    Public Sub New()

        Me.rowCapacity = 0
        Me.currentRow = 0
        Me.currentColumn = 0
        ' Without a capacity every row holds 1770 triangles.
        Me.rowSize = 1770
        Me.rows = New List(Of List(Of Triangle3D))
        isEmpty = True
    End Sub

    ''' <summary>
    ''' Gets the <see cref="Triangle3D"/> at a particular index.
    ''' </summary>
    ''' <param name="index">The index.</param>
    ''' <returns>The <see cref="Triangle3D"/>.</returns>
    Default Public ReadOnly Property Item(index As Integer) As Triangle3D?
        Get
            ' Returning Nothing instead of throwing is how the enumerator detects the end.
            If Me.isEmpty Or index < 0 Then
                Return Nothing
            Else

                ' For rowSize 1667 and index 4000, row 2 and position 666 are used.
                Dim cur As Integer = CInt(System.Math.Floor(index / Me.rowSize))
                Dim res As Integer = index Mod Me.rowSize

                If cur + 1 > Me.rows.Count Then
                    Return Nothing
                ElseIf cur + 1 = Me.rows.Count Then
                    ' Only the last row may be partly filled. currentColumn is the number of items
                    ' in it.
                    If res + 1 > Me.currentColumn Then
                        Return Nothing
                    Else
                        Return Me.rows(cur)(res)
                    End If
                Else
                    Return Me.rows(cur)(res)
                End If

            End If
        End Get
    End Property

    ''' <summary>
    ''' The number of elements that the <see cref="Triangle3DCollection"/> contains.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Dim result As Integer = 0

            If Me.isEmpty Then
                result = 0
            Else
                ' Every row before currentRow is full. With currentRow 2, currentColumn 666 and
                ' rowSize 1667 the count is 2 * 1667 + 666 = 4000.
                result = Me.currentRow * Me.rowSize + Me.currentColumn
            End If

            Return result
        End Get
    End Property

    ''' <summary>
    ''' Adds an element to the end of the <see cref="Triangle3DCollection"/>.
    ''' </summary>
    ''' <param name="item">An object to be added.</param>
    Public Sub Add(item As Triangle3D)

        ' The first Add creates row 0. currentColumn is still 0, so the item lands at index 0.
        If Me.rows.Count = 0 Then

            Me.rows.Add(New List(Of Triangle3D)(Me.rowSize))

            ' This means a new row is required
        ElseIf currentColumn = Me.rowSize Then

            ' A row is added only if none exists past the current one.
            If Me.currentRow + 2 > Me.rows.Count Then
                Me.rows.Add(New List(Of Triangle3D)(Me.rowSize))
            End If
            Me.currentRow += 1
            Me.currentColumn = 0
        End If

        Me.rows(Me.currentRow).Add(item)

        Me.currentColumn += 1
        Me.isEmpty = False
    End Sub


    ''' <summary>
    ''' Trims the excess capacity assigned to this <see cref="Triangle3DCollection"/>.
    ''' </summary>
    Public Sub TrimExcess()
        ' Earlier rows are always full, so only the current row can carry unused capacity.
        If rows.Count > 0 Then rows(currentRow).TrimExcess()
    End Sub


    ''' <summary>
    ''' Gets an <see cref="Triangle3DEnumerator"/> for this <see cref="Triangle3DCollection"/>.
    ''' </summary>
    ''' <returns>The <see cref="Triangle3DEnumerator"/>.</returns>
    Public Function GetEnumerator() As IEnumerator(Of Triangle3D) Implements IEnumerable(Of Triangle3D).GetEnumerator

        Return New Triangle3DEnumerator(Me)
    End Function

    ''' <summary>
    ''' Gets an <see cref="Triangle3DEnumerator"/> for this <see cref="Triangle3DCollection"/>.
    ''' </summary>
    ''' <returns>The <see cref="Triangle3DEnumerator"/>.</returns>
    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator

        Return Me.GetEnumerator()
    End Function
End Class
End Namespace
