Imports jalroNia.Core.Application

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Settings
Imports Belritro.Simplebim.Developer.Core.Units

Namespace ReferenceGeometry
    ''' <summary>
    ''' Transparency from 0 (opaque) to 1 (transparent), or object is not overridden.
    ''' </summary>
    Public Structure Transparency
        Implements IEquatable(Of Transparency)

#Region "Fields"
        Private ReadOnly _value As Double
        Private _IsNotNull As Boolean
#End Region

#Region "Constructors"
        ''' <summary>
        ''' Create opaque or transparent Transparency depending on value TransparencyType.Opaque=0, TransparencyType.Transparent=100, TransparencyType.Undefined = -1
        ''' </summary>
        ''' <param name="value">TransparencyType.Opaque or TransparencyType.Transparent</param>
        Public Sub New(ByVal value As TransparencyType)
            ' Numeric values cast to the enum that match no member are rejected here rather than
            ' mapped to a transparency.
            If Not [Enum].IsDefined(GetType(TransparencyType), value) Then
                Me._value = -1
                Throw New ArgumentException("The value is not defined.")
            End If
            ' Undefined leaves _IsNotNull False, so Defined is False and IsEmpty is True, and
            ' Value reads -1.
            If value = TransparencyType.Undefined Then
                Me._value = -1
            Else
                ' Dividing by 100 scales the enum value into the 0 to 1 range, so a member valued
                ' 100 becomes 1.0 and one valued 0 becomes 0.0.
                Me._value = value / 100
                _IsNotNull = True
            End If

        End Sub

        ''' <summary>
        ''' Create transparent object with transparency from 0 (opaque) to 1 (transparent).
        ''' </summary>
        ''' <param name="value">transparency</param>
        Public Sub New(ByVal value As Double)
            CheckRange(value)
            Me._value = value
            _IsNotNull = True
        End Sub

#End Region

#Region "Members"

        ''' <summary>
        ''' Transparency from 0 (opaque) to 1 (transparent).
        ''' </summary>
        Public ReadOnly Property Value As Double
            Get
                ' A default Transparency (Nothing) is also empty but reads 0 here, not -1, so
                ' check Defined before using Value.
                Return _value
            End Get
        End Property

        Private Sub CheckRange(ByVal a As Double)
            If (a < 0) Or (a > 1) Then
                a = -1
                Throw New ArgumentException("Transparency must be from 0 to 1.")
            End If
        End Sub

        Public ReadOnly Property Defined As Boolean
            Get
                Return _IsNotNull
            End Get
        End Property

        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return Not _IsNotNull
            End Get
        End Property

#End Region

#Region "IEquatable"

        ''' <summary>
        ''' Indicates whether the current object is equal to another object of the same type.
        ''' </summary>
        ''' <param name="obj">The other structure.</param>
        ''' <returns>true if the current object is equal to the other parameter; otherwise, false.</returns>
        Public Overloads Function Equals(ByVal obj As Transparency) As Boolean Implements IEquatable(Of Transparency).Equals
            Return IsEqual(obj)
        End Function

#End Region

#Region "Non-shared Functions"

        ''' <summary>
        ''' Indicates whether this instance and a specified object are equal.
        ''' </summary>
        ''' <param name="obj">An object to compare with this instance.</param>
        ''' <returns>true if obj and this instance are the same type and represent the same value; otherwise, false.</returns>
        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then Return False
            If Not TypeOf obj Is Transparency Then Return False
            Return IsEqual(CType(obj, Transparency))
        End Function

        ''' <summary>
        ''' Indicates whether this instance and a other instance are equal.
        ''' </summary>
        ''' <param name="a">The other structure.</param>
        ''' <returns>true if obj and this instance are the same type and represent the same value; otherwise, false.</returns>
        Private Function IsEqual(ByVal a As Transparency) As Boolean
            ' Two empty instances are equal whatever their stored value, and an empty one never
            ' equals a defined one. Defined values are compared exactly, with no tolerance.
            If _IsNotNull Then
                If _IsNotNull = a._IsNotNull Then
                    Return _value = a._value
                Else
                    Return False
                End If
            Else
                If a._IsNotNull Then
                    Return False
                Else
                    Return True
                End If
            End If
        End Function

#End Region

#Region "Shared Functions Operator"

        ''' <summary>
        ''' Returns a value that indicates whether two Transparency structures are equal.
        ''' </summary>
        ''' <param name="left">The left Transparency object to compare.</param>
        ''' <param name="right">The right Transparency object to compare.</param>
        ''' <returns>true if left and right are equal; otherwise, false.</returns>
        Public Shared Operator =(ByVal left As Transparency, ByVal right As Transparency) As Boolean
            If Not CObj(left) Is Nothing Then
                ' Comparison goes through Equals, so the same empty and defined rules apply to =
                ' and <>.
                Return left.Equals(right)
            Else
                Return CObj(right) Is Nothing
            End If

        End Operator

        ''' <summary>
        ''' Returns a value that indicates whether two Transparency structures are unequal.
        ''' </summary>
        ''' <param name="left">The left Transparency object to compare.</param>
        ''' <param name="right">The right Transparency object to compare.</param>
        ''' <returns>true if left and right are not equal; otherwise, false.</returns>
        Public Shared Operator <>(ByVal left As Transparency, ByVal right As Transparency) As Boolean
            Return Not (left = right)
        End Operator

#End Region

#Region "Non-shared Functions Overrides"

        ''' <summary>
        ''' Returns the hash code for this instance.
        ''' </summary>
        ''' <returns>A 32-bit signed integer that is the hash code for this instance.</returns>
        Public Overrides Function GetHashCode() As Integer
            If Not _IsNotNull Then Return 0
            Return _value.GetHashCode
        End Function

#End Region

    End Structure

    ''' <summary>
    ''' Base class for reference geometry.
    ''' </summary>
    Partial Public MustInherit Class ReferenceGeometryBase
        Implements IComparable(Of ReferenceGeometryBase)

#Region "Fields"

        Private _parent As ReferenceGeometryCollection
        Private _key As Integer
        ''' <summary>
        ''' Shared across every instance of every subclass in the process. It holds the highest key
        ''' seen so far, whether given explicitly or assigned automatically.
        ''' </summary>
        Private Shared _lastKey As Integer
        Private _lengthUnit As LengthUnit
        Private _models As Generic.List(Of Model)

        Private _metadataCollection As MetadataCollection
        Private _Config As ModelSettings
        Private _IsDisposed As Boolean

#End Region

        Public MustOverride ReadOnly Property IsEmpty As Boolean

#Region "Constructors"


        Friend Sub New(ByVal parent As ReferenceGeometryCollection, ByVal lengthUnit As LengthUnit, ByVal keyValue As Integer)
            Me._parent = parent

            ' An explicit key above _lastKey raises it, so later automatic keys never reuse that
            ' key. For example, with _lastKey 5, key 9 sets _lastKey to 9 and the next automatic
            ' key is 10. Keys at or below _lastKey are taken as given, without any uniqueness
            ' check.
            If keyValue <= _lastKey Then
                _key = keyValue
            Else
                _key = keyValue
                _lastKey = keyValue
            End If


            ' -1 requests an automatic key and overrides the -1 stored above.
            If keyValue = -1 Then
                _lastKey += 1
                _key = _lastKey
            End If

            _lengthUnit = lengthUnit
            _models = New List(Of Model)
            _metadataCollection = New MetadataCollection
            _Config = New ModelSettings
        End Sub


#End Region

#Region "Properties"



        ''' <summary>
        ''' Built from the length unit's name on each call, so it always matches LengthUnit. After
        ''' Dispose, LengthUnit is Nothing and this property cannot be evaluated.
        ''' </summary>
        Public ReadOnly Property AreaUnit As AreaUnit
            Get
                Return New AreaUnit(LengthUnit.UnitName)
            End Get
        End Property

        Public ReadOnly Property VolumeUnit As VolumeUnit
            Get
                Return New VolumeUnit(LengthUnit.UnitName)
            End Get
        End Property

        Public ReadOnly Property Metadata As MetadataCollection
            Get
                CheckDisposed()
                Return _metadataCollection
            End Get
        End Property

        Public ReadOnly Property Settings As ModelSettings
            Get
                CheckDisposed()
                Return _Config
            End Get
        End Property

        ''' <summary>
        ''' Get parent.
        ''' </summary>
        Friend Function GetParent() As ReferenceGeometryCollection
            Return _parent
        End Function

        ''' <summary>
        ''' Get key value.
        ''' </summary>
        Friend Function GetKeyValue() As Integer
            Return _key
        End Function

#End Region

#Region "Nonshared Functions"

        ''' <summary>
        ''' Return a Double value which convert from value to reference geometry unit.
        ''' </summary>
        Public Function GetLengthInReferenceGeometryUnit(ByVal unit As LengthUnit, ByVal value As Double) As Double
            If unit Is Nothing Then
                Throw New ArgumentException($"{NameOf(unit)} cannot be empty (null).")
            End If
            ' Converts from the given unit into this geometry's length unit. A Nothing unit raises
            ' ArgumentException, not ArgumentNullException.
            Return Application.UnitUtility.ConvertMeasureValue(value, unit, LengthUnit)
        End Function

        ''' <summary>
        ''' Return a Double value which convert from value to reference geometry unit.
        ''' </summary>
        Public Function GetAreaInReferenceGeometryUnit(ByVal unit As AreaUnit, ByVal value As Double) As Double
            If unit Is Nothing Then
                Throw New ArgumentException($"{NameOf(unit)} cannot be empty (null).")
            End If
            Return Application.UnitUtility.ConvertMeasureValue(value, unit, AreaUnit)
        End Function

        ''' <summary>
        ''' Return a Double value which convert from value to reference geometry unit.
        ''' </summary>
        Public Function GetVolumeInReferenceGeometryUnit(ByVal unit As VolumeUnit, ByVal value As Double) As Double
            If unit Is Nothing Then
                Throw New ArgumentException($"{NameOf(unit)} cannot be empty (null).")
            End If
            Return Application.UnitUtility.ConvertMeasureValue(value, unit, VolumeUnit)
        End Function

        Friend Sub AddModel(ByVal model As Model)
            ' Duplicates are ignored, using Model's own equality, so each model is linked at most
            ' once.
            If Not _models.Contains(model) Then
                _models.Add(model)
            End If
        End Sub

        Friend Sub DeleteModel(ByVal model As Model)
            ' Removing a model that is not linked does nothing.
            _models.Remove(model)
        End Sub

        Friend Function GetModels() As List(Of Model)
            ' Returns the internal list itself, so changes made by callers affect this geometry.
            ' After Dispose it returns Nothing.
            Return _models
        End Function

#End Region

#Region "Overrides Functions"



#End Region

#Region "IComparable"

        Public Function CompareTo(ByVal other As ReferenceGeometryBase) As Integer Implements IComparable(Of ReferenceGeometryBase).CompareTo
            ' Orders by key. other must not be Nothing.
            Return _key.CompareTo(other._key)
        End Function

#End Region

#Region "IDisposable"


        Friend Sub Dispose()
            ' Repeated calls do nothing. The child cleanup runs before the shared state is cleared
            ' and released.
            If Not IsDisposed Then
                DisposeChild()
                If Not _metadataCollection Is Nothing Then
                    _metadataCollection.ClearItems()
                    _metadataCollection = Nothing
                End If
                If Not _Config Is Nothing Then
                    _Config.Clear()
                    _Config = Nothing
                End If
                _models = Nothing
                _lengthUnit = Nothing
                _parent = Nothing
                _IsDisposed = True
            End If
        End Sub

        Private Sub CheckDisposed()
            ' Only Metadata and Settings guard against use after Dispose. Other members return
            ' cleared state instead of throwing.
            If IsDisposed Then Throw New ObjectDisposedException(Me.GetType.FullName)
        End Sub

#End Region

    End Class

End Namespace
