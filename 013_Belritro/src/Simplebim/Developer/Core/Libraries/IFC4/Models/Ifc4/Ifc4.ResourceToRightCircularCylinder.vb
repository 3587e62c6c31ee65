' Wraps rows of the underlying data model as typed IFC4 objects for resource relationships,
' resource timing, revolved swept solids and right circular cones and cylinders. Each concrete
' class can be built in two ways: around an existing DataModel.Row, or from a Model, where it
' first runs a flag-only base constructor and then binds itself with SetTable to a table fetched
' from model.Tables. Every property reads and writes through inherited helpers, keyed by a value
' looked up in section4Dict, and each getter and setter pair shares one key. Reference properties
' turn rows into wrappers with Factory.GetWrapper and turn wrappers back into rows through their
' Row, while list properties copy into new lists in both directions.
#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

#End Region

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

''' <summary>
''' IfcResourceLevelRelationship
''' </summary>
Public MustInherit Class IfcResourceLevelRelationship
    Inherits Ifc4Base


    ''' <summary>
    ''' Protected in a MustInherit class, so only subclasses reach it; both relationship classes
    ''' further down pass their existing rows up through this constructor.
    ''' </summary>
    Protected Sub New(row As DataModel.Row)

        MyBase.New(row)

    End Sub

    ''' <summary>
    ''' The Boolean is never read and only gives subclasses a separate overload; both relationship
    ''' classes call it with True and then bind their own table themselves.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)

        MyBase.New()

    End Sub

#Region "Ifc Resource Level Relationship Objects"

    ''' <summary>
    ''' Gets or sets the Name.
    ''' </summary>
    Public Property Name As String

        Get
            ' Name and Description are inherited by both relationship classes below, so changing a
            ' key here changes what both of them read and write.
            Return GetStringValue(section4Dict(58262))
        End Get

        Set(value As String)
            ' Getter and setter must use the same key, or a value written here would not be the
            ' one read back.
            SetStringValueIfChanged(section4Dict(58262), value)
        End Set

    End Property

    ''' <summary>
    ''' Gets or sets the Description.
    ''' </summary>
    Public Property Description As String

        Get
            Return GetStringValue(section4Dict(21506))
        End Get

        Set(value As String)
            SetStringValueIfChanged(section4Dict(21506), value)
        End Set

    End Property

#End Region

End Class


''' <summary>
''' IfcResourceTime
''' </summary>
Public Class IfcResourceTime
    Inherits IfcSchedulingTime


    Public Sub New(row As DataModel.Row)

        MyBase.New(row)

    End Sub

    ''' <summary>
    ''' With no access modifier, this constructor is Public in VB. It runs the base flag constructor
    ''' first and only then binds the new object to its table.
    ''' </summary>
    Sub New(ByVal model As DataModel.Model)

        MyBase.New(True)


        ' The table is fetched through section4Dict with this class's own key, and each class in
        ' this file passes a different key.
        Dim table = model.Tables(section4Dict(468718))

        ' Binding the table is the one step in this constructor that is specific to the class; the
        ' base call before it does not choose a table.
        SetTable(table, False)

    End Sub

#Region "Ifc Resource Time Objects"

    ''' <summary>
    ''' Gets or sets the ScheduleWork.
    ''' </summary>
    Public Property ScheduleWork As String

        Get
            Return GetStringValue(section4Dict(109072))
        End Get

        Set(value As String)
            SetStringValueIfChanged(section4Dict(109072), value)
        End Set

    End Property

    ''' <summary>
    ''' Gets or sets the ScheduleUsage.
    ''' </summary>
    Public Property ScheduleUsage As Double?

        Get
            ' Usage and completion values are Double? and go through GetDoubleValue, while the
            ' geometry classes below use GetMeasureValue; keep the matching helper pair when
            ' adding properties.
            Return GetDoubleValue(section4Dict(109000))
        End Get

        Set(value As Double?)
            SetDoubleValueIfChanged(section4Dict(109000), value)
        End Set

    End Property

    ''' <summary>
    ''' Gets or sets the ScheduleStart.
    ''' </summary>
    Public Property ScheduleStart As String

        Get
            Return GetStringValue(section4Dict(108864))
        End Get

        Set(value As String)
            SetStringValueIfChanged(section4Dict(108864), value)
        End Set

    End Property

    ''' <summary>
    ''' Gets or sets the ScheduleFinish.
    ''' </summary>
    Public Property ScheduleFinish As String

        Get
            Return GetStringValue(section4Dict(108724))
        End Get

        Set(value As String)
            SetStringValueIfChanged(section4Dict(108724), value)
        End Set

    End Property

    ''' <summary>
    ''' Gets or sets the ScheduleContour.
    ''' </summary>
    Public Property ScheduleContour As String
        Get
            Return GetStringValue(section4Dict(108514))
        End Get
        Set(value As String)
            SetStringValueIfChanged(section4Dict(108514), value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the LevelingDelay.
    ''' </summary>
    Public Property LevelingDelay As String
        Get
            Return GetStringValue(section4Dict(47222))
        End Get
        Set(value As String)
            SetStringValueIfChanged(section4Dict(47222), value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the IsOverAllocated.
    ''' </summary>
    Public Property IsOverAllocated As Boolean?
        Get
            ' Boolean? gives three states: True, False and Nothing.
            Return GetBooleanValue(section4Dict(43782))
        End Get
        Set(value As Boolean?)
            SetBooleanValueIfChanged(section4Dict(43782), value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the StatusTime.
    ''' </summary>
    Public Property StatusTime As String
        Get
            Return GetStringValue(section4Dict(115084))
        End Get
        Set(value As String)
            SetStringValueIfChanged(section4Dict(115084), value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the ActualWork.
    ''' </summary>
    Public Property ActualWork As String

        Get
            ' The Actual and Remaining groups follow the same string and Double? pattern as the
            ' Schedule group, each with its own key.
            Return GetStringValue(section4Dict(906))
        End Get

        Set(value As String)
            SetStringValueIfChanged(section4Dict(906), value)
        End Set

    End Property

    ''' <summary>
    ''' Gets or sets the ActualUsage.
    ''' </summary>
    Public Property ActualUsage As Double?

        Get
            Return GetDoubleValue(section4Dict(838))
        End Get

        Set(value As Double?)
            SetDoubleValueIfChanged(section4Dict(838), value)
        End Set

    End Property

    ''' <summary>
    ''' Gets or sets the ActualStart.
    ''' </summary>
    Public Property ActualStart As String

        Get
            Return GetStringValue(section4Dict(710))
        End Get

        Set(value As String)
            SetStringValueIfChanged(section4Dict(710), value)
        End Set

    End Property

    ''' <summary>
    ''' Gets or sets the ActualFinish.
    ''' </summary>
    Public Property ActualFinish As String

        Get
            Return GetStringValue(section4Dict(578))
        End Get

        Set(value As String)
            SetStringValueIfChanged(section4Dict(578), value)
        End Set

    End Property

    ''' <summary>
    ''' Gets or sets the RemainingWork.
    ''' </summary>
    Public Property RemainingWork As String
        Get
            Return GetStringValue(section4Dict(104396))
        End Get
        Set(value As String)
            SetStringValueIfChanged(section4Dict(104396), value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the RemainingUsage.
    ''' </summary>
    Public Property RemainingUsage As Double?
        Get
            Return GetDoubleValue(section4Dict(104322))
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged(section4Dict(104322), value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Completion.
    ''' </summary>
    Public Property Completion As Double?

        Get
            Return GetDoubleValue(section4Dict(10258))
        End Get

        Set(value As Double?)
            SetDoubleValueIfChanged(section4Dict(10258), value)
        End Set

    End Property

#End Region

End Class


''' <summary>
''' IfcRevolvedAreaSolid
''' </summary>
Public Class IfcRevolvedAreaSolid
    Inherits IfcSweptAreaSolid


    Public Sub New(row As DataModel.Row)

        MyBase.New(row)

    End Sub

    ''' <summary>
    ''' Passing the flag on lets IfcRevolvedAreaSolidTapered reach IfcSweptAreaSolid without this
    ''' class binding its table, so the tapered class can bind its own table. Cone and cylinder have
    ''' no such constructor, since nothing shown here derives from them.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)

        MyBase.New(dummy)

    End Sub

    Sub New(ByVal model As DataModel.Model)

        MyBase.New(True)


        Dim table = model.Tables(section4Dict(471136))

        SetTable(table, False)

    End Sub

#Region "Ifc Revolved Area Solid Objects"

    ''' <summary>
    ''' Gets or sets the Axis.
    ''' </summary>
    Public Property Axis As IfcAxis1Placement

        Get
            ' TryCast returns Nothing instead of throwing when the wrapper for the referenced row
            ' is not an IfcAxis1Placement.
            Return TryCast(Factory.GetWrapper(GetReferencedRow(section4Dict(3754))), IfcAxis1Placement)
        End Get

        Set(value As IfcAxis1Placement)
            ' value.Row is read directly, so the caller must pass an object; Nothing throws before
            ' SetReferencedRow runs.
            SetReferencedRow(section4Dict(3754), value.Row)
        End Set

    End Property

    ''' <summary>
    ''' Gets or sets the Angle.
    ''' </summary>
    Public Property Angle As Double?

        Get
            ' Angle uses the measure helpers rather than the plain double helpers used by
            ' IfcResourceTime.
            Return GetMeasureValue(section4Dict(1600))
        End Get

        Set(value As Double?)
            SetMeasureValueIfChanged(section4Dict(1600), value)
        End Set

    End Property

#End Region

End Class


''' <summary>
''' IfcRevolvedAreaSolidTapered
''' </summary>
Public Class IfcRevolvedAreaSolidTapered
    Inherits IfcRevolvedAreaSolid


    Public Sub New(row As DataModel.Row)

        MyBase.New(row)

    End Sub

    Sub New(ByVal model As DataModel.Model)

        MyBase.New(True)


        ' Uses a different key from the parent's model constructor, so a tapered solid is stored
        ' in its own table while still inheriting Axis and Angle.
        Dim table = model.Tables(section4Dict(471190))

        SetTable(table, False)

    End Sub

#Region "Ifc Revolved Area Solid Tapered Objects"

    ''' <summary>
    ''' Gets or sets the EndSweptArea.
    ''' </summary>
    Public Property EndSweptArea As IfcProfileDef

        Get
            ' Gives Nothing when the referenced row does not wrap as an IfcProfileDef.
            Return TryCast(Factory.GetWrapper(GetReferencedRow(section4Dict(28454))), IfcProfileDef)
        End Get

        Set(value As IfcProfileDef)
            ' As with Axis, Nothing cannot be passed, because its Row is read before the write.
            SetReferencedRow(section4Dict(28454), value.Row)
        End Set

    End Property

#End Region

End Class


''' <summary>
''' IfcRightCircularCone
''' </summary>
Public Class IfcRightCircularCone
    Inherits IfcCsgPrimitive3D


    Public Sub New(row As DataModel.Row)

        MyBase.New(row)

    End Sub

    Sub New(ByVal model As DataModel.Model)

        MyBase.New(True)


        Dim table = model.Tables(section4Dict(471258))

        SetTable(table, False)

    End Sub

#Region "Ifc Right Circular Cone Objects"

    ''' <summary>
    ''' Gets or sets the Height.
    ''' </summary>
    Public Property Height As Double?

        Get
            ' Cone and cylinder each have a Height with a different key, so copying a property
            ' between classes means changing its key as well.
            Return GetMeasureValue(section4Dict(39730))
        End Get

        Set(value As Double?)
            SetMeasureValueIfChanged(section4Dict(39730), value)
        End Set

    End Property

    ''' <summary>
    ''' Gets or sets the BottomRadius.
    ''' </summary>
    Public Property BottomRadius As Double?

        Get
            Return GetMeasureValue(section4Dict(7534))
        End Get

        Set(value As Double?)
            SetMeasureValueIfChanged(section4Dict(7534), value)
        End Set

    End Property

#End Region

End Class


''' <summary>
''' IfcRightCircularCylinder
''' </summary>
Public Class IfcRightCircularCylinder
    Inherits IfcCsgPrimitive3D


    Public Sub New(row As DataModel.Row)

        MyBase.New(row)

    End Sub

    Sub New(ByVal model As DataModel.Model)

        MyBase.New(True)


        Dim table = model.Tables(section4Dict(471312))

        SetTable(table, False)

    End Sub

#Region "Ifc Right Circular Cylinder Objects"

    ''' <summary>
    ''' Gets or sets the Height.
    ''' </summary>
    Public Property Height As Double?

        Get
            ' Keyed separately from the cone's Height even though the name and type match.
            Return GetMeasureValue(section4Dict(39798))
        End Get

        Set(value As Double?)
            SetMeasureValueIfChanged(section4Dict(39798), value)
        End Set

    End Property

    ''' <summary>
    ''' Gets or sets the Radius.
    ''' </summary>
    Public Property Radius As Double?

        Get
            Return GetMeasureValue(section4Dict(92552))
        End Get

        Set(value As Double?)
            SetMeasureValueIfChanged(section4Dict(92552), value)
        End Set

    End Property

#End Region

End Class

''' <summary>
''' IfcResourceConstraintRelationship
''' </summary>
Public Class IfcResourceConstraintRelationship
    Inherits IfcResourceLevelRelationship


    Public Sub New(row As DataModel.Row)

        MyBase.New(row)

    End Sub

    ''' <summary>
    ''' Declared Public explicitly; it calls the base class's flag constructor and then binds this
    ''' class's table.
    ''' </summary>
    Public Sub New(ByVal model As DataModel.Model)

        MyBase.New(True)


        Dim table = model.Tables(section4Dict(468190))

        SetTable(table, False)

    End Sub

#Region "Ifc Resource Constraint Relationship Constraint Objects"

    ''' <summary>
    ''' Gets or sets the RelatingConstraint.
    ''' </summary>
    Public Property RelatingConstraint As IfcConstraint

        Get
            Return TryCast(Factory.GetWrapper(GetReferencedRow(section4Dict(100544))), IfcConstraint)
        End Get

        Set(value As IfcConstraint)
            SetReferencedRow(section4Dict(100544), value.Row)
        End Set

    End Property

    ''' <summary>
    ''' Gets or sets the RelatedResourceObjects.
    ''' </summary>
    Public Property RelatedResourceObjects As List(Of Ifc4Base)
        Get

            ' A new list is built on every read, so adding to or removing from the returned list
            ' leaves the model unchanged; assign the property to store a change.
            Dim resultList As New List(Of Ifc4Base)

            Dim refList As List(Of DataModel.Row) = GetReferencedRowList(section4Dict(99064))

            ' A Nothing or empty reference list returns an empty list, never Nothing.
            If refList IsNot Nothing AndAlso refList.Count > 0 Then

                For Each row As DataCube.DataModel.Row In refList

                    Dim wrapped = Factory.GetWrapper(row)

                    ' Rows whose wrapper is missing or not an Ifc4Base are dropped, so the result
                    ' can be shorter than the stored list.
                    If wrapped IsNot Nothing AndAlso TypeOf wrapped Is Ifc4Base Then
                        resultList.Add(wrapped)
                    End If

                Next

            End If

            Return resultList

        End Get

        Set(value As List(Of Ifc4Base))

            ' Rows are collected in the order given and written in one call that replaces the
            ' whole list. A Nothing list or a Nothing element throws while the rows are being
            ' collected.
            Dim refList As New List(Of DataModel.Row)

            For Each ifcObject In value

                refList.Add(ifcObject.Row)

            Next

            SetReferencedRowList(section4Dict(99064), refList)

        End Set

    End Property

#End Region

End Class


''' <summary>
''' IfcResourceApprovalRelationship
''' </summary>
Public Class IfcResourceApprovalRelationship
    Inherits IfcResourceLevelRelationship


    Public Sub New(row As DataModel.Row)

        MyBase.New(row)

    End Sub

    Public Sub New(ByVal model As DataModel.Model)

        MyBase.New(True)


        Dim table = model.Tables(section4Dict(468006))

        SetTable(table, False)

    End Sub

#Region "Ifc Resource Approval Relationship Objects"

    ''' <summary>
    ''' Gets or sets the RelatedResourceObjects.
    ''' </summary>
    Public Property RelatedResourceObjects As List(Of Ifc4Base)
        Get

            ' Same copy-on-read pattern as RelatedResourceObjects in the constraint relationship,
            ' but with its own key.
            Dim resultList As New List(Of Ifc4Base)

            Dim refList As List(Of DataModel.Row) = GetReferencedRowList(section4Dict(98942))

            If refList IsNot Nothing AndAlso refList.Count > 0 Then

                For Each row As DataCube.DataModel.Row In refList

                    Dim wrapped = Factory.GetWrapper(row)

                    ' Skips rows that do not wrap as Ifc4Base, so the count may differ from the
                    ' stored reference count.
                    If wrapped IsNot Nothing AndAlso TypeOf wrapped Is Ifc4Base Then
                        resultList.Add(wrapped)
                    End If

                Next

            End If

            Return resultList

        End Get

        Set(value As List(Of Ifc4Base))

            ' Replaces the stored list as a whole; the order of the given list is kept.
            Dim refList As New List(Of DataModel.Row)

            For Each ifcObject In value

                refList.Add(ifcObject.Row)

            Next

            SetReferencedRowList(section4Dict(98942), refList)

        End Set

    End Property

    ''' <summary>
    ''' Gets or sets the RelatingApproval.
    ''' </summary>
    Public Property RelatingApproval As IfcApproval

        Get
            ' Gives Nothing when the referenced row's wrapper is not an IfcApproval.
            Return TryCast(Factory.GetWrapper(GetReferencedRow(section4Dict(99890))), IfcApproval)
        End Get

        Set(value As IfcApproval)
            ' Requires a non-Nothing value, because its Row is read before SetReferencedRow runs.
            SetReferencedRow(section4Dict(99890), value.Row)
        End Set

    End Property

#End Region

End Class

End Namespace
