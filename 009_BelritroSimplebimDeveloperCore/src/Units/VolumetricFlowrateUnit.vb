' Describes a flow rate as a volume unit divided by a time unit. Its symbol, equality and hash are
' all built from those two component units, so they follow how each component compares and hashes
' itself.
Namespace Units
  <DebuggerDisplay("VolumetricFlowrate: {UnitSymbol}")>
  Public NotInheritable Class VolumetricFlowrateUnit : Inherits CompoundUnit
#Region "Fields"

    Private mVolumeUnit As VolumeUnit
    Private mTimeUnit As TimeUnit

#End Region

#Region "Properties"

    Public ReadOnly Property VolumeUnit As VolumeUnit
      Get
        Return Me.mVolumeUnit
      End Get
    End Property

    Public ReadOnly Property TimeUnit As TimeUnit
      Get
        Return Me.mTimeUnit
      End Get
    End Property

#End Region

#Region "Methods"

#Region "Overridden: UnitDefinitionBase"

    Protected Overrides Function GetHashCodeInternal() As Integer
      ' XORs the type with both component hashes; equal components give equal hashes, which keeps
      ' this consistent with EqualsInternal.
      Return CType(Me.UnitType, Integer) Xor Me.VolumeUnit.GetHashCode() Xor Me.TimeUnit.GetHashCode()
    End Function

    Protected Overrides Function EqualsInternal(other As UnitDefinitionBase) As Boolean

      If TypeOf other IsNot VolumetricFlowrateUnit Then Return False

      Dim otherVolumetricFlowrateUnit = CType(other, VolumetricFlowrateUnit)
      ' Both components must match, and a volume mismatch returns before the time units are
      ' compared.
      If Not Me.VolumeUnit.Equals(otherVolumetricFlowrateUnit.VolumeUnit) Then Return False
      If Me.TimeUnit.Equals(otherVolumetricFlowrateUnit.TimeUnit) Then Return True

      Return False
    End Function

    Public Overrides ReadOnly Property UnitSymbol As String
      Get
        ' Fills the stored pattern with the volume symbol as argument 0 and the time symbol as
        ' argument 1.
        Return String.Format(Strings.c(4640), Me.VolumeUnit.UnitSymbol, Me.TimeUnit.UnitSymbol)
      End Get
    End Property

#End Region

#End Region

  End Class
End Namespace
