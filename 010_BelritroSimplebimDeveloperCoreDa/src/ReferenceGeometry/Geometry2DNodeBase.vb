Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports System.Runtime.InteropServices

Namespace ReferenceGeometry

    ''' <summary>
    ''' CLS compliance is switched off because GetLineArrays exposes UInteger arrays, which are not
    ''' CLS compliant.
    ''' </summary>
    <CLSCompliant(False)>
    Public MustInherit Class Geometry2DNodeBase
        Implements IEquatable(Of Geometry2DNodeBase), IComparable(Of Geometry2DNodeBase)

#Region " Membervariablen "
        Private mKeyValue As Int32
        Private mTransformation() As Double
        Private mReferenceGeometry As ReferenceGeometry2D
        ''' <summary>
        ''' Werden die Nodes eines ReferenceGeometry aus einem Stream geladen,
        ''' so daß keine Referenz auf die Depend-Attribute geträgt werden können (obwohl sie vorhanden sind),
        ''' wird das Flag auf true gesetzt.
        ''' </summary>
        ''' <remarks></remarks>
        Private mIsConnected As Boolean
        ''' <summary>
        ''' Hash, der angibt ob die Geometrie eines Nodes gleich ist. Er dient als Performanceoptimierung
        ''' zur schnelleren Identifizierung ob 2 Nodes identisch sind bzw. botanische Nodes gebildet werden können.
        ''' </summary>
        ''' <remarks></remarks>
        Private mIsIdenticalHash As Int32
        ''' <summary>
        ''' Box der aktuellen Geometrie bezogen auf den lokalen Koordinatenursprung.
        ''' </summary>
        ''' <remarks></remarks>
        Private mAABB As AxisAlignedBoundingBox
        Protected AABBTransformedValue As AxisAlignedBoundingBox

#End Region

#Region " Methoden "
        Friend Sub New(keyValue As Int32, isConnected As Boolean, referenceGeometry As ReferenceGeometry2D)
            MyBase.New()
            Me.mKeyValue = keyValue
            Me.mIsConnected = isConnected
            Me.mReferenceGeometry = referenceGeometry
        End Sub

        Friend Sub New(keyValue As Int32, reader As StreamSectionReader, referenceGeometry As ReferenceGeometry2D)
            MyBase.New()
            Me.mKeyValue = keyValue

            ' die Verbindung (sofern vorhanden) wird immer später hergestellt, da erst etwaige
            ' Depends abgebildet werden müssen.
            Me.mIsConnected = True

            Me.mReferenceGeometry = referenceGeometry

            ' transformation-Matrix laden.
            If reader.ReadBoolean Then
                ' The sixteen components are read in the same index order that
                ' AppendToStreamSection writes them, from 0 to 15.
                Me.mTransformation = {reader.ReadDouble,
                                      reader.ReadDouble,
                                      reader.ReadDouble,
                                      reader.ReadDouble,
                                      reader.ReadDouble,
                                      reader.ReadDouble,
                                      reader.ReadDouble,
                                      reader.ReadDouble,
                                      reader.ReadDouble,
                                      reader.ReadDouble,
                                      reader.ReadDouble,
                                      reader.ReadDouble,
                                      reader.ReadDouble,
                                      reader.ReadDouble,
                                      reader.ReadDouble,
                                      reader.ReadDouble}
            Else
                'identity-matrix, da keine transformation gesetzt ist
                Me.mTransformation = Nothing
            End If

            ' The stored hash is taken as written rather than recomputed, so it stays valid only
            ' if the hashing in UpdateIsIdenticalHash does not change between writing and reading.
            Me.mIsIdenticalHash = reader.ReadInt32
        End Sub

        ''' <summary>
        ''' Berechnet bzw returns einen Hash der anzeigt ob diese Geometrie identisch ist.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsIdenticalHash As Int32
            Get
                Return Me.mIsIdenticalHash
            End Get
        End Property

        Public ReadOnly Property KeyValue As Int32
            Get
                Return Me.mKeyValue
            End Get
        End Property

        Public ReadOnly Property Key As Geometry2DNodeKey
            Get
                ' A new key object is built on every call from the stored integer.
                Return New Geometry2DNodeKey(Me.mKeyValue)
            End Get
        End Property

        Public ReadOnly Property IsConnected As Boolean
            Get
                Return Me.mIsConnected
            End Get
        End Property

        Public ReadOnly Property ReferenceGeometry As ReferenceGeometry2D
            Get
                Return Me.mReferenceGeometry
            End Get
        End Property

        ''' <summary>
        ''' Kennzeichnet ob die Geo selbst eine Transformation adaptiert.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property HasTransformation As Boolean
            Get
                Return Me.mTransformation IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the transformation. Wenn geändert wird, wird automatisch <c> UpdateIsIdenticalHash </c> aufgerufen.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Transformation As Double()
            Get
                Return Me.mTransformation
            End Get
            Set(value As Double())
                Me.mTransformation = value
                ' Unconnected nodes only store the matrix; their hash is not recomputed until
                ' something calls UpdateIsIdenticalHash.
                If IsConnected Then
                    Me.UpdateIsIdenticalHash()
                End If
            End Set
        End Property

        Public ReadOnly Property ResolvedAABB As AxisAlignedBoundingBox
            Get
                ' Unlike AABB, this recomputes the whole traversal on every call and caches
                ' nothing.
                Dim bb As New AxisAlignedBoundingBox
                Dim first As Boolean = True
                Me.AdjustAABB(bb, first)
                Return bb
            End Get
        End Property

        ''' <summary>
        ''' Box der aktuellen Geometrie bezogen auf den lokalen Koordinatenursprung bzw.
        ''' bezogen auf den base point.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property AABB As AxisAlignedBoundingBox
            Get
                ' Computed on first access and kept afterwards; nothing shown here clears the
                ' cached box.
                If Not Me.mAABB.HasValue Then
                    Dim bb As New AxisAlignedBoundingBox
                    ' The box and the flag are passed ByRef so the whole recursive traversal
                    ' accumulates into one box.
                    Dim first As Boolean = True
                    Me.AdjustAABB(bb, first)
                    Me.mAABB = bb
                End If

                Return Me.mAABB
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets he bounding box of thies geometry considering the transformations of this and all parent geometries transformed with global transformation.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property AABBTransformed As AxisAlignedBoundingBox
            Get
                ' A value assigned through the setter is returned as it is, and then no traversal
                ' runs.
                If Not Me.AABBTransformedValue.HasValue Then
                    Dim bb As New AxisAlignedBoundingBox
                    Dim first As Boolean = True
                    ' Nothing is passed as the parent matrix, so only the transformations applied
                    ' inside the traversal take effect.
                    Me.AdjustAABBTransformed(Nothing, bb, first)
                    Me.AABBTransformedValue = bb
                End If
                Return Me.AABBTransformedValue
            End Get
            Set(value As AxisAlignedBoundingBox)
                AABBTransformedValue = value
            End Set
        End Property

        ''' <summary>
        ''' gets the bounding box of this geometry transformed with all transformations applied by the nodes parents and the global transformation
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetAABBTransformed(transformationMatrix As Matrix4) As AxisAlignedBoundingBox
            Dim mat As Matrix4 = Nothing

            If transformationMatrix IsNot Nothing Then
                ' Matrices that ActorHelper reports as identity are dropped here, so
                ' AdjustAABBTransformed gets Nothing instead of a needless multiply.
                If Not ActorHelper.IsIdentityMatrix(transformationMatrix.Get) Then
                    mat = transformationMatrix
                End If
            End If

            If Me.Transformation IsNot Nothing Then
                If Not ActorHelper.IsIdentityMatrix(Me.Transformation) Then
                    If mat Is Nothing Then
                        mat = New Matrix4(Me.Transformation)
                    Else
                        ' The incoming matrix stands on the left of the node's own matrix. Matrix
                        ' products do not commute, so swapping the operands gives a different box.
                        mat = mat * New Matrix4(Me.Transformation)
                    End If
                End If
            End If

            Dim bb As New AxisAlignedBoundingBox
            Dim first As Boolean = True
            Dim t() As Double = Nothing
            If mat IsNot Nothing Then
                t = mat.Get
            End If
            Me.AdjustAABBTransformed(t, bb, first)
            Return bb
        End Function

        ''' <summary>
        ''' Based on the given transformation-matrix, the transformation of this node (if defined) is concatenated to the incoming matrix to 
        ''' build a transformation matrix that includes all transformations in parent node chain. 
        ''' </summary>
        ''' <param name="parentTransformation"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function GetCombinedTransformationMatrix(parentTransformation() As Double) As Double()
            Dim t As Matrix4 = Nothing

            If Not Me.Transformation Is Nothing Then
                If Not ActorHelper.IsIdentityMatrix(Me.Transformation) Then
                    t = New Matrix4(Me.Transformation)
                End If
            End If

            If Not parentTransformation Is Nothing Then
                If Not ActorHelper.IsIdentityMatrix(parentTransformation) Then
                    If t Is Nothing Then
                        t = New Matrix4(parentTransformation)
                    Else
                        ' The parent matrix goes on the left, the same order GetAABBTransformed
                        ' uses, so each level of the chain composes consistently.
                        t = New Matrix4(parentTransformation) * t
                    End If
                End If
            End If

            ' Nothing is returned when neither matrix remains after dropping identities, so
            ' callers can treat Nothing as no transformation without a matrix multiply.
            If t IsNot Nothing Then
                Return t.Get
            Else
                Return Nothing
            End If
        End Function

        Friend Sub Connect()
            If Not Me.mIsConnected Then
                Me.ReferenceGeometry.Nodes.AddConnectedNode(Me)
                ' The flag is set before ConnectInternal runs, so hash changes made while the
                ' subclass connects already update the hash dictionary of the nodes collection.
                ' Repeated calls do nothing.
                Me.mIsConnected = True
                ' das Node selbst verbinden
                Me.ConnectInternal()
            End If
        End Sub

        Protected Sub SetIsIdenticalHash(value As Int32)
            If Me.IsConnected Then
                If value <> Me.mIsIdenticalHash Then
                    ' Hash am Node upädtieren.
                    With Me.mReferenceGeometry.Nodes
                        .RemoveIdenticalNode(Me.mIsIdenticalHash, Me.KeyValue)
                        Me.mIsIdenticalHash = value
                        .AddIdenticalNode(Me)
                    End With
                End If
            End If
            ' When the node is not connected, only the field changes and no dictionary is touched.
            Me.mIsIdenticalHash = value
        End Sub

        ''' <summary>
        ''' Ermittelt ob die übergebene Geo ident zum aktuellen Node gehört. 
        ''' </summary>
        ''' <param name="other"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsIdentical(other As Geometry2DNodeBase) As Boolean
            ' performante Methode zur Feststellung ob von 2 Nodes die grafische Repräsentation gleich ist.
            Return Me.mKeyValue = other.mKeyValue OrElse
                (Me.IsIdenticalHash = other.IsIdenticalHash AndAlso
                Me.GetType Is other.GetType AndAlso
                Me.TransformationsAreIdentical(other) AndAlso
                Me.IsIdenticalInternal(other))
        End Function

#Region " Geometry2DNodeBase "

        Friend MustOverride ReadOnly Property StreamSectionType As Cube.SectionType
        Friend MustOverride Sub AppendToStreamSectionInternal(writer As StreamSectionWriter)

        ''' <summary>
        ''' Verbindet sich mit den Depends (sofern vorhanden)
        ''' </summary>
        ''' <remarks></remarks>
        Protected MustOverride Sub ConnectInternal()

        ''' <summary>
        ''' Ermittelt rekursiv in einem Traversal die Box der gesamten Geometrie.
        ''' </summary>
        ''' <param name="AABB"></param>
        ''' <remarks></remarks>
        Protected Friend MustOverride Sub AdjustAABB(ByRef AABB As AxisAlignedBoundingBox, ByRef first As Boolean)
        Protected Friend MustOverride Sub AdjustAABBTransformed(parentTransformation() As Double, ByRef AABB As AxisAlignedBoundingBox, ByRef first As Boolean)

        ''' <summary>
        ''' Aktuelle geo mit der geo der übergebenen geo vergleichen.
        ''' </summary>
        ''' <param name="other"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected MustOverride Function IsIdenticalInternal(other As Geometry2DNodeBase) As Boolean

        ''' <summary>
        ''' Neuberechnung des  Hashs, der ermittelt ob die graphische Repräsantation des Nodes identisch ist.
        ''' </summary>
        ''' <remarks></remarks>
        Public MustOverride Sub UpdateIsIdenticalHash()

        ''' <summary>
        ''' Kindknoten, die von diesem Node depending sind.
        ''' </summary>
        ''' <remarks></remarks>
        Friend MustOverride Sub CollectLeafNodes(items As List(Of Geometry2DLeafNode))
#End Region

        ''' <summary>
        ''' Gibt Liste aller Kindknoten die Depending sind zurück.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetLeafNoddes() As ObjectModel.ReadOnlyCollection(Of Geometry2DLeafNode)
            ' A fresh list is filled on each call and handed out read-only; it is empty when
            ' CollectLeafNodes adds nothing.
            Dim items As New List(Of Geometry2DLeafNode)

            Me.CollectLeafNodes(items)

            Return items.AsReadOnly
        End Function

#Region " Serialization "
        ''' <summary>
        ''' Serialisiert die informationen dieses Geo-Nodes in den übergebenen Stream
        ''' </summary>
        ''' <remarks></remarks>
        Friend Sub AppendToStreamSection(writer As StreamSectionWriter)
            ' section-type
            Dim geoSectionWriter As StreamSectionWriter
            Dim i As Int32

            ' The key is written ahead of the section and outside it, so the reader must consume
            ' it before calling the stream constructor. The flag, sixteen doubles and hash that
            ' follow must stay in exactly the order the stream constructor reads them.
            writer.WriteInt32(Me.mKeyValue)

            geoSectionWriter = New StreamSectionWriter(CByte(Me.StreamSectionType), writer)

            If Me.HasTransformation Then
                ' true -> transformation-matrix
                geoSectionWriter.WriteBoolean(True)

                ' Die 16 Komponenten der Matrix serialisieren
                For i = 0 To 15
                    geoSectionWriter.WriteDouble(Me.Transformation(i))
                Next
            Else
                'false -> no transformation
                geoSectionWriter.WriteBoolean(False)
            End If

            geoSectionWriter.WriteInt32(Me.mIsIdenticalHash)
            geoSectionWriter.Close()

            Me.AppendToStreamSectionInternal(writer)
        End Sub

        Protected Sub InitializeFromStreamSection(reader As StreamSectionReader)
        End Sub

#End Region
        ''' <summary>
        ''' Hash, equality and ordering all use only the key, so they stay consistent with each
        ''' other for dictionaries and sorting. Geometry is ignored; use IsIdentical to compare
        ''' that.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return Me.mKeyValue.GetHashCode
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If TypeOf obj Is Geometry2DNodeBase Then
                Return Me.Equals(DirectCast(obj, Geometry2DNodeBase))
            Else
                Return False
            End If

        End Function

        Public Overloads Function Equals(other As Geometry2DNodeBase) As Boolean Implements IEquatable(Of Geometry2DNodeBase).Equals
            ' other is dereferenced without a check, so a Nothing argument raises an exception
            ' here. Only the operator and Equals(Object) filter out Nothing.
            Return Me.mKeyValue.Equals(other.mKeyValue)
        End Function

        Public Overloads Function CompareTo(other As Geometry2DNodeBase) As Integer Implements IComparable(Of Geometry2DNodeBase).CompareTo
            Return Me.mKeyValue.CompareTo(other.mKeyValue)
        End Function

        Public Shared Operator =(left As Geometry2DNodeBase, right As Geometry2DNodeBase) As Boolean
            ' CObj forces a reference comparison, so the test against Nothing does not call this
            ' operator again. Two Nothing operands count as equal.
            Return If((CObj(left) IsNot Nothing),
                      left.Equals(right),
                      CObj(right) Is Nothing)
        End Operator

        Public Shared Operator <>(left As Geometry2DNodeBase, right As Geometry2DNodeBase) As Boolean
            Return Not left = right
        End Operator

        ''' <summary>
        ''' Berechnet bzw returns einen Hash über die Transformationen die von der Geometrie direkt adaptiert werden.
        ''' ist keine Transformations-Matrix vorhanden wird 0 zurückgegeben.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected ReadOnly Property TransformationIsIdenticalHash As Int32
            Get
                If Me.HasTransformation Then
                    ' The sixteen component hashes are XORed, so equal matrices always give equal
                    ' hashes, but swapped components give the same value too. Equal values cancel
                    ' in pairs: an identity matrix has four 1.0 entries and twelve 0.0 entries, so
                    ' it yields 0, the same as no transformation at all.
                    Return Me.mTransformation(0).GetHashCode Xor
                        Me.mTransformation(1).GetHashCode Xor
                        Me.mTransformation(2).GetHashCode Xor
                        Me.mTransformation(3).GetHashCode Xor
                        Me.mTransformation(4).GetHashCode Xor
                        Me.mTransformation(5).GetHashCode Xor
                        Me.mTransformation(6).GetHashCode Xor
                        Me.mTransformation(7).GetHashCode Xor
                        Me.mTransformation(8).GetHashCode Xor
                        Me.mTransformation(9).GetHashCode Xor
                        Me.mTransformation(10).GetHashCode Xor
                        Me.mTransformation(11).GetHashCode Xor
                        Me.mTransformation(12).GetHashCode Xor
                        Me.mTransformation(13).GetHashCode Xor
                        Me.mTransformation(14).GetHashCode Xor
                        Me.mTransformation(15).GetHashCode
                Else
                    Return 0
                End If
            End Get
        End Property

        Protected ReadOnly Property TransformationsAreIdentical(other As Geometry2DNodeBase) As Boolean
            Get
                If Me.HasTransformation Then
                    If other.HasTransformation Then
                        For i = 0 To 15
                            ' The comparison is exact with no tolerance. A node without a matrix
                            ' and a node holding an explicit identity matrix are treated as
                            ' different here, even though both draw the same.
                            If Me.mTransformation(i) <> other.mTransformation(i) Then
                                Return False
                            End If
                        Next
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return Not other.HasTransformation
                End If
            End Get
        End Property

        Friend Sub SetDisposed()
            ' The subclass cleanup runs while mReferenceGeometry is still set, so it can still
            ' reach the owning geometry.
            Me.SetDisposedInternal()
            Me.mReferenceGeometry = Nothing
        End Sub

        Protected MustOverride Sub SetDisposedInternal()

        Protected Sub TransformVertices(vertices() As Double, offset As Vector3)
            Dim offX As Double = 0
            Dim offY As Double = 0
            Dim offZ As Double = 0

            If Me.Transformation IsNot Nothing AndAlso Not Me.IsIdentityMatrix(Me.Transformation) Then
                'hier wird das relativ umständliches folgende verfahren angewandt,
                'da die vertices hier noch double-werte sind, da die on-the-fly-rendering-information
                'mit float benötigt wird. 
                Dim mat As New Matrix4(Me.Transformation)
                Dim v As Vector3
                Dim i As Int32

                If offset IsNot Nothing Then
                    offX = offset.mX
                    offY = offset.mY
                    offZ = offset.mZ
                End If

                i = 0
                ' vertices holds packed x, y, z triples. Its length must be a multiple of three,
                ' or the last partial triple indexes past the end.
                While i < vertices.Length
                    v = New Vector3(vertices(i), vertices(i + 1), vertices(i + 2)) * mat
                    ' The offset is subtracted after the transformation. For example, a point
                    ' mapped to (10, 5, 0) with offset (2, 1, 0) ends at (8, 4, 0).
                    vertices(i) = v.mX - offX
                    vertices(i + 1) = v.mY - offY
                    vertices(i + 2) = v.mZ - offZ
                    i = i + 3
                End While
            Else
                If offset IsNot Nothing Then
                    offX = offset.mX
                    offY = offset.mY
                    offZ = offset.mZ
                    Dim i As Int32
                    i = 0
                    While i < vertices.Length
                        vertices(i) = vertices(i) - offX
                        vertices(i + 1) = vertices(i + 1) - offY
                        vertices(i + 2) = vertices(i + 2) - offZ
                        i = i + 3
                    End While
                End If
            End If
        End Sub

        Protected Sub TransformVertices(vertices() As Single)
            ' This overload has no offset and leaves the array untouched when there is no
            ' effective transformation.
            If Me.Transformation IsNot Nothing AndAlso Not Me.IsIdentityMatrix(Me.Transformation) Then
                Dim mat As New Matrix4(Me.Transformation)
                Dim i As Int32
                Dim v As Vector3

                i = 0
                While i < vertices.Length
                    v = New Vector3(vertices(i), vertices(i + 1), vertices(i + 2)) * mat

                    ' Convert.ToSingle rounds to single precision, so large coordinates lose
                    ' detail. Subtracting an offset first, as the other overloads do, keeps the
                    ' values small.
                    vertices(i) = Convert.ToSingle(v.mX)
                    vertices(i + 1) = Convert.ToSingle(v.mY)
                    vertices(i + 2) = Convert.ToSingle(v.mZ)

                    i = i + 3
                End While
            End If
        End Sub

        Protected Sub TransformVertices(vertices() As Double, offset As Vector3, verticesSingle() As Single)
            Dim offX As Double = 0
            Dim offY As Double = 0
            Dim offZ As Double = 0

            If Me.Transformation IsNot Nothing AndAlso Not Me.IsIdentityMatrix(Me.Transformation) Then
                Dim mat As New Matrix4(Me.Transformation)

                Dim v As Vector3
                Dim i As Int32

                If offset IsNot Nothing Then
                    offX = offset.mX
                    offY = offset.mY
                    offZ = offset.mZ
                End If

                i = 0
                ' verticesSingle must be at least as long as vertices. Every path fills it, even
                ' the one with no matrix and no offset.
                While i < vertices.Length
                    v = New Vector3(vertices(i), vertices(i + 1), vertices(i + 2)) * mat
                    verticesSingle(i) = Convert.ToSingle(v.mX - offX)
                    verticesSingle(i + 1) = Convert.ToSingle(v.mY - offY)
                    verticesSingle(i + 2) = Convert.ToSingle(v.mZ - offZ)
                    i = i + 3
                End While
            Else
                If offset IsNot Nothing Then
                    offX = offset.mX
                    offY = offset.mY
                    offZ = offset.mZ

                    Dim si As Int32
                    si = 0
                    While si < vertices.Length
                        verticesSingle(si) = Convert.ToSingle(vertices(si) - offX)
                        verticesSingle(si + 1) = Convert.ToSingle(vertices(si + 1) - offY)
                        verticesSingle(si + 2) = Convert.ToSingle(vertices(si + 2) - offZ)
                        si = si + 3
                    End While
                Else
                    Dim si As Int32
                    si = 0
                    While si < vertices.Length
                        verticesSingle(si) = Convert.ToSingle(vertices(si))
                        verticesSingle(si + 1) = Convert.ToSingle(vertices(si + 1))
                        verticesSingle(si + 2) = Convert.ToSingle(vertices(si + 2))
                        si = si + 3
                    End While
                End If
            End If
        End Sub

        Private Function IsIdentityMatrix(matrix() As Double) As Boolean
            ' Only twelve entries are compared; elements 3, 7, 11 and 15 are never looked at, so a
            ' matrix that differs from identity only there still counts as identity and is skipped
            ' by every TransformVertices overload.
            If matrix(12) = 0 AndAlso
               matrix(13) = 0 AndAlso
               matrix(14) = 0 AndAlso
               matrix(0) = 1 AndAlso
               matrix(5) = 1 AndAlso
               matrix(10) = 1 AndAlso
               matrix(1) = 0 AndAlso
               matrix(2) = 0 AndAlso
               matrix(4) = 0 AndAlso
               matrix(6) = 0 AndAlso
               matrix(8) = 0 AndAlso
               matrix(9) = 0 Then
                Return True
            Else
                Return False
            End If
        End Function

        Protected Sub TransformVerticesWithNormals(vertices() As Double, normals() As Double)
        End Sub

        ''' <summary>
        ''' Ermittelt die Linien anhand dessen die aktuelle Geometry dargestellt werden kann.
        ''' </summary>
        ''' <param name="offset"></param>
        ''' <param name="lineVertices"></param>
        ''' <param name="lineFeatures"></param>
        ''' <remarks></remarks>
        <CLSCompliant(False)>
        Public Sub GetLineArrays(offset As Vector3, ByRef lineVertices() As Single, ByRef lineFeatures() As UInteger)
            ' Results come back through the ByRef arrays, which the subclass implementation
            ' assigns.
            Me.GetLineArraysInternal(offset, lineVertices, lineFeatures)
        End Sub

        ''' <summary>
        ''' Ermittelt die Linien anhand dessen die aktuelle Geometry dargestellt werden kann.
        ''' </summary>
        ''' <param name="offset"></param>
        ''' <param name="lineVertices"></param>
        ''' <param name="lineFeatures"></param>
        ''' <remarks></remarks>
        <CLSCompliant(False)>
        Protected MustOverride Sub GetLineArraysInternal(offset As Vector3, ByRef lineVertices() As Single, ByRef lineFeatures() As UInteger)

#End Region

    End Class

End Namespace
