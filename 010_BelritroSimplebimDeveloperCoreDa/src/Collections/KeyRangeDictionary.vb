' Maps integer keys to values by splitting key - minKey into a bucket index and an offset within a
' bucket of width step_. In fixed mode each bucket in raster is a TValue array indexed by that
' offset, and a Nothing slot means the key is absent. Otherwise each bucket is a Dictionary keyed
' by the full key. Add, ContainsKey, Item and TryGetValue all repeat the same bucket arithmetic,
' and Close releases the buckets.
Option Strict On
Namespace Collections
Public Class KeyRangeDictionary(Of TValue)
    Private groups As List(Of Dictionary(Of Integer, TValue))
    Private raster() As Object
    Private step_ As Integer
    Private maxLimit As Integer
    Private minKey As Integer
    Private isFixed As Boolean

    Public Sub Close()
        If Me.isFixed Then
            For i As Integer = 0 To Me.maxLimit - 1
                Me.raster(i) = Nothing
            Next
            Me.raster = Nothing
        Else
            For i As Integer = 0 To Me.maxLimit - 1
                Me.groups(i) = Nothing
            Next
            Me.groups = Nothing
        End If
    End Sub
    ''' <summary>
    ''' For minKey 100 and step_ 10, key 123 gives i = 23, bucket p = 2 and, in fixed mode, slot q =
    ''' 3. A repeated key overwrites that slot in fixed mode, but in dictionary mode it makes
    ''' Dictionary.Add throw.
    ''' </summary>
    Public Sub Add(key As Integer, value As TValue)
        Dim i As Integer = key - minKey
        Dim p As Integer = CInt(System.Math.Floor(i / Me.step_))

        If Me.isFixed Then
            Dim q As Integer = i Mod Me.step_
            CType(Me.raster(p), TValue())(q) = value
        Else
            Me.groups(p).Add(key, value)
        End If
    End Sub
    Public Function ContainsKey(key As Integer) As Boolean
        If key < Me.minKey Then Return False

        Dim i As Integer = key - Me.minKey
        Dim p As Integer = CInt(System.Math.Floor(i / Me.step_))

        If Me.isFixed Then
            Dim q As Integer = i Mod Me.step_
            ' In fixed mode, a stored Nothing cannot be told apart from a key that was never
            ' added.
            Return Not (CType(Me.raster(p), TValue())(q) Is Nothing)
        Else
            Return Me.groups(p).ContainsKey(key)
        End If
    End Function
    Default Public ReadOnly Property Item(key As Integer) As TValue
        Get
            Dim value As TValue = Nothing
            If key < Me.minKey Then Return Nothing

            Dim i As Integer = key - Me.minKey
            Dim p As Integer = CInt(System.Math.Floor(i / Me.step_))

            If Me.isFixed Then
                Dim q As Integer = i Mod Me.step_
                Return CType(Me.raster(p), TValue())(q)
            Else
                If Not Me.groups(p).TryGetValue(key, value) Then
                    Return Nothing
                Else
                    Return value
                End If
            End If
        End Get
    End Property
    Public Function TryGetValue(key As Integer, ByRef value As TValue) As Boolean
        Dim result As TValue = Nothing
        If key < Me.minKey Then
            Return False
        End If

        Dim i As Integer = key - Me.minKey
        Dim p As Integer = CInt(System.Math.Floor(i / Me.step_))

        ' Keys beyond the last bucket return False here instead of indexing past the bucket
        ' storage.
        If p >= Me.maxLimit Then
            Return False
        End If
        If Me.isFixed Then
            Dim q As Integer = i Mod Me.step_
            result = CType(Me.raster(p), TValue())(q)
            If result Is Nothing Then
                Return False
            End If
            value = result
            Return True
        Else
            If Not Me.groups(p).TryGetValue(key, result) Then
                Return False
            End If
            value = result
            Return True
        End If
    End Function
End Class
End Namespace
