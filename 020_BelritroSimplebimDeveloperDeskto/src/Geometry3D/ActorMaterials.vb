' Holds either a flat array of material values or a map from geometry nodes to per-node material
' arrays, and gives instances value equality. Both constructors and both property setters
' recompute a cached hash, which GetHashCode returns, while Equals compares arrays element by
' element. TryGetTransparency reads one value from the map when it holds exactly one node.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Namespace Geometry3D
Public Class ActorMaterials
    Private m_material2D As Double()
    Private m_nodeTofeatureMaterialsMap As Dictionary(Of Geometry3DNodeBase, Double())
    Private m_hashCode As Integer 'Hashcode of the material 

    <CLSCompliant(False)>
    Public Sub New(ByVal nodeTofeatureMaterialsMap As Dictionary(Of Geometry3DNodeBase, Double()))
        m_nodeTofeatureMaterialsMap = nodeTofeatureMaterialsMap
        m_material2D = Nothing
        ' The hash is computed here and again by the property setters. GetHashCode returns this
        ' stored value.
        Me.CalculateHashCode()
    End Sub

    Public Sub New(ByVal material2D As Double())
        m_nodeTofeatureMaterialsMap = Nothing
        m_material2D = material2D
        Me.CalculateHashCode()
    End Sub

    ''' <summary>
    ''' Succeeds only when no flat array is set and the map has exactly one entry. It then returns
    ''' element 10 of that entry's array, so that array must have at least 11 elements.
    ''' </summary>
    Public Function TryGetTransparency(ByRef transparency As Double) As Boolean
        If m_material2D IsNot Nothing Then
            Return False
        ElseIf m_nodeTofeatureMaterialsMap IsNot Nothing Then
            ' With zero or several nodes it returns False and leaves transparency unchanged.
            If m_nodeTofeatureMaterialsMap.Count = 1 Then
                For Each material As Double() In m_nodeTofeatureMaterialsMap.Values
                    transparency = material(10)
                    Exit For
                Next
                Return True
            Else
                Return False
            End If
        End If

        Return False
    End Function

    <CLSCompliant(False)>
    Public Property NodeTofeatureMaterialsMap As Dictionary(Of Geometry3DNodeBase, Double())
        Get
            Return m_nodeTofeatureMaterialsMap
        End Get
        Set(ByVal value As Dictionary(Of Geometry3DNodeBase, Double()))
            m_nodeTofeatureMaterialsMap = value
            Me.CalculateHashCode()
        End Set
    End Property

    Public Property Material2D As Double()
        Get
            Return m_material2D
        End Get
        Set(ByVal value As Double())
            m_material2D = value
            Me.CalculateHashCode()
        End Set
    End Property

    Public Overrides Function GetHashCode() As Integer
        Return m_hashCode
    End Function

    Private Sub CalculateHashCode()
        Dim hashCode As Integer
        Dim length As Integer
        hashCode = 0
        ' The flat array takes precedence over the map when both are set. XOR makes the hash
        ' order-independent. For example, {1,2} and {2,1} hash alike although Equals tells them
        ' apart, and repeated values cancel, so {5,5} hashes to 0.
        If Material2D IsNot Nothing Then
            length = m_material2D.Length - 1
            For i As Integer = 0 To length
                hashCode = hashCode Xor m_material2D(i).GetHashCode()
            Next
        ElseIf m_nodeTofeatureMaterialsMap IsNot Nothing Then
            Dim id As Integer
            ' Only each key's KeyValue enters the hash, not the mapped arrays. Maps over the same
            ' nodes with different materials therefore share a hash.
            For Each item As Geometry3DNodeBase In m_nodeTofeatureMaterialsMap.Keys()
                id = item.KeyValue
                hashCode = hashCode Xor id.GetHashCode()
            Next
        End If
        m_hashCode = hashCode
    End Sub

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing Then
            Return False
        End If
        If TypeOf obj Is ActorMaterials Then
            Dim actorMaterials2 As ActorMaterials = CType(obj, ActorMaterials)
            Dim length As Integer
            ' If only one side has a flat array, the maps decide. Two instances with neither an
            ' array nor a map are unequal.
            If m_material2D IsNot Nothing AndAlso actorMaterials2.m_material2D IsNot Nothing Then
                If m_material2D.Length <> actorMaterials2.m_material2D.Length Then
                    Return False
                End If
                length = m_material2D.Length - 1
                For i As Integer = 0 To length
                    ' Double comparison means a NaN element makes arrays unequal, even when an
                    ' instance is compared with itself.
                    If m_material2D(i) <> actorMaterials2.m_material2D(i) Then
                        Return False
                    End If
                Next
                Return True
            ElseIf m_nodeTofeatureMaterialsMap IsNot Nothing AndAlso actorMaterials2.m_nodeTofeatureMaterialsMap IsNot Nothing Then
                Dim kvp As KeyValuePair(Of Geometry3DNodeBase, Double())
                Dim material As Double()
                Dim lastIndex As Integer
                ' Equal counts, plus every key here being found in the other map, mean the two key
                ' sets match.
                If m_nodeTofeatureMaterialsMap.Count <> actorMaterials2.m_nodeTofeatureMaterialsMap.Count Then
                    Return False
                End If
                For Each kvp In m_nodeTofeatureMaterialsMap
                    material = Nothing
                    If Not actorMaterials2.m_nodeTofeatureMaterialsMap.TryGetValue(kvp.Key, material) Then
                        Return False
                    End If

                    If kvp.Value.Length <> material.Length Then
                        Return False
                    End If
                    lastIndex = kvp.Value.Length - 1
                    For index As Integer = 0 To lastIndex
                        If kvp.Value(index) <> material(index) Then
                            Return False
                        End If
                    Next
                Next
                Return True
            Else
                Return False
            End If
        End If
        ' Any object that is not an ActorMaterials is unequal.
        Return False
    End Function
End Class
End Namespace
