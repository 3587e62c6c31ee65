' Reads values from IFC attribute data blocks, picks the cube column settings for each value, and
' gets or creates the semantic identity of a property column. ReadAttributeValue turns an ADB
' handle into a .NET value: a Double, a trimmed String, an Int64, a Boolean or a LogicalType.
' ResolveColumnType maps the runtime type of such a value, plus a measure-type string, to a column
' kind, an aggregation, a unit kind and a value prefix. GetOrCreatePropertyIdentity builds
' identities and caches the non-foreign ones in a dictionary the caller owns. That dictionary
' holds its state between calls.
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3.PropertySets
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Storage
Imports Belritro.simplebim.Developer.Core.DataCube.AttributeExtraction
Imports Belritro.simplebim.Developer.Core.DataCube.CubificationProcess
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex

Namespace CubeImport
Partial Friend Class ClassificationWriter

#Region "Component getter"

    ''' <summary>
    ''' Returns the identity for one property value. A foreign property always gets a fresh identity
    ''' plus a warning and never touches the cache. A non-foreign property is looked up by its
    ''' computed key and created only on a miss.
    ''' </summary>
    Private Shared Function GetOrCreatePropertyIdentity(ByVal id As Int64,
                                     ByVal targetTable As DataModel.Table,
                                     ByVal p As String,
                                     ByVal isIfcType As Boolean,
                                     ByVal cubeModel As DataModel.Model,
                                     ByVal knownIdentities As Dictionary(Of String, Identification.SemanticIdentity),
                                     ByVal isForeign As Boolean,
                                     ByVal psKey As String,
                                     ByVal pKey As String,
                                     ByVal PrefixedPropertyName As String) As Identification.SemanticIdentity

        Dim ident As SemanticIdentity

        ' The foreign identity key is p & psKey. The warning fills {0} with pKey, {1} with psKey,
        ' {2} with p and {3} with the value from internalGetP21Line.
        If isForeign Then
            ident = Libraries.IFC2x3.Identities.GetFlatForeignAttributeIdentity(p & psKey, psKey, String.Format("Foreign property single value ({0}) at property set ({1})", psKey, p), cubeModel)
            Dim Line As Int64 = IfcEngine.internalGetP21Line(id)
            Dim ErrorMessage As String = "Could not cubify value for attribute {0} of {1}. Please check whether the property set {2} is really connected to entity with id {3}"
            ErrorMessage = String.Format(ErrorMessage, pKey, psKey, p, Line)
            Belritro.simplebim.Developer.Core.Application.ReportWarning(ErrorMessage)
            Return ident
        Else

            Dim propertykey As String = String.Empty

            ' Type-level and instance-level properties use different key and identity builders.
            ' The variant chosen here must match the one used for creation below, or the cache
            ' lookups will not line up.
            If isIfcType Then
                propertykey = Libraries.IFC2x3.Identities.GetFlatPropertySingleValueIdentityKeyForType(p, psKey, pKey)
            Else
                propertykey = Libraries.IFC2x3.Identities.GetFlatPropertySingleValueIdentityKey(p, psKey, pKey)
            End If

            ' On a hit, the cached identity is returned unchanged. Each distinct key therefore
            ' creates at most one identity per dictionary instance.
            If knownIdentities.TryGetValue(propertykey, ident) Then
                'nothing
            Else
                If isIfcType Then
                    ident = Libraries.IFC2x3.Identities.GetFlatPropertySingleValueIdentityForType(targetTable.Name, p, psKey, pKey, PrefixedPropertyName, cubeModel)
                Else
                    ident = Libraries.IFC2x3.Identities.GetFlatPropertySingleValueIdentity(targetTable.Name, p, psKey, pKey, PrefixedPropertyName, cubeModel)
                End If
                ' The entry is stored under ident.SourceKey, not under propertykey. The lookup
                ' above only hits if the two are equal. Dictionary.Add throws ArgumentException if
                ' SourceKey is already present.
                knownIdentities.Add(ident.SourceKey, ident)
            End If
            Return ident
        End If
    End Function

#End Region



#Region "Datatype and units helper"


    ''' <summary>
    ''' Picks column type, identity prefix and unit for a read value. Returns False and leaves every
    ''' ByRef argument untouched for any runtime type not listed, including Int32 or Nothing. Each
    ''' recognised type sets aggregation to Single.
    ''' </summary>
    Private Shared Function ResolveColumnType(ByRef columnKind As DataModel.Columns.ColumnType, ByRef aggregation As AggregationType, ByRef unitKind As Units.UnitType, ByRef HasUnit As Boolean, ByVal valueObject As Object, ByVal valueStr As String, ByRef PrefixedPropertyName As String) As Boolean

        ' The checks are exclusive and run in order. Only String, Double, Int64, Boolean and
        ' LogicalType are accepted, which match the types ReadAttributeValue produces.
        If TypeOf valueObject Is String Then
            columnKind = DataModel.Columns.ColumnType.String
            PrefixedPropertyName = "ValueAs_IfcText"
            aggregation = AggregationType.[Single]
            Return True

        ElseIf TypeOf valueObject Is Double Then
            ' Both sides are upper-cased, so the match ignores case; for example, "IfcAreaMeasure"
            ' selects the area prefix and Units.UnitType.Area. valueStr must not be Nothing when
            ' the value is a Double, because ToUpper would throw NullReferenceException.
            Select Case valueStr.ToUpper
                Case "IFCLENGTHMEASURE".ToUpper
                    columnKind = DataModel.Columns.ColumnType.Double
                    PrefixedPropertyName = "ValueAs_IfcLengthMeasure"
                    unitKind = Units.UnitType.Length
                Case "IFCAREAMEASURE".ToUpper
                    columnKind = DataModel.Columns.ColumnType.Double
                    PrefixedPropertyName = "ValueAs_IfcAreaMeasure"
                    unitKind = Units.UnitType.Area
                Case "IFCVOLUMEMEASURE".ToUpper
                    columnKind = DataModel.Columns.ColumnType.Double
                    PrefixedPropertyName = "ValueAs_IfcVolumeMeasure"
                    unitKind = Units.UnitType.Volume
                ' Some labels are short forms without the IFC prefix and MEASURE suffix, such as
                ' INERTIAMOMENT and LINEARMASS. A full IFC measure name like
                ' "IFCMASSPERLENGTHMEASURE" matches none of them and falls to Case Else.
                Case "INERTIAMOMENT".ToUpper
                    columnKind = DataModel.Columns.ColumnType.Double
                    PrefixedPropertyName = "ValueAs_IfcMomentOfInertiaMeasure"
                    unitKind = Units.UnitType.MomentOfInertia
                Case "ISOTHERMALMOISTURECAPACITY".ToUpper
                    columnKind = DataModel.Columns.ColumnType.Double
                    PrefixedPropertyName = "ValueAs_IfcIsothermalMoistureCapacityMeasure"
                    unitKind = Units.UnitType.IsothermalMoistureCapacity
                Case "LINEARMASS".ToUpper
                    columnKind = DataModel.Columns.ColumnType.Double
                    PrefixedPropertyName = "ValueAs_IfcMassPerLengthMeasure"
                    unitKind = Units.UnitType.LinearDensity
                Case "LINEARFORCE".ToUpper
                    columnKind = DataModel.Columns.ColumnType.Double
                    PrefixedPropertyName = "ValueAs_IfcLinearForceMeasure"
                    unitKind = Units.UnitType.LinearForce
                ' Positive lengths share Units.UnitType.Length with plain lengths and differ only
                ' in prefix. Likewise, PHASE and PLANEANGLE both produce the plane angle prefix
                ' and the Angle unit.
                Case "POSITIVELENGTHMEASURE".ToUpper
                    columnKind = DataModel.Columns.ColumnType.Double
                    PrefixedPropertyName = "ValueAs_IfcPositiveLengthMeasure"
                    unitKind = Units.UnitType.Length
                Case "LINEARTHERMALEXPANSION".ToUpper
                    columnKind = DataModel.Columns.ColumnType.Double
                    PrefixedPropertyName = "ValueAs_IfcLinearAxisMeasure"
                    unitKind = Units.UnitType.PerLength
                Case "PHASE".ToUpper
                    columnKind = DataModel.Columns.ColumnType.Double
                    PrefixedPropertyName = "ValueAs_IfcPlaneAngleMeasure"
                    unitKind = Units.UnitType.Angle
                Case "ROTATIONALFREQUENCY".ToUpper
                    columnKind = DataModel.Columns.ColumnType.Double
                    PrefixedPropertyName = "ValueAs_IfcRotationalFrequencyMeasure"
                    unitKind = Units.UnitType.RotationalFrequency
                Case "SECTIONMODULUS".ToUpper
                    columnKind = DataModel.Columns.ColumnType.Double
                    PrefixedPropertyName = "ValueAs_IfcSectionModulusMeasure"
                    unitKind = Units.UnitType.SectionModulus
                Case "SOUNDPOWER".ToUpper
                    columnKind = DataModel.Columns.ColumnType.Double
                    PrefixedPropertyName = "ValueAs_IfcSoundPowerMeasure"
                    unitKind = Units.UnitType.SoundPower
                Case "SOUNDPRESSURE".ToUpper
                    columnKind = DataModel.Columns.ColumnType.Double
                    PrefixedPropertyName = "ValueAs_IfcSoundPressureMeasure"
                    unitKind = Units.UnitType.SoundPressure
                Case "SPECIFICHEAT".ToUpper
                    columnKind = DataModel.Columns.ColumnType.Double
                    PrefixedPropertyName = "ValueAs_IfcSpecificHeatCapacityMeasure"
                    unitKind = Units.UnitType.SpecificHeatCapacity
                ' NUMBER, MONETARYMEASURE and the ratio cases set no unitKind and leave HasUnit
                ' alone. Whatever values the caller passed in for those two arguments remain in
                ' effect.
                Case "NUMBER".ToUpper
                    columnKind = DataModel.Columns.ColumnType.Double
                    PrefixedPropertyName = "ValueAs_IfcNumericMeasure"
                Case "MONETARYMEASURE".ToUpper
                    columnKind = DataModel.Columns.ColumnType.Double
                    PrefixedPropertyName = "ValueAs_IfcMonetaryMeasure"
                Case "PLANEANGLE".ToUpper
                    columnKind = DataModel.Columns.ColumnType.Double
                    PrefixedPropertyName = "ValueAs_IfcPlaneAngleMeasure"
                    unitKind = Units.UnitType.Angle
                Case "POSITIVERATIO".ToUpper
                    columnKind = DataModel.Columns.ColumnType.Double
                    PrefixedPropertyName = "ValueAs_IfcPositiveRatioMeasure"
                Case "RATIO".ToUpper
                    columnKind = DataModel.Columns.ColumnType.Double
                    PrefixedPropertyName = "ValueAs_IfcRatioMeasure"
                Case "IFCNORMALISEDRATIOMEASURE".ToUpper
                    columnKind = DataModel.Columns.ColumnType.Double
                    PrefixedPropertyName = "ValueAs_IfcNormalisedRatioMeasure"
                ' This label is already upper case, so it compares the same way as the ToUpper
                ' labels above.
                Case "IFCINTEGERCOUNTRATEMEASURE"
                    columnKind = DataModel.Columns.ColumnType.Double
                    PrefixedPropertyName = "ValueAs_IfcIntegerCountRate"
                ' Any unlisted or empty measure string, for example "IFCREAL", becomes IfcReal.
                ' This is the only branch that sets HasUnit to True. Nothing here ever sets it to
                ' False, so the caller's starting value carries through every other case.
                Case Else
                    columnKind = DataModel.Columns.ColumnType.Double
                    PrefixedPropertyName = "ValueAs_IfcReal"
                    HasUnit = True
            End Select
            aggregation = AggregationType.[Single]
            Return True

        ElseIf TypeOf valueObject Is Int64 Then
            columnKind = DataModel.Columns.ColumnType.Integer
            PrefixedPropertyName = "ValueAs_IfcInteger"
            aggregation = AggregationType.[Single]
            Return True

        ElseIf TypeOf valueObject Is Boolean Then
            columnKind = DataModel.Columns.ColumnType.Boolean
            PrefixedPropertyName = "ValueAs_Boolean"
            aggregation = AggregationType.[Single]
            Return True

        ElseIf TypeOf valueObject Is LogicalType Then
            columnKind = DataModel.Columns.ColumnType.Logical
            PrefixedPropertyName = "ValueAs_IfcLogical"
            aggregation = AggregationType.[Single]
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' value is assigned only when decoding succeeds. It keeps its incoming content for empty text,
    ''' empty enum text and any ADB type not listed in the Select. l and d are output buffers for
    ''' sdaiGetADBValue.
    ''' </summary>
    Private Shared Sub ReadAttributeValue(ByVal IsEnumeration As Boolean, ByRef value As Object, ByVal adb As Int64)
        Dim l As Int64 = 0
        Dim d As Double = 0

        Select Case IfcEngine.sdaiGetADBType(adb)

            Case sdaiREAL
                ' Reals are read straight into d and boxed as Double.
                IfcEngine.sdaiGetADBValue(adb, IfcEngine.sdaiREAL, d)
                value = d

            Case sdaiSTRING
                Dim ValueStr As String = String.Empty
                ' Empty text returns early without setting value. This check uses IsNullOrEmpty,
                ' unlike the Unicode branch, so whitespace-only ANSI text is stored as "" after
                ' Trim.
                ValueStr = ReadAdbText(adb, IsEnumeration)
                If String.IsNullOrEmpty(ValueStr) Then
                    Return
                Else
                    value = ValueStr.Trim()
                End If

            Case sdaiUNICODE
                Dim ValueStr As String = String.Empty
                ValueStr = ReadAdbValueText(adb, IsEnumeration)
                If String.IsNullOrWhiteSpace(ValueStr) Then
                    Return
                Else
                    value = ValueStr.Trim()
                End If

            Case sdaiBOOLEAN
                Dim b As Int64
                ' The boolean is read as an integer. Only 1 maps to True; 0 or any other number
                ' maps to False.
                IfcEngine.sdaiGetADBValue(adb, sdaiINTEGER, b)
                If b = 1 Then
                    value = True
                Else
                    value = False
                End If

            Case sdaiENUM
                Dim TempString As String = String.Empty
                Dim dot As Char = "."c
                Dim typePath As String = String.Empty
                ' The ADB's type path decides how an enumeration is decoded. The comparison is
                ' case-insensitive because the path is upper-cased.
                typePath = ReadAnsiPointer(IfcEngine.sdaiGetADBTypePath(adb, 0))

                If typePath.ToUpper = "IFCLOGICAL" Then
                    ' The logical is read as Unicode into l, and UnicodePointerToString then
                    ' converts l to text.
                    IfcEngine.sdaiGetADBValue(adb, sdaiUNICODE, l)
                    Dim logicalStr As String = UnicodePointerToString(l)
                    ' Matching is case-sensitive and accepts bare or dot-wrapped words. For
                    ' example, ".T." or "true" goes to Case Else, which logs a warning and stores
                    ' Undefined.
                    Select Case logicalStr
                        Case "TRUE", ".TRUE."
                            value = LogicalType.Positive
                        Case "FALSE", ".FALSE."
                            value = LogicalType.Negative
                        Case "UNKNOWN", ".UNKNOWN."
                            value = LogicalType.Undefined
                        Case Else
                            Belritro.simplebim.Developer.Core.Application.ReportWarning(String.Format("Could not convert {0} ({1}) into ifclogical. Using {2} instead.", logicalStr, "ifclogical", "Undefined"))
                            value = LogicalType.Undefined
                    End Select

                ElseIf typePath.ToUpper = "IFCBOOLEAN" Then
                    IfcEngine.sdaiGetADBValue(adb, sdaiUNICODE, l)
                    Dim boolStr As String = UnicodePointerToString(l)
                    ' IFCBOOLEAN text other than TRUE or .TRUE. quietly becomes False, with no
                    ' warning, unlike the logical branches.
                    Select Case boolStr
                        Case "TRUE", ".TRUE."
                            value = True
                        Case Else
                            value = False
                    End Select

                Else
                    ' Other enumerations are read as ANSI text. If the text is empty, value stays
                    ' untouched.
                    IfcEngine.sdaiGetADBValue(adb, sdaiENUM, l)
                    TempString = AnsiPointerToString(l)
                    If String.IsNullOrEmpty(TempString) Then
                    Else
                        ' TrimEnd and TrimStart remove every leading and trailing dot, so
                        ' ".NOTDEFINED." becomes "NOTDEFINED" and "..A.." becomes "A". Dots inside
                        ' the text are kept.
                        TempString = TempString.TrimEnd(dot)
                        TempString = TempString.TrimStart(dot)
                        value = TempString
                    End If
                End If

            Case sdaiINTEGER
                ' Integers are stored as Int64, the only integer type ResolveColumnType accepts.
                IfcEngine.sdaiGetADBValue(adb, sdaiINTEGER, l)
                value = l

            Case sdaiLOGICAL
                ' This uses the same text-to-LogicalType mapping as the IFCLOGICAL enumeration
                ' branch, including the warning and the Undefined fallback for unrecognised text.
                IfcEngine.sdaiGetADBValue(adb, sdaiUNICODE, l)
                Dim ValueStr As String = UnicodePointerToString(l)
                Select Case ValueStr
                    Case "TRUE", ".TRUE."
                        value = LogicalType.Positive
                    Case "FALSE", ".FALSE."
                        value = LogicalType.Negative
                    Case "UNKNOWN", ".UNKNOWN."
                        value = LogicalType.Undefined
                    Case Else
                        Belritro.simplebim.Developer.Core.Application.ReportWarning(String.Format("Could not convert {0} ({1}) into ifclogical. Using {2} instead.", ValueStr, "ifclogical", "Undefined"))
                        value = LogicalType.Undefined
                End Select

        End Select

    End Sub


#End Region

End Class


End Namespace
