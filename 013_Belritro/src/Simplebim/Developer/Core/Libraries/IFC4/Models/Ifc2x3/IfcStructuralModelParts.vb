Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Factories

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>Base Type definition for IfcStructuralAction</summary>
Public MustInherit Class IfcStructuralAction
    Inherits IfcStructuralActivity
#Region "Protected constructors"
    ''' <summary>Protected constructor for existing row</summary>
    ''' <param name="row">Data row</param>
    Protected Sub New(row As Row)
        MyBase.New(row)
    End Sub
    ''' <summary>Protected constructor for subclasses; dummy attribute is not used</summary>
    ''' <param name="dummy">Not used attribute</param>
    Protected Sub New(dummy As Boolean)
        ' The flag is only passed along, so the chain reaches the row-less base constructor and a
        ' subclass can bind its own table afterwards.
        MyBase.New(dummy)
    End Sub
#End Region

#Region "Public properties"
    ''' <summary>Does the load directly induce instability (== True), or is it just a simple load (== False)</summary>
    ''' <value>Boolean value</value>
    Public Property DestabilizingLoad() As Boolean?
        Get
            Return GetBooleanValue(Fields.IFC_DESTABILIZING_LOAD)
        End Get
        Set
            SetBooleanValueIfChanged(Fields.IFC_DESTABILIZING_LOAD, Value)
        End Set
    End Property

    ''' <summary>Reaction that causes this action</summary>
    ''' <value>Optional reaction source</value>
    Public Property CausedBy() As IfcStructuralReaction
        Get
            Dim result As IfcStructuralReaction
            ' A referenced row that does not wrap to an IfcStructuralReaction reads as Nothing
            ' instead of raising an invalid cast. Nothing therefore covers both "no reference" and
            ' "reference of another type".
            Dim item As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow(Fields.IFC_CAUSED_BY_REACTION))
            If item IsNot Nothing AndAlso TypeOf item Is IfcStructuralReaction Then
                result = DirectCast(item, IfcStructuralReaction)
            Else
                result = Nothing
            End If
            Return result
        End Get
        Set
            ' Value must not be Nothing. The setter reads Value.Row first, so a Nothing value
            ' raises a NullReferenceException before anything is passed to SetReferencedRow.
            SetReferencedRow(Fields.IFC_CAUSED_BY_REACTION, Value.Row)
        End Set
    End Property
#End Region
End Class

''' <summary>Base Type definition for IfcStructuralActivity</summary>
Public MustInherit Class IfcStructuralActivity
    Inherits IfcProduct
#Region "Protected constructors"
    ''' <summary>Protected constructor for existing row</summary>
    ''' <param name="row">Data row</param>
    Protected Sub New(row As Row)
        MyBase.New(row)
    End Sub
    ''' <summary>Protected constructor for subclasses; dummy attribute is not used</summary>
    ''' <param name="dummy">Not used attribute</param>
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub
#End Region

#Region "Public properties"
    ''' <summary>The applied load</summary>
    ''' <value>Optional structural load</value>
    Public Property AppliedLoad() As IfcStructuralLoad
        Get
            Dim result As IfcStructuralLoad
            ' This uses the same type guard as CausedBy. A row whose wrapper is not an
            ' IfcStructuralLoad reads as Nothing.
            Dim item As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow(Fields.IFC_APPLIED_LOAD))
            If item IsNot Nothing AndAlso TypeOf item Is IfcStructuralLoad Then
                result = DirectCast(item, IfcStructuralLoad)
            Else
                result = Nothing
            End If
            Return result
        End Get
        Set
            ' This requires a non-Nothing load, because Value.Row is read before the call.
            SetReferencedRow(Fields.IFC_APPLIED_LOAD, Value.Row)
        End Set
    End Property

    ''' <summary>Indicates whether the associated load is to be interpreted with respect to the global coordinate system, or locally.</summary>
    ''' <value>IfcGlobalOrLocalEnum</value>
    Public Property GlobalOrLocal() As String
        Get
            Return GetStringValue(Fields.IFC_GLOBAL_OR_LOCAL)
        End Get
        Set
            SetStringValueIfChanged(Fields.IFC_GLOBAL_OR_LOCAL, Value)
        End Set
    End Property
#End Region
End Class

''' <summary>Type definition for IfcStructuralAnalysisModel</summary>
Public Class IfcStructuralAnalysisModel
    Inherits IfcSystem
#Region "Public constructors"
    ''' <summary>Public constructor for existing row</summary>
    ''' <param name="row">Data row</param>
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub
    ''' <summary>Public constructor for new object</summary>
    ''' <param name="model">Datacube model</param>
    Public Sub New(model As Model)
        ' A new analysis model is built without a row, then bound to the
        ' IfcStructuralAnalysisModel table of the model.
        MyBase.New(True)
        Dim table As Table = model.Tables(IFC4.EntityName.IFC_STRUCTURAL_ANALYSIS_MODEL)
        SetTable(table, False)
    End Sub
#End Region

#Region "Public properties"
    ''' <summary>The type of the structural analysis model.</summary>
    ''' <value>Optional IfcAnalysisModelTypeEnum</value>
    Public Property PredefinedType() As String
        Get
            Return GetStringValue(Fields.IFC_PREDEFINED_TYPE)
        End Get
        Set
            SetStringValueIfChanged(Fields.IFC_PREDEFINED_TYPE, Value)
        End Set
    End Property

    ''' <summary>2D orientation if model is defined in the local XY plane.</summary>
    ''' <value>Optional plane orientation</value>
    Public Property OrientationOf2DPlane() As IfcAxis2Placement3D
        Get
            Dim result As IfcAxis2Placement3D
            ' A referenced row of any other type reads as Nothing, so callers cannot tell a
            ' missing placement from a mismatched one.
            Dim item As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow(Fields.IFC_ORIENTATION_OF_2D_PLANE))
            If item IsNot Nothing AndAlso TypeOf item Is IfcAxis2Placement3D Then
                result = DirectCast(item, IfcAxis2Placement3D)
            Else
                result = Nothing
            End If
            Return result
        End Get
        Set
            ' Value must not be Nothing, because its Row is read before storing.
            SetReferencedRow(Fields.IFC_ORIENTATION_OF_2D_PLANE, Value.Row)
        End Set
    End Property

    ''' <summary>The loads that are related through IfcStructuralLoadGroup.</summary>
    ''' <value>Optional list of load groups</value>
    Public Property LoadedBy() As List(Of IfcStructuralLoadGroup)
        Get
            ' This always returns a new list, never Nothing, and an empty list when no rows are
            ' referenced. Rows that do not wrap to IfcStructuralLoadGroup are skipped, so the
            ' count can be lower than the stored references. Adding to the returned list does not
            ' change the model; assign a list through the setter instead.
            Dim result As New List(Of IfcStructuralLoadGroup)
            Dim rowList As List(Of Row) = GetReferencedRowList(Fields.IFC_LOADED_BY)
            If rowList IsNot Nothing AndAlso rowList.Count > 0 Then
                For Each row As Row In rowList
                    Dim item As IFC2x3Base = Factory.GetWrapper(row)
                    If Not item Is Nothing AndAlso TypeOf item Is IfcStructuralLoadGroup Then
                        result.Add(DirectCast(item, IfcStructuralLoadGroup))
                    End If
                Next row
            End If
            Return result
        End Get
        Set
            ' Value and every item in it must not be Nothing. Rows are collected in list order and
            ' passed as one list, so an empty list passes an empty row list.
            Dim rowList As New List(Of Row)
            For Each v As IfcStructuralLoadGroup In Value
                rowList.Add(v.Row)
            Next v
            SetReferencedRowList(Fields.IFC_LOADED_BY, rowList)
        End Set
    End Property

    ''' <summary>The results, which are to be interpreted as specified by the structural result group.</summary>
    ''' <value>Optional list of result groups</value>
    Public Property HasResults() As List(Of IfcStructuralResultGroup)
        Get
            Dim result As New List(Of IfcStructuralResultGroup)
            ' This uses the same rules as LoadedBy. The result is a fresh list, never Nothing, and
            ' it holds only rows that wrap to IfcStructuralResultGroup.
            Dim rowList As List(Of Row) = GetReferencedRowList(Fields.IFC_HAS_RESULTS)
            If rowList IsNot Nothing AndAlso rowList.Count > 0 Then
                For Each row As Row In rowList
                    Dim item As IFC2x3Base = Factory.GetWrapper(row)
                    If Not item Is Nothing AndAlso TypeOf item Is IfcStructuralResultGroup Then
                        result.Add(DirectCast(item, IfcStructuralResultGroup))
                    End If
                Next row
            End If
            Return result
        End Get
        Set
            ' Value and each result group must not be Nothing. The row order follows the list
            ' order.
            Dim rowList As New List(Of Row)
            For Each v As IfcStructuralResultGroup In Value
                rowList.Add(v.Row)
            Next v
            SetReferencedRowList(Fields.IFC_HAS_RESULTS, rowList)
        End Set
    End Property
#End Region
End Class

''' <summary>Base Type definition for IfcStructuralConnection</summary>
Public MustInherit Class IfcStructuralConnection
    Inherits IfcStructuralItem
#Region "Protected constructors"
    ''' <summary>Protected constructor for existing row</summary>
    ''' <param name="row">Data row</param>
    Protected Sub New(row As Row)
        MyBase.New(row)
    End Sub
    ''' <summary>Protected constructor for subclasses; dummy attribute is not used</summary>
    ''' <param name="dummy">Not used attribute</param>
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub
#End Region

#Region "Public properties"
    ''' <summary>The applied structural boundary condition.</summary>
    ''' <value>Optional boundary condition data</value>
    Public Property AppliedCondition() As IfcBoundaryCondition
        Get
            Dim result As IfcBoundaryCondition
            ' A row that does not wrap to IfcBoundaryCondition reads as Nothing.
            Dim item As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow(Fields.IFC_APPLIED_CONDITION))
            If item IsNot Nothing AndAlso TypeOf item Is IfcBoundaryCondition Then
                result = DirectCast(item, IfcBoundaryCondition)
            Else
                result = Nothing
            End If
            Return result
        End Get
        Set
            ' Value must not be Nothing, because its Row is read before storing.
            SetReferencedRow(Fields.IFC_APPLIED_CONDITION, Value.Row)
        End Set
    End Property
#End Region
End Class

''' <summary>Base Type definition for IfcStructuralConnectionCondition</summary>
Public MustInherit Class IfcStructuralConnectionCondition
    Inherits IFC2x3Base
#Region "Protected constructors"
    ''' <summary>Protected constructor for existing row</summary>
    ''' <param name="row">Data row</param>
    Protected Sub New(row As Row)
        MyBase.New(row)
    End Sub
    ''' <summary>Protected constructor for subclasses; dummy attribute is not used</summary>
    ''' <param name="dummy">Not used attribute</param>
    Protected Sub New(dummy As Boolean)
        MyBase.New()
    End Sub
#End Region

#Region "Public properties"
    ''' <summary>Name of the condition</summary>
    ''' <value>Optional text value</value>
    Public Property Name() As String
        Get
            Return GetStringValue(Fields.IFC_NAME)
        End Get
        Set
            SetStringValueIfChanged(Fields.IFC_NAME, Value)
        End Set
    End Property
#End Region
End Class

''' <summary>Type definition for IfcStructuralCurveConnection</summary>
Public Class IfcStructuralCurveConnection
    Inherits IfcStructuralConnection

#Region "Public constructors"
    ''' <summary>Public constructor for existing row</summary>
    ''' <param name="row">Data row</param>
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub
    ''' <summary>Public constructor for new object</summary>
    ''' <param name="model">Datacube model</param>
    Public Sub New(model As Model)
        ' A new curve connection is bound to the IfcStructuralCurveConnection table of the model
        ' after the row-less base constructor runs.
        MyBase.New(True)
        Dim table As Table = model.Tables(IFC4.EntityName.IFC_STRUCTURAL_CURVE_CONNECTION)
        SetTable(table, False)
    End Sub
#End Region
End Class

''' <summary>Type definition for IfcStructuralCurveMember</summary>
Public Class IfcStructuralCurveMember
    Inherits IfcStructuralMember
#Region "Public constructors"
    ''' <summary>Public constructor for existing row</summary>
    ''' <param name="row">Data row</param>
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub
    ''' <summary>Protected constructor for subclasses; dummy attribute is not used</summary>
    ''' <param name="dummy">Not used attribute</param>
    Protected Sub New(dummy As Boolean)
        ' This is used by IfcStructuralCurveMemberVarying, so the subclass can bind its own table
        ' instead of the curve member table.
        MyBase.New(dummy)
    End Sub
    ''' <summary>Public constructor for new object</summary>
    ''' <param name="model">Datacube model</param>
    Public Sub New(model As Model)
        ' A new curve member is built without a row, then bound to the IfcStructuralCurveMember
        ' table.
        MyBase.New(True)
        Dim table As Table = model.Tables(IFC4.EntityName.IFC_STRUCTURAL_CURVE_MEMBER)
        SetTable(table, False)
    End Sub
#End Region

#Region "Public properties"
    ''' <summary>Predefined type of the curve member</summary>
    ''' <value>Optional text value</value>
    Public Property PredefinedType() As String
        Get
            Return GetStringValue(Fields.IFC_PREDEFINED_TYPE)
        End Get
        Set
            SetStringValueIfChanged(Fields.IFC_PREDEFINED_TYPE, Value)
        End Set
    End Property
#End Region
End Class

''' <summary>Type definition for IfcStructuralCurveMemberVarying</summary>
Public Class IfcStructuralCurveMemberVarying
    Inherits IfcStructuralCurveMember
#Region "Public constructors"
    ''' <summary>Public constructor for existing row</summary>
    ''' <param name="row">Data row</param>
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub
    ''' <summary>Public constructor for new object</summary>
    ''' <param name="model">Datacube model</param>
    Public Sub New(model As Model)
        ' True is a Boolean, so this call resolves to the protected Boolean constructor of
        ' IfcStructuralCurveMember, not its Model constructor. Only the varying table is bound.
        MyBase.New(True)
        Dim table As Table = model.Tables(IFC4.EntityName.IFC_STRUCTURAL_CURVE_MEMBER_VARYING)
        SetTable(table, False)
    End Sub
#End Region
End Class

''' <summary>Base Type definition for IfcStructuralItem</summary>
Public MustInherit Class IfcStructuralItem
    Inherits IfcProduct
#Region "Protected constructors"
    ''' <summary>Protected constructor for existing row</summary>
    ''' <param name="row">Data row</param>
    Protected Sub New(row As Row)
        MyBase.New(row)
    End Sub
    ''' <summary>Protected constructor for subclasses; dummy attribute is not used</summary>
    ''' <param name="dummy">Not used attribute</param>
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub
#End Region
End Class

''' <summary>Type definition for IfcStructuralLinearAction</summary>
Public Class IfcStructuralLinearAction
    Inherits IfcStructuralAction
#Region "Public constructors"
    ''' <summary>Public constructor for existing row</summary>
    ''' <param name="row">Data row</param>
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub
    ''' <summary>Protected constructor for subclasses; dummy attribute is not used</summary>
    ''' <param name="dummy">Not used attribute</param>
    Protected Sub New(dummy As Boolean)
        ' This is used by IfcStructuralLinearActionVarying, so the subclass binds its own table
        ' rather than the linear action table.
        MyBase.New(dummy)
    End Sub
    ''' <summary>Public constructor for new object</summary>
    ''' <param name="model">Datacube model</param>
    Public Sub New(model As Model)
        ' A new linear action is built without a row, then bound to the IfcStructuralLinearAction
        ' table.
        MyBase.New(True)
        Dim table As Table = model.Tables(IFC4.EntityName.IFC_STRUCTURAL_LINEAR_ACTION)
        SetTable(table, False)
    End Sub
#End Region

#Region "Public properties"
    ''' <summary>Whether the load is given on the projected or the true length</summary>
    ''' <value>Optional text value</value>
    Public Property ProjectedOrTrue() As String
        Get
            Return GetStringValue(Fields.IFC_PROJECTED_OR_TRUE)
        End Get
        Set
            SetStringValueIfChanged(Fields.IFC_PROJECTED_OR_TRUE, Value)
        End Set
    End Property
#End Region
End Class

''' <summary>Type definition for IfcStructuralLinearActionVarying</summary>
Public Class IfcStructuralLinearActionVarying
    Inherits IfcStructuralLinearAction
#Region "Public constructors"
    ''' <summary>Public constructor for existing row</summary>
    ''' <param name="row">Data row</param>
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub
    ''' <summary>Public constructor for new object</summary>
    ''' <param name="model">Datacube model</param>
    Public Sub New(model As Model)
        ' This resolves to the protected Boolean constructor of IfcStructuralLinearAction, so only
        ' the varying table is bound.
        MyBase.New(True)
        Dim table As Table = model.Tables(IFC4.EntityName.IFC_STRUCTURAL_LINEAR_ACTION_VARYING)
        SetTable(table, False)
    End Sub
#End Region

#Region "Public properties"
    ''' <summary>reference to the IfcShapeAspect provides the location of the varying load specified.</summary>
    ''' <value>Optional separate location for adding varying load</value>
    Public Property VaryingAppliedLoadLocation() As IfcShapeAspect
        Get
            Dim result As IfcShapeAspect
            ' A referenced row that does not wrap to IfcShapeAspect reads as Nothing.
            Dim item As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow(Fields.IFC_VARYING_APPLIED_LOAD_LOCATION))
            If item IsNot Nothing AndAlso TypeOf item Is IfcShapeAspect Then
                result = DirectCast(item, IfcShapeAspect)
            Else
                result = Nothing
            End If
            Return result
        End Get
        Set
            ' Value must not be Nothing, because its Row is read before storing.
            SetReferencedRow(Fields.IFC_VARYING_APPLIED_LOAD_LOCATION, Value.Row)
        End Set
    End Property

    ''' <summary>This attribute deals with distributed loads that vary along their span. If so, it is necessary to specify at least the array of subsequent loads to provide the variation.</summary>
    ''' <value>Optional loads</value>
    Public Property SubsequentAppliedLoads() As List(Of IfcStructuralLoad)
        Get
            ' This always returns a new list, never Nothing. Rows that do not wrap to
            ' IfcStructuralLoad are dropped, so a stored list of three rows with one of another
            ' type reads back as two loads. Edits to the returned list are not written back.
            Dim result As New List(Of IfcStructuralLoad)
            Dim rowList As List(Of Row) = GetReferencedRowList(Fields.IFC_SUBSEQUENT_APPLIED_LOADS)
            If rowList IsNot Nothing AndAlso rowList.Count > 0 Then
                For Each row As Row In rowList
                    Dim item As IFC2x3Base = Factory.GetWrapper(row)
                    If Not item Is Nothing AndAlso TypeOf item Is IfcStructuralLoad Then
                        result.Add(DirectCast(item, IfcStructuralLoad))
                    End If
                Next row
            End If
            Return result
        End Get
        Set
            ' Value and each load must not be Nothing. The list order is kept, which matters
            ' because the loads describe the variation along the span in sequence.
            Dim rowList As New List(Of Row)
            For Each v As IfcStructuralLoad In Value
                rowList.Add(v.Row)
            Next v
            SetReferencedRowList(Fields.IFC_SUBSEQUENT_APPLIED_LOADS, rowList)
        End Set
    End Property
#End Region
End Class

''' <summary>Base Type definition for IfcStructuralLoad</summary>
Public MustInherit Class IfcStructuralLoad
    Inherits IFC2x3Base
#Region "Protected constructors"
    ''' <summary>Protected constructor for existing row</summary>
    ''' <param name="row">Data row</param>
    Protected Sub New(row As Row)
        ' The row constructor is protected, so a load is only created through a concrete subclass.
        MyBase.New(row)
    End Sub
    ''' <summary>Protected constructor for subclasses; dummy attribute is not used</summary>
    ''' <param name="dummy">Not used attribute</param>
    Protected Sub New(dummy As Boolean)
        MyBase.New()
    End Sub
#End Region

#Region "Public properties"
    ''' <summary>Name of the load</summary>
    ''' <value>Optional text value</value>
    Public Property Name() As String
        Get
            Return GetStringValue(Fields.IFC_NAME)
        End Get
        Set
            SetStringValueIfChanged(Fields.IFC_NAME, Value)
        End Set
    End Property
#End Region
End Class
End Namespace
