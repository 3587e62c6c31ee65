' Keeps one process-wide array per geometry element type so many instances can point into a single
' store. Each array starts as Nothing, is created or enlarged by its SetInstance...Size method,
' and is handed out as the live array by the matching Instance function. No member here takes
' SharedGeometryArraysLock; threads sharing the arrays must lock it themselves around resizing and
' access.
Imports jalroNia.Core.Math

Namespace ReferenceGeometry
''' <summary>
'''Access to unique Reference data via Shared arrays
'''Any instances points if some may build their references to any point here
'''so a single place of reference bring huge advantage for cache system.
'''This also makes shared arrays a lookup table for vector3D maths used.
''' Arrays are ment for thread safe append/push interaction between acessing threads.
'''</summary>
Public NotInheritable Class SharedGeometryArrays
    Private Sub New()
    End Sub


    ''' <summary>
    ''' Stays Nothing until its size setter first runs, so the getter returns Nothing before then.
    ''' </summary>
    Private Shared pVertices() As Double
    Private Shared pVerticesSingle() As Single
    Private Shared pNormals() As Double
    Private Shared pNormalsSingle() As Single
    Private Shared pIndicesInt() As Integer
    Private Shared pFacesInt() As Integer
    Private Shared pIndicesLng() As Long
    Private Shared pIndicesUInt() As UInt32

    ''' <summary>
    ''' One lock for every array; ReadOnly keeps the monitor object fixed for all callers.
    ''' </summary>
    Private Shared ReadOnly pLockObj As Object = New Object()

    Public Shared ReadOnly Property SharedGeometryArraysLock() As Object
        Get
            Return pLockObj
        End Get
    End Property

    ''' <summary>
    ''' The reference returned here goes stale once a later resize replaces the array, so fetch it
    ''' again after growing.
    ''' </summary>
    Public Shared Function InstanceVertices() As Double()
        Return pVertices
    End Function

    Public Shared Function InstanceVerticesSingle() As Single()
        Return pVerticesSingle
    End Function

    Public Shared Function InstanceNormals() As Double()
        Return pNormals
    End Function

    Public Shared Function InstanceNormalsSingle() As Single()
        Return pNormalsSingle
    End Function

    Public Shared Function InstanceIndicesInteger() As Integer()
        Return pIndicesInt
    End Function
    Public Shared Function InstanceFacesInteger() As Integer()
        Return pFacesInt
    End Function

    Public Shared Function InstanceIndicesIntegerHelper() As Long()
        Return pIndicesLng
    End Function

    ''' <summary>
    ''' UInt32 is not a CLS type, so this getter is flagged non-compliant.
    ''' </summary>
    <CLSCompliant(False)>
    Public Shared Function InstanceIndicesUInteger() As UInt32()
        Return pIndicesUInt
    End Function

    ''' <summary>
    ''' Size is an element count, so size - 1 is the upper bound, and arrays only grow: with length
    ''' 100, size 150 keeps elements 0 to 99 and adds zeros at 100 to 149, while size 50 changes
    ''' nothing.
    ''' </summary>
    Public Shared Sub SetInstanceVerticesSize(ByVal size As Integer)
        If (pVertices Is Nothing) Then
            ReDim pVertices(size - 1)
        ElseIf pVertices.Length < size Then
            ' ReDim Preserve allocates a new array and copies into it, so earlier references miss
            ' later writes.
            ReDim Preserve pVertices(size - 1)
        End If
    End Sub

    Public Shared Sub SetInstanceVerticesSingleSize(ByVal size As Integer)
        If (pVerticesSingle Is Nothing) Then
            ReDim pVerticesSingle(size - 1)
        ElseIf pVerticesSingle.Length < size Then
            ReDim Preserve pVerticesSingle(size - 1)
        End If
    End Sub


    Public Shared Sub SetInstanceIndicesIntegerSize(ByVal size As Integer)
        If (pIndicesInt Is Nothing) Then
            ReDim pIndicesInt(size - 1)
        ElseIf pIndicesInt.Length < size Then
            ReDim Preserve pIndicesInt(size - 1)
        End If
    End Sub

    Public Shared Sub SetInstanceFacesIntegerSize(ByVal size As Integer)
        If (pFacesInt Is Nothing) Then
            ReDim pFacesInt(size - 1)
        ElseIf pFacesInt.Length < size Then
            ReDim Preserve pFacesInt(size - 1)
        End If
    End Sub

    Public Shared Sub SetInstanceIndicesIntegerHelperSize(ByVal size As Integer)
        If (pIndicesLng Is Nothing) Then
            ReDim pIndicesLng(size - 1)
        ElseIf pIndicesLng.Length < size Then
            ReDim Preserve pIndicesLng(size - 1)
        End If
    End Sub

    Public Shared Sub SetInstanceNormalsSize(ByVal size As Integer)
        If (pNormals Is Nothing) Then
            ReDim pNormals(size - 1)
        ElseIf pNormals.Length < size Then
            ReDim Preserve pNormals(size - 1)
        End If
    End Sub


    Public Shared Sub SetInstanceNormalsSingleSize(ByVal size As Integer)
        If (pNormalsSingle Is Nothing) Then
            ReDim pNormalsSingle(size - 1)
        ElseIf pNormalsSingle.Length < size Then
            ReDim Preserve pNormalsSingle(size - 1)
        End If
    End Sub

    ''' <summary>
    ''' Size 0 on a Nothing array gives an empty array, since the upper bound becomes -1.
    ''' </summary>
    Public Shared Sub SetInstanceIndicesUIntegerSize(ByVal size As Integer)
        If (pIndicesUInt Is Nothing) Then
            ReDim pIndicesUInt(size - 1)
        ElseIf pIndicesUInt.Length < size Then
            ReDim Preserve pIndicesUInt(size - 1)
        End If
    End Sub

End Class
End Namespace
