' Exposes six unit settings of the model (sound pressure, force, electric current, thermal
' transmittance, linear velocity and volumetric flowrate) as lazily resolved, cached properties.
' Each getter calls Evaluate, then, only while its backing field is Nothing, looks up the unit
' definition stored under that unit's kind key and caches it if it has the expected type. When
' nothing usable is found, the getter caches an undefined placeholder and returns Nothing, so
' callers only ever see a defined unit or Nothing. Each setter calls Evaluate, records the new
' value through AppendUnitDefinitionToIDF under the same kind key, and replaces the cache. The Has
' properties read the getters, so they share this resolution and caching.
Imports Belritro.simplebim.Developer.Core.Units

Namespace DataModel
Partial Public NotInheritable Class Model
   Implements IDisposable
   Implements ReferenceGeometry.IWithAppearance3D
   Implements IComparable(Of Model)

   ''' <summary>
   ''' Backing caches with three states: Nothing means not looked up yet, an undefined placeholder
   ''' means looked up and absent, and anything else is the resolved unit.
   ''' </summary>
   Private _SoundPressureUnit As SoundPressureUnit
   Private _ForceUnit As ForceUnit
   Private _ElectricCurrentUnit As ElectricCurrentUnit
   Private _LinearVelocityUnit As LinearVelocityUnit
   Private _VolumetricFlowrateUnit As VolumetricFlowrateUnit
   Private _ThermalTransmittanceUnit As ThermalTransmittanceUnit

   Public Property SoundPressureUnit As SoundPressureUnit
      Get
         Evaluate()
         ' A definition that exists but has another type is not cached, so the field stays Nothing
         ' and falls through to the placeholder below.
         If _SoundPressureUnit Is Nothing Then
            Dim definition As UnitDefinitionBase = DirectCast(UnitDefinitionOfKind(Global.Belritro.Simplebim.Developer.Core.DataCube.My.Resources.Chars.EP_UDI_SoundPressureUnit), UnitDefinitionBase)
            If definition IsNot Nothing AndAlso TypeOf definition Is SoundPressureUnit Then
               _SoundPressureUnit = DirectCast(definition, SoundPressureUnit)
            End If
         End If
         ' Worked case: with no stored definition, the first get stores the placeholder and
         ' returns Nothing. Later gets skip the lookup because the field is no longer Nothing,
         ' reach the undefined-name check and still return Nothing. A definition stored afterwards
         ' is therefore not picked up by this getter unless the field is replaced, for example by
         ' the setter.
         If _SoundPressureUnit Is Nothing Then
            _SoundPressureUnit = New SoundPressureUnit(SoundPressureUnitName.Undefined)
            Return Nothing
         End If
         If _SoundPressureUnit.Name = SoundPressureUnitName.Undefined Then
            Return Nothing
         End If
         Return _SoundPressureUnit
      End Get
      Set(value As SoundPressureUnit)
         Evaluate()
         ' SetUnitDefinition receives the old cached unit and the new value, and is skipped only
         ' when no get has run yet. After a get that found nothing, the placeholder is non-Nothing
         ' and is passed as the old unit.
         If _SoundPressureUnit IsNot Nothing Then
            SetUnitDefinition(_SoundPressureUnit, value)
         End If
         ' The value goes to AppendUnitDefinitionToIDF unchecked, including Nothing, before the
         ' cache takes it.
         AppendUnitDefinitionToIDF(Global.Belritro.Simplebim.Developer.Core.DataCube.My.Resources.Chars.EP_UDI_SoundPressureUnit, value)
         _SoundPressureUnit = value
      End Set
   End Property
   Public ReadOnly Property HasSoundPressureUnit As Boolean
      Get
         Evaluate()
         ' Goes through the property rather than the field, so a cached undefined placeholder
         ' counts as absent.
         Return SoundPressureUnit IsNot Nothing
      End Get
   End Property

   Public Property ForceUnit As ForceUnit
      Get
         Evaluate()
         If _ForceUnit Is Nothing Then
            Dim definition As UnitDefinitionBase = DirectCast(UnitDefinitionOfKind(Global.Belritro.Simplebim.Developer.Core.DataCube.My.Resources.Chars.EP_UDI_ForceUnit), UnitDefinitionBase)
            If definition IsNot Nothing AndAlso TypeOf definition Is ForceUnit Then
               _ForceUnit = DirectCast(definition, ForceUnit)
            End If
         End If
         If _ForceUnit Is Nothing Then
            _ForceUnit = New ForceUnit(ForceUnitName.Undefined)
            Return Nothing
         End If
         If _ForceUnit.Name = ForceUnitName.Undefined Then
            Return Nothing
         End If
         Return _ForceUnit
      End Get
      Set(value As ForceUnit)
         Evaluate()
         If _ForceUnit IsNot Nothing Then
            ' Same order as the sound pressure setter: reconcile the old cached unit first, then
            ' append, then cache.
            SetUnitDefinition(_ForceUnit, value)
         End If
         AppendUnitDefinitionToIDF(Global.Belritro.Simplebim.Developer.Core.DataCube.My.Resources.Chars.EP_UDI_ForceUnit, value)
         _ForceUnit = value
      End Set
   End Property
   Public ReadOnly Property HasForceUnit As Boolean
      Get
         Evaluate()
         Return ForceUnit IsNot Nothing
      End Get
   End Property

   Public Property ElectricCurrentUnit As ElectricCurrentUnit
      Get
         Evaluate()
         If _ElectricCurrentUnit Is Nothing Then
            Dim definition As UnitDefinitionBase = DirectCast(UnitDefinitionOfKind(Global.Belritro.Simplebim.Developer.Core.DataCube.My.Resources.Chars.EP_UDI_ElectricCurrentUnit), UnitDefinitionBase)
            If definition IsNot Nothing AndAlso TypeOf definition Is ElectricCurrentUnit Then
               _ElectricCurrentUnit = DirectCast(definition, ElectricCurrentUnit)
            End If
         End If
         If _ElectricCurrentUnit Is Nothing Then
            _ElectricCurrentUnit = New ElectricCurrentUnit(ElectricCurrentUnitName.Undefined)
            Return Nothing
         End If
         ' An electric current unit that was found but carries the Undefined name is also reported
         ' as Nothing.
         If _ElectricCurrentUnit.Name = ElectricCurrentUnitName.Undefined Then
            Return Nothing
         End If
         Return _ElectricCurrentUnit
      End Get
      Set(value As ElectricCurrentUnit)
         Evaluate()
         If _ElectricCurrentUnit IsNot Nothing Then
            SetUnitDefinition(_ElectricCurrentUnit, value)
         End If
         AppendUnitDefinitionToIDF(Global.Belritro.Simplebim.Developer.Core.DataCube.My.Resources.Chars.EP_UDI_ElectricCurrentUnit, value)
         _ElectricCurrentUnit = value
      End Set
   End Property
   Public ReadOnly Property HasElectricCurrentUnit As Boolean
      Get
         Evaluate()
         Return ElectricCurrentUnit IsNot Nothing
      End Get
   End Property

   Public Property ThermalTransmittanceUnit As ThermalTransmittanceUnit
      Get
         Evaluate()
         If _ThermalTransmittanceUnit Is Nothing Then
            Dim definition As UnitDefinitionBase = DirectCast(UnitDefinitionOfKind(Global.Belritro.Simplebim.Developer.Core.DataCube.My.Resources.Chars.EP_UDI_ThermalTransmittanceUnit), UnitDefinitionBase)
            If definition IsNot Nothing AndAlso TypeOf definition Is ThermalTransmittanceUnit Then
               _ThermalTransmittanceUnit = DirectCast(definition, ThermalTransmittanceUnit)
            End If
         End If
         If _ThermalTransmittanceUnit Is Nothing Then
            ' This composite unit is created without a name. Whether it is defined is judged by
            ' the name of its PowerUnit below.
            _ThermalTransmittanceUnit = New ThermalTransmittanceUnit()
            Return Nothing
         End If
         ' A stored definition whose PowerUnit name is Undefined is returned as Nothing, just like
         ' a missing one.
         If _ThermalTransmittanceUnit.PowerUnit.Name = PowerUnitName.Undefined Then
            Return Nothing
         End If
         Return _ThermalTransmittanceUnit
      End Get
      Set(value As ThermalTransmittanceUnit)
         Evaluate()
         ' Unlike the name-based units, this setter does not call SetUnitDefinition. It only
         ' appends and caches.
         AppendUnitDefinitionToIDF(Global.Belritro.Simplebim.Developer.Core.DataCube.My.Resources.Chars.EP_UDI_ThermalTransmittanceUnit, value)
         _ThermalTransmittanceUnit = value
      End Set
   End Property
   Public ReadOnly Property HasThermalTransmittanceUnit As Boolean
      Get
         Evaluate()
         Return ThermalTransmittanceUnit IsNot Nothing
      End Get
   End Property

   Public Property LinearVelocityUnit As LinearVelocityUnit
      Get
         Evaluate()
         If _LinearVelocityUnit Is Nothing Then
            Dim definition As UnitDefinitionBase = DirectCast(UnitDefinitionOfKind(Global.Belritro.Simplebim.Developer.Core.DataCube.My.Resources.Chars.EP_UDI_LinearVelocityUnit), UnitDefinitionBase)
            If definition IsNot Nothing AndAlso TypeOf definition Is LinearVelocityUnit Then
               _LinearVelocityUnit = DirectCast(definition, LinearVelocityUnit)
            End If
         End If
         If _LinearVelocityUnit Is Nothing Then
            _LinearVelocityUnit = New LinearVelocityUnit()
            Return Nothing
         End If
         ' Whether a linear velocity unit is defined depends only on its LengthUnit name.
         If _LinearVelocityUnit.LengthUnit.Name = DimensionalUnitName.Undefined Then
            Return Nothing
         End If
         Return _LinearVelocityUnit
      End Get
      Set(value As LinearVelocityUnit)
         Evaluate()
         ' Same append-then-cache order as the thermal transmittance setter, without
         ' SetUnitDefinition.
         AppendUnitDefinitionToIDF(Global.Belritro.Simplebim.Developer.Core.DataCube.My.Resources.Chars.EP_UDI_LinearVelocityUnit, value)
         _LinearVelocityUnit = value
      End Set
   End Property
   Public ReadOnly Property HasLinearVelocityUnit As Boolean
      Get
         Evaluate()
         Return LinearVelocityUnit IsNot Nothing
      End Get
   End Property

   Public Property VolumetricFlowrateUnit As VolumetricFlowrateUnit
      Get
         Evaluate()
         If _VolumetricFlowrateUnit Is Nothing Then
            Dim definition As UnitDefinitionBase = DirectCast(UnitDefinitionOfKind(Global.Belritro.Simplebim.Developer.Core.DataCube.My.Resources.Chars.EP_UDI_VolumetricFlowrateUnit), UnitDefinitionBase)
            If definition IsNot Nothing AndAlso TypeOf definition Is VolumetricFlowrateUnit Then
               _VolumetricFlowrateUnit = DirectCast(definition, VolumetricFlowrateUnit)
            End If
         End If
         If _VolumetricFlowrateUnit Is Nothing Then
            _VolumetricFlowrateUnit = New VolumetricFlowrateUnit()
            Return Nothing
         End If
         ' Whether a volumetric flowrate unit is defined depends only on its VolumeUnit name.
         If _VolumetricFlowrateUnit.VolumeUnit.Name = DimensionalUnitName.Undefined Then
            Return Nothing
         End If
         Return _VolumetricFlowrateUnit
      End Get
      Set(value As VolumetricFlowrateUnit)
         Evaluate()
         ' Setting Nothing caches Nothing, so the next get repeats the lookup.
         AppendUnitDefinitionToIDF(Global.Belritro.Simplebim.Developer.Core.DataCube.My.Resources.Chars.EP_UDI_VolumetricFlowrateUnit, value)
         _VolumetricFlowrateUnit = value
      End Set
   End Property
   Public ReadOnly Property HasVolumetricFlowrateUnit As Boolean
      Get
         Evaluate()
         ' True only when the getter returns a unit whose VolumeUnit name is not Undefined.
         Return VolumetricFlowrateUnit IsNot Nothing
      End Get
   End Property

End Class
End Namespace
