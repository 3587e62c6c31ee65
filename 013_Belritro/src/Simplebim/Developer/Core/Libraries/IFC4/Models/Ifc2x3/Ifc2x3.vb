' Wraps rows of a DataCube data model as typed objects for a set of IFC 2x3 entities, with one
' class per entity and each class tied to its own table id. A class is built either around an
' existing row or, from a model, by looking up its table id and passing that table to SetTable.
' Getters read a referenced row or row list by field id and hand each row to Factory.GetWrapper,
' keeping only results of the expected type. Setters do the reverse: they unwrap each argument to
' its Row and store it under the same field id. String properties go straight through
' GetStringValue and SetStringValueIfChanged. Classes with subclasses here expose a Protected
' Boolean constructor, so a subclass can chain up without the parent's model constructor running.
Option Explicit On
Option Strict On

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    ''' <summary>
    ''' Links an approval to the properties it covers through two reference fields: a single row for
    ''' the approval and a row list for the properties.
    ''' </summary>
    Public Class IfcApprovalPropertyRelationship
        Inherits Ifc2x3Base

        '***********************************
        '* Constructors
        '***********************************

        Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            ' Wraps a row that already exists; unlike the model overload below, no table id is
            ' looked up.
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' No row is passed in here, so the object is tied to the model only through the table
        ''' fetched with its own table id.
        ''' </summary>
        Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
            MyBase.New()
            Dim table = model.Tables(IfcApprovalPropertyRelationshipTableId)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Each read builds a fresh list, so adding to or removing from the result changes nothing
        ''' stored until the list is assigned back. Rows whose wrapper is Nothing or not an
        ''' IfcProperty are dropped: with three stored rows, one of which wraps to another type, the
        ''' getter returns two items. An absent or empty row list yields an empty list rather than
        ''' Nothing.
        ''' </summary>
        Public Property ApprovedProperties() As List(Of IfcProperty)
            Get
                Dim Ret As New List(Of IfcProperty)
                Dim rows = Me.GetReferencedRowList(IfcApprovalPropertyRelationshipApprovedPropertiesFieldId)
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    For Each row As DataCube.DataModel.Row In rows
                        Dim wrapper = Factory.GetWrapper(row)
                        If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcProperty Then
                            Ret.Add(DirectCast(wrapper, IfcProperty))
                        End If
                    Next
                End If
                Return Ret
            End Get
            Set(value As List(Of IfcProperty))
                ' The stored row list keeps the order of the incoming list. value must not be
                ' Nothing, and no element may be Nothing, because each element's Row is read.
                Dim rows As New List(Of DataCube.DataModel.Row)
                For Each wrapper In value
                    rows.Add(wrapper.Row)
                Next
                Me.SetReferencedRowList(IfcApprovalPropertyRelationshipApprovedPropertiesFieldId, rows)
            End Set
        End Property

        ''' <summary>
        ''' The getter yields Nothing both when no approval row is referenced and when the
        ''' referenced row wraps to a different type, so the result alone cannot tell those cases
        ''' apart.
        ''' </summary>
        Public Property Approval() As IfcApproval
            Get
                Dim ret As IfcApproval = Nothing
                Dim wrapper = Factory.GetWrapper(Me.GetReferencedRow(IfcApprovalPropertyRelationshipApprovalFieldId))
                If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcApproval Then
                    ret = DirectCast(wrapper, IfcApproval)
                End If
                Return ret
            End Get
            Set(value As IfcApproval)
                ' value must not be Nothing, because its Row is read before SetReferencedRow runs.
                Me.SetReferencedRow(IfcApprovalPropertyRelationshipApprovalFieldId, value.Row)
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Relates two approvals through two separate reference fields of the same type, so assigning
    ''' through the wrong setter reverses the direction of the relation.
    ''' </summary>
    Public Class IfcApprovalRelationship
        Inherits Ifc2x3Base

        '***********************************
        '* Constructors
        '***********************************

        Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
            MyBase.New()
            Dim table = model.Tables(IfcApprovalRelationshipTableId)
            SetTable(table, False)
        End Sub

        Public Property RelatedApproval() As IfcApproval
            Get
                Dim ret As IfcApproval = Nothing
                Dim wrapper = Factory.GetWrapper(Me.GetReferencedRow(IfcApprovalRelationshipRelatedApprovalFieldId))
                If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcApproval Then
                    ret = DirectCast(wrapper, IfcApproval)
                End If
                Return ret
            End Get
            Set(value As IfcApproval)
                Me.SetReferencedRow(IfcApprovalRelationshipRelatedApprovalFieldId, value.Row)
            End Set
        End Property

        Public Property RelatingApproval() As IfcApproval
            Get
                Dim ret As IfcApproval = Nothing
                Dim wrapper = Factory.GetWrapper(Me.GetReferencedRow(IfcApprovalRelationshipRelatingApprovalFieldId))
                If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcApproval Then
                    ret = DirectCast(wrapper, IfcApproval)
                End If
                Return ret
            End Get
            Set(value As IfcApproval)
                Me.SetReferencedRow(IfcApprovalRelationshipRelatingApprovalFieldId, value.Row)
            End Set
        End Property

        ''' <summary>
        ''' Name and Description are plain strings read and written directly by field id, with no
        ''' wrapper lookup.
        ''' </summary>
        Public Property Description() As String
            Get
                Return Me.GetStringValue(IfcApprovalRelationshipDescriptionFieldId)
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged(IfcApprovalRelationshipDescriptionFieldId, value)
            End Set
        End Property

        Public Property Name() As String
            Get
                Return Me.GetStringValue(IfcApprovalRelationshipNameFieldId)
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged(IfcApprovalRelationshipNameFieldId, value)
            End Set
        End Property

    End Class

    Public Class IfcArbitraryClosedProfileDef
        Inherits IfcProfileDef

        '***********************************
        '* Constructors
        '***********************************

        Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Lets subclasses chain through this class without running the model overload, which would
        ''' look up and attach this class's own table; dummy is only passed on.
        ''' </summary>
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
            ' The parent's Boolean overload is called rather than a model overload, and then this
            ' class's own table is attached.
            MyBase.New(True)
            Dim table = model.Tables(IfcArbitraryClosedProfileDefTableId)
            SetTable(table, False)
        End Sub

        Public Property OuterCurve() As IfcCurve
            Get
                Dim ret As IfcCurve = Nothing
                ' TypeOf ... Is also matches derived types, so the returned object may be a more
                ' specific curve class than IfcCurve.
                Dim wrapper = Factory.GetWrapper(Me.GetReferencedRow(IfcArbitraryClosedProfileDefOuterCurveFieldId))
                If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcCurve Then
                    ret = DirectCast(wrapper, IfcCurve)
                End If
                Return ret
            End Get
            Set(value As IfcCurve)
                Me.SetReferencedRow(IfcArbitraryClosedProfileDefOuterCurveFieldId, value.Row)
            End Set
        End Property

    End Class

    Public Class IfcArbitraryOpenProfileDef
        Inherits IfcProfileDef

        '***********************************
        '* Constructors
        '***********************************

        Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
            MyBase.New(True)
            Dim table = model.Tables(IfcArbitraryOpenProfileDefTableId)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' This property is typed as IfcBoundedCurve, so a referenced row that wraps to a curve
        ''' outside that branch is reported as Nothing.
        ''' </summary>
        Public Property Curve() As IfcBoundedCurve
            Get
                Dim ret As IfcBoundedCurve = Nothing
                Dim wrapper = Factory.GetWrapper(Me.GetReferencedRow(IfcArbitraryOpenProfileDefCurveFieldId))
                If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcBoundedCurve Then
                    ret = DirectCast(wrapper, IfcBoundedCurve)
                End If
                Return ret
            End Get
            Set(value As IfcBoundedCurve)
                ' value must not be Nothing, since its Row is read before the reference is stored.
                Me.SetReferencedRow(IfcArbitraryOpenProfileDefCurveFieldId, value.Row)
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Extends the closed profile with a list of inner curves; OuterCurve comes from the parent and
    ''' is stored in a separate field from InnerCurves.
    ''' </summary>
    Public Class IfcArbitraryProfileDefWithVoids
        Inherits IfcArbitraryClosedProfileDef

        '***********************************
        '* Constructors
        '***********************************

        Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
            ' Goes through the parent's Protected Boolean constructor rather than its model
            ' constructor, which would first attach the IfcArbitraryClosedProfileDef table; only
            ' IfcArbitraryProfileDefWithVoidsTableId then reaches SetTable.
            MyBase.New(True)
            Dim table = model.Tables(IfcArbitraryProfileDefWithVoidsTableId)
            SetTable(table, False)
        End Sub

        Public Property InnerCurves() As List(Of IfcCurve)
            Get
                Dim Ret As New List(Of IfcCurve)
                ' Stored rows A, B and C, where B wraps to something other than an IfcCurve, give
                ' a list of the wrappers for A and C, in that order.
                Dim rows = Me.GetReferencedRowList(IfcArbitraryProfileDefWithVoidsInnerCurvesFieldId)
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    For Each row As DataCube.DataModel.Row In rows
                        Dim wrapper = Factory.GetWrapper(row)
                        If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcCurve Then
                            Ret.Add(DirectCast(wrapper, IfcCurve))
                        End If
                    Next
                End If
                Return Ret
            End Get
            Set(value As List(Of IfcCurve))
                Dim rows As New List(Of DataCube.DataModel.Row)
                ' The whole list is handed over at once, so adding one curve means reading
                ' InnerCurves, appending to it and assigning the result back.
                For Each wrapper In value
                    rows.Add(wrapper.Row)
                Next
                Me.SetReferencedRowList(IfcArbitraryProfileDefWithVoidsInnerCurvesFieldId, rows)
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Holds one string field plus references to cost values, a person, a calendar date and two
    ''' untyped parties, each under its own field id.
    ''' </summary>
    Public Class IfcAsset
        Inherits IfcGroup

        '***********************************
        '* Constructors
        '***********************************

        Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
            ' The parent is built through its Boolean constructor, and then the IfcAsset table is
            ' attached.
            MyBase.New(True)
            Dim table = model.Tables(IfcAssetTableId)
            SetTable(table, False)
        End Sub

        Public Property AssetID() As String
            Get
                Return Me.GetStringValue(IfcAssetAssetIDFieldId)
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged(IfcAssetAssetIDFieldId, value)
            End Set
        End Property

        ''' <summary>
        ''' OriginalValue, CurrentValue, TotalReplacementCost and DepreciatedValue all hold
        ''' IfcCostValue rows, each under a different field id, so setting one leaves the others as
        ''' they were.
        ''' </summary>
        Public Property OriginalValue() As IfcCostValue
            Get
                Dim ret As IfcCostValue = Nothing
                Dim wrapper = Factory.GetWrapper(Me.GetReferencedRow(IfcAssetOriginalValueFieldId))
                If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcCostValue Then
                    ret = DirectCast(wrapper, IfcCostValue)
                End If
                Return ret
            End Get
            Set(value As IfcCostValue)
                Me.SetReferencedRow(IfcAssetOriginalValueFieldId, value.Row)
            End Set
        End Property

        Public Property CurrentValue() As IfcCostValue
            Get
                Dim ret As IfcCostValue = Nothing
                Dim wrapper = Factory.GetWrapper(Me.GetReferencedRow(IfcAssetCurrentValueFieldId))
                If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcCostValue Then
                    ret = DirectCast(wrapper, IfcCostValue)
                End If
                Return ret
            End Get
            Set(value As IfcCostValue)
                Me.SetReferencedRow(IfcAssetCurrentValueFieldId, value.Row)
            End Set
        End Property

        Public Property TotalReplacementCost() As IfcCostValue
            Get
                Dim ret As IfcCostValue = Nothing
                Dim wrapper = Factory.GetWrapper(Me.GetReferencedRow(IfcAssetTotalReplacementCostFieldId))
                If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcCostValue Then
                    ret = DirectCast(wrapper, IfcCostValue)
                End If
                Return ret
            End Get
            Set(value As IfcCostValue)
                Me.SetReferencedRow(IfcAssetTotalReplacementCostFieldId, value.Row)
            End Set
        End Property

        ''' <summary>
        ''' Unlike the other references, this getter does no type check and returns whatever
        ''' Factory.GetWrapper produces, so callers must test the concrete type themselves. The
        ''' setter likewise accepts any Ifc2x3Base.
        ''' </summary>
        Public Property Owner() As Ifc2x3Base
            Get
                Return Factory.GetWrapper(Me.GetReferencedRow(IfcAssetOwnerFieldId))
            End Get
            Set(value As Ifc2x3Base)
                Me.SetReferencedRow(IfcAssetOwnerFieldId, value.Row)
            End Set
        End Property

        ''' <summary>
        ''' Follows the same untyped pattern as Owner, under its own field id.
        ''' </summary>
        Public Property User() As Ifc2x3Base
            Get
                Return Factory.GetWrapper(Me.GetReferencedRow(IfcAssetUserFieldId))
            End Get
            Set(value As Ifc2x3Base)
                Me.SetReferencedRow(IfcAssetUserFieldId, value.Row)
            End Set
        End Property

        ''' <summary>
        ''' A referenced row that does not wrap to an IfcPerson reads back as Nothing.
        ''' </summary>
        Public Property ResponsiblePerson() As IfcPerson
            Get
                Dim ret As IfcPerson = Nothing
                Dim wrapper = Factory.GetWrapper(Me.GetReferencedRow(IfcAssetResponsiblePersonFieldId))
                If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcPerson Then
                    ret = DirectCast(wrapper, IfcPerson)
                End If
                Return ret
            End Get
            Set(value As IfcPerson)
                Me.SetReferencedRow(IfcAssetResponsiblePersonFieldId, value.Row)
            End Set
        End Property

        ''' <summary>
        ''' The date is kept as a reference to an IfcCalendarDate row, not as a plain Date value, so
        ''' assignment needs a wrapper whose Row can be read.
        ''' </summary>
        Public Property IncorporationDate() As IfcCalendarDate
            Get
                Dim ret As IfcCalendarDate = Nothing
                Dim wrapper = Factory.GetWrapper(Me.GetReferencedRow(IfcAssetIncorporationDateFieldId))
                If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcCalendarDate Then
                    ret = DirectCast(wrapper, IfcCalendarDate)
                End If
                Return ret
            End Get
            Set(value As IfcCalendarDate)
                Me.SetReferencedRow(IfcAssetIncorporationDateFieldId, value.Row)
            End Set
        End Property

        Public Property DepreciatedValue() As IfcCostValue
            Get
                Dim ret As IfcCostValue = Nothing
                Dim wrapper = Factory.GetWrapper(Me.GetReferencedRow(IfcAssetDepreciatedValueFieldId))
                If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcCostValue Then
                    ret = DirectCast(wrapper, IfcCostValue)
                End If
                Return ret
            End Get
            Set(value As IfcCostValue)
                Me.SetReferencedRow(IfcAssetDepreciatedValueFieldId, value.Row)
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Adds no properties of its own; it differs from its parent only in the table its model
    ''' constructor attaches, and all values come through inherited members.
    ''' </summary>
    Public Class IfcAsymmetricIShapeProfileDef
        Inherits IfcIShapeProfileDef

        '***********************************
        '* Constructors
        '***********************************

        Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
            MyBase.New(True)
            Dim table = model.Tables(IfcAsymmetricIShapeProfileDefTableId)
            SetTable(table, False)
        End Sub

    End Class

    ''' <summary>
    ''' Adds an Axis reference to what IfcPlacement provides.
    ''' </summary>
    Public Class IfcAxis1Placement
        Inherits IfcPlacement

        '***********************************
        '* Constructors
        '***********************************

        Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
            ' As with the other derived classes, the parent is built through its Boolean
            ' constructor and the table is attached here.
            MyBase.New(True)
            Dim table = model.Tables(IfcAxis1PlacementTableId)
            SetTable(table, False)
        End Sub

        Public Property Axis() As IfcDirection
            Get
                Dim ret As IfcDirection = Nothing
                ' The getter returns Nothing when the referenced row is absent or does not wrap to
                ' an IfcDirection, so callers must handle a missing axis.
                Dim wrapper = Factory.GetWrapper(Me.GetReferencedRow(IfcAxis1PlacementAxisFieldId))
                If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcDirection Then
                    ret = DirectCast(wrapper, IfcDirection)
                End If
                Return ret
            End Get
            Set(value As IfcDirection)
                Me.SetReferencedRow(IfcAxis1PlacementAxisFieldId, value.Row)
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Adds a RefDirection reference to what IfcPlacement provides and, like IfcAxis1Placement, is
    ''' bound to its own table.
    ''' </summary>
    Public Class IfcAxis2Placement2D
        Inherits IfcPlacement

        '***********************************
        '* Constructors
        '***********************************

        Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
            MyBase.New(True)
            Dim table = model.Tables(IfcAxis2Placement2DTableId)
            SetTable(table, False)
        End Sub

        Public Property RefDirection() As IfcDirection
            Get
                Dim ret As IfcDirection = Nothing
                ' Uses the same lookup-and-filter pattern as Axis above: only an IfcDirection
                ' wrapper, or one derived from it, is returned.
                Dim wrapper = Factory.GetWrapper(Me.GetReferencedRow(IfcAxis2Placement2DRefDirectionFieldId))
                If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcDirection Then
                    ret = DirectCast(wrapper, IfcDirection)
                End If
                Return ret
            End Get
            Set(value As IfcDirection)
                ' value must not be Nothing, because its Row is read before the reference is
                ' stored.
                Me.SetReferencedRow(IfcAxis2Placement2DRefDirectionFieldId, value.Row)
            End Set
        End Property

    End Class

End Namespace
