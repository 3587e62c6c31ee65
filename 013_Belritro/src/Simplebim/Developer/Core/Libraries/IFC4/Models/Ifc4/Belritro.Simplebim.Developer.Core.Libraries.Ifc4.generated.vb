' Wraps rows of a data model's IFC4 tables in typed classes whose properties read and write named
' columns of the wrapped row through inherited helpers. Scalar attributes go through string or
' measure getters and the matching IfChanged setters. Reference attributes go through
' referenced-row helpers, and Factory.GetWrapper turns stored rows back into typed wrappers. Each
' concrete class has two constructors: one wraps an existing row, and the other takes a Model,
' calls the base Boolean constructor, then binds to the table named after the class. Two
' non-instantiable helpers follow: one formats property descriptions, and the other holds
' schema-name constants in three casings.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Fx
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    ''' Abstract base for the attributes shared by IfcWorkPlan and IfcWorkSchedule; it has only
    ''' protected constructors, so only subclasses can create it, and each subclass chooses the
    ''' table to bind to.
    ''' </summary>
    Public MustInherit Class IfcWorkControl
        Inherits IfcControl

        ''' <summary>
        ''' Wraps an existing row; the public row constructors of both subclasses forward to it.
        ''' </summary>
        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Overload used by the subclasses' Model constructors before they call SetTable; every
        ''' subclass in this code passes True.
        ''' </summary>
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        ''' <summary>
        ''' The date is kept as text with no parsing here, so whatever format the column holds is
        ''' passed through unchanged in both directions.
        ''' </summary>
        Public Property CreationDate As String
            Get
                Return GetStringValue("CreationDate")
            End Get

            Set(value As String)
                SetStringValueIfChanged("CreationDate", value)
            End Set
        End Property

        ''' <summary>
        ''' Returned lists are built fresh from the referenced rows, so adding to or removing from a
        ''' returned list does not touch the model; to change creators, assign a whole list through
        ''' the setter.
        ''' </summary>
        Public Property Creators As List(Of IfcPerson)
            Get
                Dim result As New List(Of IfcPerson)

                Dim referencedRows = GetReferencedRowList("Creators")
                ' A Nothing or empty reference list falls through to return an empty list, so
                ' callers never receive Nothing from this getter.
                If referencedRows IsNot Nothing AndAlso referencedRows.Count > 0 Then
                    For Each row As Row In referencedRows
                        Dim wrapper = Factory.GetWrapper(row)
                        ' Rows with no wrapper, or whose wrapper is not an IfcPerson, are skipped
                        ' without error, so the result can be shorter than the stored list: three
                        ' referenced rows where one wraps as another type give two items.
                        If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcPerson Then
                            result.Add(CType(wrapper, IfcPerson))
                        End If
                    Next
                End If

                Return result
            End Get

            Set(value As List(Of IfcPerson))
                ' The setter enumerates value directly, so value must not be Nothing; the order of
                ' the given items is the order of the rows handed on.
                Dim refRows As New List(Of Row)
                For Each item In value
                    refRows.Add(item.Row)
                Next
                ' The whole collected list is written in one call, so the stored references are
                ' replaced as a set rather than appended to.
                SetReferencedRowList("Creators", refRows)
            End Set
        End Property

        ''' <summary>
        ''' Purpose is stored and returned as plain text, with no validation in this class.
        ''' </summary>
        Public Property Purpose As String
            Get
                Return GetStringValue("Purpose")
            End Get

            Set(value As String)
                SetStringValueIfChanged("Purpose", value)
            End Set
        End Property

        ''' <summary>
        ''' Duration is kept as a string; nothing here converts it to a time span or checks its
        ''' format.
        ''' </summary>
        Public Property Duration As String
            Get
                Return GetStringValue("Duration")
            End Get

            Set(value As String)
                SetStringValueIfChanged("Duration", value)
            End Set
        End Property

        ''' <summary>
        ''' TotalFloat is handled the same way as Duration, as unparsed text.
        ''' </summary>
        Public Property TotalFloat As String
            Get
                Return GetStringValue("TotalFloat")
            End Get

            Set(value As String)
                SetStringValueIfChanged("TotalFloat", value)
            End Set
        End Property

        ''' <summary>
        ''' StartTime and FinishTime are independent strings; no ordering between them is checked,
        ''' so a finish before the start is accepted.
        ''' </summary>
        Public Property StartTime As String
            Get
                Return GetStringValue("StartTime")
            End Get

            Set(value As String)
                SetStringValueIfChanged("StartTime", value)
            End Set
        End Property

        Public Property FinishTime As String
            Get
                Return GetStringValue("FinishTime")
            End Get

            Set(value As String)
                SetStringValueIfChanged("FinishTime", value)
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Concrete work control that adds only PredefinedType to the inherited attributes.
    ''' </summary>
    Public Class IfcWorkPlan
        Inherits IfcWorkControl

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Creates a wrapper for a new entry in the given model instead of an existing row: the
        ''' base Boolean constructor runs first, then SetTable binds the wrapper to its table.
        ''' </summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            ' The table key is the literal class name, so renaming the class without changing this
            ' string, or the reverse, breaks the binding.
            Dim table = model.Tables("IfcWorkPlan")
            Me.SetTable(table, False)
        End Sub

        ''' <summary>
        ''' The predefined type is a free string here; no check against allowed values is made
        ''' before it is written.
        ''' </summary>
        Public Property PredefinedType As String
            Get
                Return GetStringValue("PredefinedType")
            End Get

            Set(value As String)
                SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Same shape as IfcWorkPlan; the two differ only in the table name used by the Model
    ''' constructor.
    ''' </summary>
    Public Class IfcWorkSchedule
        Inherits IfcWorkControl

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Follows the same sequence as the other Model constructors: base Boolean constructor
        ''' first, then SetTable with the table keyed by this class name.
        ''' </summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables("IfcWorkSchedule")
            Me.SetTable(table, False)
        End Sub

        Public Property PredefinedType As String
            Get
                Return GetStringValue("PredefinedType")
            End Get

            Set(value As String)
                SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Scheduling-time subtype that adds an optional recurrence reference and a start and finish
    ''' pair.
    ''' </summary>
    Public Class IfcWorkTime
        Inherits IfcSchedulingTime

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables("IfcWorkTime")
            Me.SetTable(table, False)
        End Sub

        ''' <summary>
        ''' TryCast yields Nothing when the stored row has no wrapper or its wrapper is another
        ''' type, so the getter reports a mismatch as Nothing rather than throwing.
        ''' </summary>
        Public Property RecurrencePattern As IfcRecurrencePattern
            Get
                Return TryCast(Factory.GetWrapper(GetReferencedRow("RecurrencePattern")), IfcRecurrencePattern)
            End Get

            Set(value As IfcRecurrencePattern)
                ' The setter reads value.Row, so Nothing cannot be passed through this property to
                ' clear the reference.
                SetReferencedRow("RecurrencePattern", value.Row)
            End Set
        End Property

        ''' <summary>
        ''' Start and Finish are plain strings with no parsing, and no check that Finish follows
        ''' Start.
        ''' </summary>
        Public Property Start As String
            Get
                Return GetStringValue("Start")
            End Get

            Set(value As String)
                SetStringValueIfChanged("Start", value)
            End Set
        End Property

        Public Property Finish As String
            Get
                Return GetStringValue("Finish")
            End Get

            Set(value As String)
                SetStringValueIfChanged("Finish", value)
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Group type deriving from IfcSystem that adds only the LongName attribute.
    ''' </summary>
    Public Class IfcZone
        Inherits IfcSystem

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Binds a new wrapper to the table keyed "IfcZone" in the given model.
        ''' </summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables("IfcZone")
            Me.SetTable(table, False)
        End Sub

        ''' <summary>
        ''' LongName is free text, read and written with the same string helpers as the work-control
        ''' attributes.
        ''' </summary>
        Public Property LongName As String
            Get
                Return GetStringValue("LongName")
            End Get

            Set(value As String)
                SetStringValueIfChanged("LongName", value)
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Profile definition whose dimensions are all nullable measures, so each can be read back as
    ''' Nothing.
    ''' </summary>
    Public Class IfcZShapeProfileDef
        Inherits IfcParameterizedProfileDef

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Binds a new wrapper to the table keyed "IfcZShapeProfileDef"; the same naming rule
        ''' applies as for the other classes.
        ''' </summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables("IfcZShapeProfileDef")
            Me.SetTable(table, False)
        End Sub

        ''' <summary>
        ''' The value is a nullable Double so callers can pass Nothing; no sign or range check
        ''' happens here, so a negative or zero depth is handed to the setter helper as is.
        ''' </summary>
        Public Property Depth As Double?
            Get
                Return GetMeasureValue("Depth")
            End Get

            Set(value As Double?)
                SetMeasureValueIfChanged("Depth", value)
            End Set
        End Property

        ''' <summary>
        ''' FlangeWidth, WebThickness and FlangeThickness follow the same measure pattern, and no
        ''' check ties them to each other or to Depth.
        ''' </summary>
        Public Property FlangeWidth As Double?
            Get
                Return GetMeasureValue("FlangeWidth")
            End Get

            Set(value As Double?)
                SetMeasureValueIfChanged("FlangeWidth", value)
            End Set
        End Property

        Public Property WebThickness As Double?
            Get
                Return GetMeasureValue("WebThickness")
            End Get

            Set(value As Double?)
                SetMeasureValueIfChanged("WebThickness", value)
            End Set
        End Property

        Public Property FlangeThickness As Double?
            Get
                Return GetMeasureValue("FlangeThickness")
            End Get

            Set(value As Double?)
                SetMeasureValueIfChanged("FlangeThickness", value)
            End Set
        End Property

        ''' <summary>
        ''' FilletRadius and EdgeRadius use the same measure helpers as the main dimensions.
        ''' </summary>
        Public Property FilletRadius As Double?
            Get
                Return GetMeasureValue("FilletRadius")
            End Get

            Set(value As Double?)
                SetMeasureValueIfChanged("FilletRadius", value)
            End Set
        End Property

        Public Property EdgeRadius As Double?
            Get
                Return GetMeasureValue("EdgeRadius")
            End Get

            Set(value As Double?)
                SetMeasureValueIfChanged("EdgeRadius", value)
            End Set
        End Property

    End Class

End Namespace

Namespace Simplebim.Developer.Core.Libraries.IFC4

    ''' <summary>
    ''' Holds only shared members; the private constructor stops callers from creating instances.
    ''' </summary>
    Public Class PropertySets
        Private Sub New()
            ' Prevent initialization as this is basically a static class
        End Sub

        ''' <summary>
        ''' Gets the property description of the property from the property specified pset name.
        ''' </summary>
        ''' <param name="psetName">Name of the PropertySet</param>
        ''' <param name="propertyName">Name of the Property</param>
        ''' <returns>Description of the Property</returns>
        Public Shared Function GetPropertyDescription(ByVal psetName As String,
                                                      ByVal propertyName As String) As String
            ' No lookup is done: the two names are joined into one sentence, so
            ' ("Pset_WallCommon", "IsExternal") gives "IsExternal in Pset_WallCommon", and a
            ' Nothing argument becomes empty text in the result.
            Return $"{propertyName} in {psetName}"
        End Function

    End Class

End Namespace

Namespace Simplebim.Developer.Core.Libraries.IFC4
    ''' <summary>
    ''' Holds three parallel groups of constants: the mixed-case names, then the same names in upper
    ''' case, then in lower case. Having all three lets callers compare against a fixed casing
    ''' without converting at run time. A schema name added to one group needs a matching constant
    ''' in the other two.
    ''' </summary>
    Public Class SchemaNames
        Public Const IfcSharedMgmtElements As String = "IfcSharedMgmtElements"
        Public Const IfcKernel As String = "IfcKernel"
        Public Const IfcActorResource As String = "IfcActorResource"
        Public Const IfcBuildingControlsDomain As String = "IfcBuildingControlsDomain"
        Public Const IfcGeometricModelResource As String = "IfcGeometricModelResource"
        Public Const IfcTopologyResource As String = "IfcTopologyResource"
        Public Const IfcHvacDomain As String = "IfcHvacDomain"
        Public Const IfcProductExtension As String = "IfcProductExtension"
        Public Const IfcPresentationDefinitionResource As String = "IfcPresentationDefinitionResource"
        Public Const IfcUtilityResource As String = "IfcUtilityResource"
        Public Const IfcCostResource As String = "IfcCostResource"
        Public Const IfcApprovalResource As String = "IfcApprovalResource"
        Public Const IfcProfileResource As String = "IfcProfileResource"
        Public Const IfcSharedFacilitiesElements As String = "IfcSharedFacilitiesElements"
        Public Const IfcElectricalDomain As String = "IfcElectricalDomain"
        Public Const IfcGeometryResource As String = "IfcGeometryResource"
        Public Const IfcSharedBldgElements As String = "IfcSharedBldgElements"
        Public Const IfcPresentationAppearanceResource As String = "IfcPresentationAppearanceResource"
        Public Const IfcStructuralLoadResource As String = "IfcStructuralLoadResource"
        Public Const IfcSharedComponentElements As String = "IfcSharedComponentElements"
        Public Const IfcExternalReferenceResource As String = "IfcExternalReferenceResource"
        Public Const IfcPropertyResource As String = "IfcPropertyResource"
        Public Const IfcGeometricConstraintResource As String = "IfcGeometricConstraintResource"
        Public Const IfcConstraintResource As String = "IfcConstraintResource"
        Public Const IfcConstructionMgmtDomain As String = "IfcConstructionMgmtDomain"
        Public Const IfcMeasureResource As String = "IfcMeasureResource"
        Public Const IfcRepresentationResource As String = "IfcRepresentationResource"
        Public Const IfcSharedBldgServiceElements As String = "IfcSharedBldgServiceElements"
        Public Const IfcArchitectureDomain As String = "IfcArchitectureDomain"
        Public Const IfcProcessExtension As String = "IfcProcessExtension"
        Public Const IfcDateTimeResource As String = "IfcDateTimeResource"
        Public Const IfcPlumbingFireProtectionDomain As String = "IfcPlumbingFireProtectionDomain"
        Public Const IfcStructuralElementsDomain As String = "IfcStructuralElementsDomain"
        Public Const IfcPresentationOrganizationResource As String = "IfcPresentationOrganizationResource"
        Public Const IfcMaterialResource As String = "IfcMaterialResource"
        Public Const IfcControlExtension As String = "IfcControlExtension"
        Public Const IfcQuantityResource As String = "IfcQuantityResource"
        Public Const IfcStructuralAnalysisDomain As String = "IfcStructuralAnalysisDomain"

        ''' <summary>
        ''' Each constant here is the upper-case form of the same-named mixed-case constant above.
        ''' </summary>
        Public Const UPPERCASE_IfcSharedMgmtElements As String = "IFCSHAREDMGMTELEMENTS"
        Public Const UPPERCASE_IfcKernel As String = "IFCKERNEL"
        Public Const UPPERCASE_IfcActorResource As String = "IFCACTORRESOURCE"
        Public Const UPPERCASE_IfcBuildingControlsDomain As String = "IFCBUILDINGCONTROLSDOMAIN"
        Public Const UPPERCASE_IfcGeometricModelResource As String = "IFCGEOMETRICMODELRESOURCE"
        Public Const UPPERCASE_IfcTopologyResource As String = "IFCTOPOLOGYRESOURCE"
        Public Const UPPERCASE_IfcHvacDomain As String = "IFCHVACDOMAIN"
        Public Const UPPERCASE_IfcProductExtension As String = "IFCPRODUCTEXTENSION"
        Public Const UPPERCASE_IfcPresentationDefinitionResource As String = "IFCPRESENTATIONDEFINITIONRESOURCE"
        Public Const UPPERCASE_IfcUtilityResource As String = "IFCUTILITYRESOURCE"
        Public Const UPPERCASE_IfcCostResource As String = "IFCCOSTRESOURCE"
        Public Const UPPERCASE_IfcApprovalResource As String = "IFCAPPROVALRESOURCE"
        Public Const UPPERCASE_IfcProfileResource As String = "IFCPROFILERESOURCE"
        Public Const UPPERCASE_IfcSharedFacilitiesElements As String = "IFCSHAREDFACILITIESELEMENTS"
        Public Const UPPERCASE_IfcElectricalDomain As String = "IFCELECTRICALDOMAIN"
        Public Const UPPERCASE_IfcGeometryResource As String = "IFCGEOMETRYRESOURCE"
        Public Const UPPERCASE_IfcSharedBldgElements As String = "IFCSHAREDBLDGELEMENTS"
        Public Const UPPERCASE_IfcPresentationAppearanceResource As String = "IFCPRESENTATIONAPPEARANCERESOURCE"
        Public Const UPPERCASE_IfcStructuralLoadResource As String = "IFCSTRUCTURALLOADRESOURCE"
        Public Const UPPERCASE_IfcSharedComponentElements As String = "IFCSHAREDCOMPONENTELEMENTS"
        Public Const UPPERCASE_IfcExternalReferenceResource As String = "IFCEXTERNALREFERENCERESOURCE"
        Public Const UPPERCASE_IfcPropertyResource As String = "IFCPROPERTYRESOURCE"
        Public Const UPPERCASE_IfcGeometricConstraintResource As String = "IFCGEOMETRICCONSTRAINTRESOURCE"
        Public Const UPPERCASE_IfcConstraintResource As String = "IFCCONSTRAINTRESOURCE"
        Public Const UPPERCASE_IfcConstructionMgmtDomain As String = "IFCCONSTRUCTIONMGMTDOMAIN"
        Public Const UPPERCASE_IfcMeasureResource As String = "IFCMEASURERESOURCE"
        Public Const UPPERCASE_IfcRepresentationResource As String = "IFCREPRESENTATIONRESOURCE"
        Public Const UPPERCASE_IfcSharedBldgServiceElements As String = "IFCSHAREDBLDGSERVICEELEMENTS"
        Public Const UPPERCASE_IfcArchitectureDomain As String = "IFCARCHITECTUREDOMAIN"
        Public Const UPPERCASE_IfcProcessExtension As String = "IFCPROCESSEXTENSION"
        Public Const UPPERCASE_IfcDateTimeResource As String = "IFCDATETIMERESOURCE"
        Public Const UPPERCASE_IfcPlumbingFireProtectionDomain As String = "IFCPLUMBINGFIREPROTECTIONDOMAIN"
        Public Const UPPERCASE_IfcStructuralElementsDomain As String = "IFCSTRUCTURALELEMENTSDOMAIN"
        Public Const UPPERCASE_IfcPresentationOrganizationResource As String = "IFCPRESENTATIONORGANIZATIONRESOURCE"
        Public Const UPPERCASE_IfcMaterialResource As String = "IFCMATERIALRESOURCE"
        Public Const UPPERCASE_IfcControlExtension As String = "IFCCONTROLEXTENSION"
        Public Const UPPERCASE_IfcQuantityResource As String = "IFCQUANTITYRESOURCE"
        Public Const UPPERCASE_IfcStructuralAnalysisDomain As String = "IFCSTRUCTURALANALYSISDOMAIN"

        ''' <summary>
        ''' Each constant here is the lower-case form of the same-named mixed-case constant in the
        ''' first group.
        ''' </summary>
        Public Const lowercase_IfcSharedMgmtElements As String = "ifcsharedmgmtelements"
        Public Const lowercase_IfcKernel As String = "ifckernel"
        Public Const lowercase_IfcActorResource As String = "ifcactorresource"
        Public Const lowercase_IfcBuildingControlsDomain As String = "ifcbuildingcontrolsdomain"
        Public Const lowercase_IfcGeometricModelResource As String = "ifcgeometricmodelresource"
        Public Const lowercase_IfcTopologyResource As String = "ifctopologyresource"
        Public Const lowercase_IfcHvacDomain As String = "ifchvacdomain"
        Public Const lowercase_IfcProductExtension As String = "ifcproductextension"
        Public Const lowercase_IfcPresentationDefinitionResource As String = "ifcpresentationdefinitionresource"
        Public Const lowercase_IfcUtilityResource As String = "ifcutilityresource"
        Public Const lowercase_IfcCostResource As String = "ifccostresource"
        Public Const lowercase_IfcApprovalResource As String = "ifcapprovalresource"
        Public Const lowercase_IfcProfileResource As String = "ifcprofileresource"
        Public Const lowercase_IfcSharedFacilitiesElements As String = "ifcsharedfacilitieselements"
        Public Const lowercase_IfcElectricalDomain As String = "ifcelectricaldomain"
        Public Const lowercase_IfcGeometryResource As String = "ifcgeometryresource"
        Public Const lowercase_IfcSharedBldgElements As String = "ifcsharedbldgelements"
        Public Const lowercase_IfcPresentationAppearanceResource As String = "ifcpresentationappearanceresource"
        Public Const lowercase_IfcStructuralLoadResource As String = "ifcstructuralloadresource"
        Public Const lowercase_IfcSharedComponentElements As String = "ifcsharedcomponentelements"
        Public Const lowercase_IfcExternalReferenceResource As String = "ifcexternalreferenceresource"
        Public Const lowercase_IfcPropertyResource As String = "ifcpropertyresource"
        Public Const lowercase_IfcGeometricConstraintResource As String = "ifcgeometricconstraintresource"
        Public Const lowercase_IfcConstraintResource As String = "ifcconstraintresource"
        Public Const lowercase_IfcConstructionMgmtDomain As String = "ifcconstructionmgmtdomain"
        Public Const lowercase_IfcMeasureResource As String = "ifcmeasureresource"
        Public Const lowercase_IfcRepresentationResource As String = "ifcrepresentationresource"
        Public Const lowercase_IfcSharedBldgServiceElements As String = "ifcsharedbldgserviceelements"
        Public Const lowercase_IfcArchitectureDomain As String = "ifcarchitecturedomain"
        Public Const lowercase_IfcProcessExtension As String = "ifcprocessextension"
        Public Const lowercase_IfcDateTimeResource As String = "ifcdatetimeresource"
        Public Const lowercase_IfcPlumbingFireProtectionDomain As String = "ifcplumbingfireprotectiondomain"
        Public Const lowercase_IfcStructuralElementsDomain As String = "ifcstructuralelementsdomain"
        Public Const lowercase_IfcPresentationOrganizationResource As String = "ifcpresentationorganizationresource"
        Public Const lowercase_IfcMaterialResource As String = "ifcmaterialresource"
        Public Const lowercase_IfcControlExtension As String = "ifccontrolextension"
        Public Const lowercase_IfcQuantityResource As String = "ifcquantityresource"
        Public Const lowercase_IfcStructuralAnalysisDomain As String = "ifcstructuralanalysisdomain"

        ''' <summary>
        ''' The private constructor means the constants can be reached only through the class name,
        ''' since no instance can be created.
        ''' </summary>
        Private Sub New()
            ' Prevent initialization as this is basically a static class
        End Sub

    End Class

End Namespace
