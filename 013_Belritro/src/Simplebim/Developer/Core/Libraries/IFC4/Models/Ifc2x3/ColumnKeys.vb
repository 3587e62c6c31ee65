Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    ''' <summary>
    ''' The column keys the IFC2x3 wrappers read as Columns.Entity_Attribute, written from those
    ''' wrappers: the IFC2x3 attribute key of each.
    ''' </summary>
    Partial Public Class Columns
        ''' <summary>
        ''' The constant name joins entity and attribute with an underscore, and the value swaps
        ''' that underscore for a dot and adds the schema prefix, so
        ''' IfcCurrencyRelationship_ExchangeRate gives
        ''' "IFC2X3:IfcCurrencyRelationship.ExchangeRate"; keeping this pattern lets either form be
        ''' derived from the other.
        ''' </summary>
        Public Const IfcCurrencyRelationship_ExchangeRate As String = "IFC2X3:IfcCurrencyRelationship.ExchangeRate"
        Public Const IfcCurrencyRelationship_RateDateTime As String = "IFC2X3:IfcCurrencyRelationship.RateDateTime"
        Public Const IfcCurrencyRelationship_RateSource As String = "IFC2X3:IfcCurrencyRelationship.RateSource"
        Public Const IfcCurrencyRelationship_RelatedMonetaryUnit As String = "IFC2X3:IfcCurrencyRelationship.RelatedMonetaryUnit"
        Public Const IfcCurrencyRelationship_RelatingMonetaryUnit As String = "IFC2X3:IfcCurrencyRelationship.RelatingMonetaryUnit"
        Public Const IfcCurtainWallType_PredefinedType As String = "IFC2X3:IfcCurtainWallType.PredefinedType"
        Public Const IfcCurveBoundedPlane_BasisSurface As String = "IFC2X3:IfcCurveBoundedPlane.BasisSurface"
        Public Const IfcCurveBoundedPlane_InnerBoundaries As String = "IFC2X3:IfcCurveBoundedPlane.InnerBoundaries"
        Public Const IfcCurveBoundedPlane_OuterBoundary As String = "IFC2X3:IfcCurveBoundedPlane.OuterBoundary"
        ''' <summary>
        ''' IfcCurveStyleFontAndScaling and IfcCurveStyleFont are distinct entities, so
        ''' IfcCurveStyleFontAndScaling_Name and IfcCurveStyleFont_Name are different keys even
        ''' though both end in ".Name".
        ''' </summary>
        Public Const IfcCurveStyleFontAndScaling_CurveFont As String = "IFC2X3:IfcCurveStyleFontAndScaling.CurveFont"
        Public Const IfcCurveStyleFontAndScaling_CurveFontScaling As String = "IFC2X3:IfcCurveStyleFontAndScaling.CurveFontScaling"
        Public Const IfcCurveStyleFontAndScaling_Name As String = "IFC2X3:IfcCurveStyleFontAndScaling.Name"
        Public Const IfcCurveStyleFont_Name As String = "IFC2X3:IfcCurveStyleFont.Name"
        Public Const IfcCurveStyleFont_PatternList As String = "IFC2X3:IfcCurveStyleFont.PatternList"
        Public Const IfcCurveStyle_CurveColour As String = "IFC2X3:IfcCurveStyle.CurveColour"
        Public Const IfcCurveStyle_CurveFont As String = "IFC2X3:IfcCurveStyle.CurveFont"
        Public Const IfcDamperType_PredefinedType As String = "IFC2X3:IfcDamperType.PredefinedType"
        ''' <summary>
        ''' Each key starts with its entity's table key plus a dot; for example
        ''' "IFC2X3:IfcDateAndTime.DateComponent" cut at its last dot gives "IFC2X3:IfcDateAndTime",
        ''' the entity part of the key.
        ''' </summary>
        Public Const IfcDateAndTime_DateComponent As String = "IFC2X3:IfcDateAndTime.DateComponent"
        Public Const IfcDateAndTime_TimeComponent As String = "IFC2X3:IfcDateAndTime.TimeComponent"
        Public Const IfcDefinedSymbol_Definition As String = "IFC2X3:IfcDefinedSymbol.Definition"
        Public Const IfcDefinedSymbol_Target As String = "IFC2X3:IfcDefinedSymbol.Target"
    End Class

End Namespace

Namespace Simplebim.Developer.Core.Libraries.IFC4

    ' The IFC2x3 entity keys the IFC2x3 wrappers read from SchemaNames as table keys, beside the
    ' schema module names the class holds.
    Partial Public Class SchemaNames
        ''' <summary>
        ''' Each value is the IFC2X3 prefix and an entity name with no attribute part, the same form
        ''' as the text before the last dot in a Columns key, for example
        ''' "IFC2X3:IfcContextDependentUnit".
        ''' </summary>
        Public Const IfcConstraintAggregationRelationship As String = "IFC2X3:IfcConstraintAggregationRelationship"
        Public Const IfcConstraintClassificationRelationship As String = "IFC2X3:IfcConstraintClassificationRelationship"
        Public Const IfcConstraintRelationship As String = "IFC2X3:IfcConstraintRelationship"
        Public Const IfcConstructionEquipmentResource As String = "IFC2X3:IfcConstructionEquipmentResource"
        Public Const IfcConstructionMaterialResource As String = "IFC2X3:IfcConstructionMaterialResource"
        Public Const IfcConstructionProductResource As String = "IFC2X3:IfcConstructionProductResource"
        Public Const IfcContextDependentUnit As String = "IFC2X3:IfcContextDependentUnit"
        Public Const IfcControllerType As String = "IFC2X3:IfcControllerType"
        Public Const IfcConversionBasedUnit As String = "IFC2X3:IfcConversionBasedUnit"
    End Class

End Namespace

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ' The table names the IFC4 wrappers of IfcProductExtension.vb read as IfcTable.NAME.ToString(),
    ' which that file documents as giving the upper-case name itself.
    Partial Public Class IfcTable
        ''' <summary>
        ''' Unlike TableName, these values are upper case and carry no schema prefix, and each
        ''' equals its own constant name, so "IFCVALVE" does not equal a prefixed key such as
        ''' "IFC4:IfcValve" under either an ordinal or a case-insensitive comparison.
        ''' </summary>
        Public Const IFCTYPEPRODUCT As String = "IFCTYPEPRODUCT"
        Public Const IFCUNITARYCONTROLELEMENT As String = "IFCUNITARYCONTROLELEMENT"
        Public Const IFCUNITARYCONTROLELEMENTTYPE As String = "IFCUNITARYCONTROLELEMENTTYPE"
        Public Const IFCUNITARYEQUIPMENT As String = "IFCUNITARYEQUIPMENT"
        Public Const IFCUNITARYEQUIPMENTTYPE As String = "IFCUNITARYEQUIPMENTTYPE"
        Public Const IFCUNITASSIGNMENT As String = "IFCUNITASSIGNMENT"
        Public Const IFCUSHAPEPROFILEDEF As String = "IFCUSHAPEPROFILEDEF"
        ''' <summary>
        ''' A value ending in TYPE is a separate key from the same name without that suffix, so
        ''' IFCVALVE and IFCVALVETYPE name different tables, as do the UNITARY pairs above.
        ''' </summary>
        Public Const IFCVALVE As String = "IFCVALVE"
        Public Const IFCVALVETYPE As String = "IFCVALVETYPE"
        Public Const IFCVECTOR As String = "IFCVECTOR"
        Public Const IFCVERTEX As String = "IFCVERTEX"
    End Class

End Namespace
