Imports System.ComponentModel

Namespace Units

    ''' <summary>
    ''' Represents a unit, derived from two base units.
    ''' </summary>
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public NotInheritable Class VolumetricFlowrateUnit
        Inherits CompoundUnit

        ' Private fields
        Private volumeUnitValue As VolumeUnit
        ''' <summary>
        ''' Both parts are set only in the constructor, so the unit's identity stays fixed after
        ''' creation.
        ''' </summary>
        Private timeUnitValue As TimeUnit

        ''' <summary>
        ''' Creates the volumetric flow rate unit.
        ''' </summary>
        ''' <param name="volumeUnit">Volume unit.</param>
        ''' <param name="timeUnit">Time unit.</param>
        Public Sub New()
            Me.New(New VolumeUnit(), New TimeUnit())
        End Sub

        Public Sub New(volumeUnit As VolumeUnit, timeUnit As TimeUnit)
            MyBase.New(UnitType.VolumetricFlowrate)

            ' Neither part is checked for Nothing. A missing part makes hashing, Equals, CompareTo
            ' and UnitSymbol throw NullReferenceException.
            volumeUnitValue = volumeUnit
            timeUnitValue = timeUnit
        End Sub

        ''' <summary>
        ''' Gets volume unit.
        ''' </summary>
        ''' <value>Volume unit.</value>
        Public ReadOnly Property VolumeUnit As VolumeUnit
            Get
                Return volumeUnitValue
            End Get
        End Property

        ''' <summary>
        ''' Gets time unit.
        ''' </summary>
        ''' <value>Time unit.</value>
        Public ReadOnly Property TimeUnit As TimeUnit
            Get
                Return timeUnitValue
            End Get
        End Property

        ''' <summary>
        ''' Calculates the hash code for this instance.
        ''' </summary>
        ''' <returns>Hash code of this instance.</returns>
        Protected Overrides Function GetHashCodeInternal() As Integer
            ' Combines the hashes of both parts, so units that are equal in both parts get equal
            ' hashes. If the two part hashes happen to be equal, they cancel out.
            Return UnitType Xor Me.VolumeUnit.GetHashCode Xor Me.TimeUnit.GetHashCode
        End Function

        ''' <summary>
        ''' Determines whether the specified System.Object is equal to this instance internally.
        ''' </summary>
        ''' <param name="other">The System.Object to compare with this instance.</param>
        ''' <returns>
        ''' <c>true</c> if the specified System.Object is equal to this instance; otherwise, <c>false</c>.
        ''' </returns>
        Protected Overrides Function EqualsInternal(other As UnitDefinitionBase) As Boolean
            If TypeOf other Is VolumetricFlowrateUnit Then
                ' Both parts must match. A flow rate with the same volume unit but a different
                ' time unit is not equal.
                Return Me.VolumeUnit.Equals(DirectCast(other, VolumetricFlowrateUnit).VolumeUnit) AndAlso Me.TimeUnit.Equals(DirectCast(other, VolumetricFlowrateUnit).TimeUnit)
            End If
            Return False
        End Function

        ''' <summary>
        ''' Compares the specified object with this instance internally.
        ''' </summary>
        ''' <param name="other">The object to compare with this instance.</param>
        ''' <returns>
        ''' <c>0</c> if the specified object is equal to this instance; 
        ''' a number less than <c>0</c> if the specified object is smaller than this instance; 
        ''' a number greater than <c>0</c> if the specified object is bigger than this instance.
        ''' </returns>
        Protected Overrides Function CompareToInternal(other As UnitDefinitionBase) As Integer
            ' Orders by volume unit first. The time unit only decides between units whose volume
            ' units compare as equal. Throws InvalidCastException unless other is a
            ' VolumetricFlowrateUnit.
            If Me.VolumeUnit.CompareTo(DirectCast(other, VolumetricFlowrateUnit).VolumeUnit) <> 0 Then
                Return Me.VolumeUnit.CompareTo(DirectCast(other, VolumetricFlowrateUnit).VolumeUnit)
            Else
                Return Me.TimeUnit.CompareTo(DirectCast(other, VolumetricFlowrateUnit).TimeUnit)
            End If
        End Function

        ''' <summary>
        ''' Gets the symbol of the unit.
        ''' </summary>
        ''' <value>
        ''' The symbol of the unit.
        ''' </value>
        Public Overrides ReadOnly Property UnitSymbol As String
            Get
                ' Joins the part symbols with a slash, with the volume on the left. An unknown
                ' volume unit has an empty symbol, which leaves the text before the slash empty.
                Return String.Format("{0}/{1}", Me.VolumeUnit.UnitSymbol, Me.TimeUnit.UnitSymbol)
            End Get
        End Property

        Public Overrides ReadOnly Property IsUnitNameUnknown As Boolean
            Get
                ' Unknown as soon as either part is unknown, even when the other part has a known
                ' name.
                Return Me.VolumeUnit.IsUnitNameUnknown OrElse Me.TimeUnit.IsUnitNameUnknown
            End Get
        End Property

        ''' <summary>
        ''' Gets the displayed value in the debugger of this instance.
        ''' </summary>
        ''' <value>The displayed value in the debugger of this instance.</value>
        <EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
        Public Overrides ReadOnly Property DebuggerDisplayValue() As String
            Get
                ' Reading UnitSymbol throws if either part is Nothing. Catching the error keeps
                ' the debugger view working and shows the message instead.
                Try
                    Return String.Concat(UnitType.ToString, ": ", UnitSymbol)
                Catch ex As Exception
                    Return ex.Message
                End Try
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Represents a volume unit.
    ''' </summary>
    ''' <seealso cref="DimensionalUnit" />
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public NotInheritable Class VolumeUnit
        Inherits DimensionalUnit

        ''' <summary>
        ''' Creates new instance of VolumeUnit class.
        ''' </summary>
        Public Sub New()
            ' With no name given, the unit is Unknown, so its symbol is an empty string.
            MyBase.New(UnitType.Volume, DimensionalUnitName.Unknown)
        End Sub

        ''' <summary>
        ''' Creates the volume unit.
        ''' </summary>
        ''' <param name="unitName">Name of the unit.</param>
        Public Sub New(unitName As DimensionalUnitName)
            MyBase.New(UnitType.Volume, unitName)
        End Sub

        ''' <summary>
        ''' Gets the symbol of the unit.
        ''' </summary>
        ''' <value>
        ''' The symbol of the unit.
        ''' </value>
        Public Overrides ReadOnly Property UnitSymbol As String
            Get
                ' Each length name maps to its cube, for example Metre gives "m³". Unknown and any
                ' other value give an empty symbol.
                Select Case UnitName
                    Case DimensionalUnitName.Millimetre : Return "mm³"
                    Case DimensionalUnitName.Centimetre : Return "cm³"
                    Case DimensionalUnitName.Metre : Return "m³"
                    Case DimensionalUnitName.Inch : Return "in³"
                    Case DimensionalUnitName.Foot : Return "ft³"
                    Case DimensionalUnitName.Yard : Return "yd³"
                    Case Else
                        Return ""
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Calculates the hash code for this instance.
        ''' </summary>
        ''' <returns>Hash code of this instance.</returns>
        Protected Overrides Function GetHashCodeInternal() As Integer
            ' The same name value can be shared by another kind built on DimensionalUnitName.
            ' Including UnitType in the hash helps tell those kinds apart.
            Return (UnitType Xor UnitName)
        End Function

        ''' <summary>
        ''' Determines whether the specified System.Object is equal to this instance internally.
        ''' </summary>
        ''' <param name="other">The System.Object to compare with this instance.</param>
        ''' <returns>
        ''' <c>true</c> if the specified System.Object is equal to this instance; otherwise, <c>false</c>.
        ''' </returns>
        Protected Overrides Function EqualsInternal(other As UnitDefinitionBase) As Boolean

            ' A unit of another kind that has the same DimensionalUnitName, such as Metre, is not
            ' equal to this volume unit.
            If TypeOf other Is VolumeUnit Then
                Return Me.UnitName = DirectCast(other, VolumeUnit).UnitName
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Compares the specified object with this instance internally.
        ''' </summary>
        ''' <param name="other">The object to compare with this instance.</param>
        ''' <returns>
        ''' <c>0</c> if the specified object is equal to this instance; 
        ''' a number less than <c>0</c> if the specified object is smaller than this instance; 
        ''' a number greater than <c>0</c> if the specified object is bigger than this instance.
        ''' </returns>
        Protected Overrides Function CompareToInternal(other As UnitDefinitionBase) As Integer
            ' Orders by the numeric value of DimensionalUnitName. Throws InvalidCastException
            ' unless other is a VolumeUnit.
            Return Me.UnitName.CompareTo(DirectCast(other, VolumeUnit).UnitName)
        End Function

        ''' <summary>
        ''' Gets the displayed value in the debugger of this instance.
        ''' </summary>
        ''' <value>The displayed value in the debugger of this instance.</value>
        <EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
        Public Overrides ReadOnly Property DebuggerDisplayValue() As String
            Get
                Try
                    Return String.Concat(New String() {UnitType.ToString(), ".", UnitName.ToString, ": ", UnitSymbol})
                Catch ex As Exception
                    Return ex.Message
                End Try
            End Get
        End Property

    End Class

End Namespace
