' Wraps rows of a model's tables as typed objects for annotation, application, applied-value and
' approval entities. Each class either wraps an existing Row or, given a Model, binds itself to
' the table that the model returns for a constant key. Properties read and write the row's columns
' through inherited helpers. Text values go through GetStringValue and SetStringValueIfChanged.
' References resolve the stored row to a wrapper through Factory.GetWrapper, and on write they
' store the wrapper's Row. None of the classes declares fields of its own, so all state lives in
' the underlying row and table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

''' <summary>
''' IfcAnnotationSurface IFC4
''' </summary>
Public Class IfcAnnotationSurface
    Inherits IfcGeometricRepresentationItem

    ''' <summary>
    ''' Wraps a row that already exists; the row is handed straight to the base class.
    ''' </summary>
    Public Sub New(Row As Row)
        MyBase.New(Row)
    End Sub

    ''' <summary>
    ''' Builds a wrapper for a new entity. The Boolean base constructor is chosen instead of the Row
    ''' one, then SetTable attaches the table found under CST_IfcAnnotationSurface.
    ''' </summary>
    Public Sub New(Model As Model)
        MyBase.New(True)
        Dim Table As Table
        Table = Model.Tables(CST_IfcAnnotationSurface)
        SetTable(Table, False)
    End Sub

    Public Property Item As IfcGeometricRepresentationItem
        Get
            ' Factory.GetWrapper turns the referenced row into its wrapper, and TryCast yields
            ' Nothing instead of throwing when that wrapper is some other class.
            Return TryCast(Factory.GetWrapper(GetReferencedRow(IFCAS_ITEM)), IfcGeometricRepresentationItem)
        End Get
        Set
            ' Only the row behind the wrapper is stored. A Value of Nothing throws a
            ' NullReferenceException when Value.Row is read, so a reference cannot be cleared this
            ' way.
            SetReferencedRow(IFCAS_ITEM, Value.Row)
        End Set
    End Property

    Public Property TextureCoordinates As IfcTextureCoordinate
        Get
            ' Same lookup as Item; a wrapper that is not an IfcTextureCoordinate comes back as
            ' Nothing.
            Return TryCast(Factory.GetWrapper(GetReferencedRow(IFCAS_TEXTURECOORDINATES)), IfcTextureCoordinate)
        End Get
        Set
            SetReferencedRow(IFCAS_TEXTURECOORDINATES, Value.Row)
        End Set
    End Property

End Class

''' <summary>
''' IfcAnnotationSurfaceOccurrence IFC4
''' </summary>
Public Class IfcAnnotationSurfaceOccurrence
    Inherits IfcAnnotationOccurrence

    Public Sub New(Row As Row)
        MyBase.New(Row)
    End Sub

    ''' <summary>
    ''' Same pattern as the other Model constructors, bound to the table under
    ''' CST_IfcAnnotationSurfaceOccurrence.
    ''' </summary>
    Public Sub New(Model As Model)
        MyBase.New(True)
        Dim Table As Table
        Table = Model.Tables(CST_IfcAnnotationSurfaceOccurrence)
        SetTable(Table, False)
    End Sub

End Class


''' <summary>
''' IfcAnnotationSymbolOccurrence IFC4
''' </summary>
Public Class IfcAnnotationSymbolOccurrence
    Inherits IfcAnnotationOccurrence

    Public Sub New(Row As Row)
        MyBase.New(Row)
    End Sub

    ''' <summary>
    ''' Protected pass-through to the base Boolean constructor. It binds no table, which leaves
    ''' derived classes free to attach their own.
    ''' </summary>
    Protected Sub New(Dummy As Boolean)
        MyBase.New(Dummy)

    End Sub

    Public Sub New(Model As Model)
        MyBase.New(True)
        Dim Table As Table
        Table = Model.Tables(CST_IfcAnnotationSymbolOccurrence)
        SetTable(Table, False)
    End Sub

End Class

''' <summary>
''' IfcAnnotationTextOccurrence IFC4
''' </summary>
Public Class IfcAnnotationTextOccurrence
    Inherits IfcAnnotationOccurrence

    Public Sub New(Row As Row)
        MyBase.New(Row)
    End Sub

    ''' <summary>
    ''' Binds the new wrapper to the table under CST_IfcAnnotationTextOccurrence after the Boolean
    ''' base constructor runs.
    ''' </summary>
    Public Sub New(Model As Model)
        MyBase.New(True)
        Dim Table As Table
        Table = Model.Tables(CST_IfcAnnotationTextOccurrence)
        SetTable(Table, False)
    End Sub

End Class

''' <summary>
''' IfcApplication IFC4
''' </summary>
Public Class IfcApplication
    Inherits Ifc2x3Base

    Public Sub New(Row As Row)
        MyBase.New(Row)
    End Sub

    ''' <summary>
    ''' No base constructor is named here, so Visual Basic implicitly calls the parameterless
    ''' Ifc2x3Base constructor before the table is looked up and set.
    ''' </summary>
    Public Sub New(Model As Model)
        Dim Table As Table
        Table = Model.Tables(CST_IfcApplication)
        SetTable(Table, False)
    End Sub

    Public Property ApplicationDeveloper As IfcOrganization
        Get
            ' A developer row that wraps to anything but IfcOrganization reads back as Nothing.
            Return TryCast(Factory.GetWrapper(GetReferencedRow(IFCAP_APPLICATIONDEVELOPER)), IfcOrganization)
        End Get
        Set
            SetReferencedRow(IFCAP_APPLICATIONDEVELOPER, Value.Row)
        End Set
    End Property

    Public Property Version As String
        Get
            Return GetStringValue(IFCAP_VERSION)
        End Get
        Set
            SetStringValueIfChanged(IFCAP_VERSION, Value)
        End Set
    End Property

    Public Property ApplicationFullName As String
        Get
            Return GetStringValue(IFCAP_APPLICATIONFULLNAME)
        End Get
        Set
            SetStringValueIfChanged(IFCAP_APPLICATIONFULLNAME, Value)
        End Set
    End Property

    Public Property ApplicationIdentifier As String
        Get
            Return GetStringValue(IFCAP_APPLICATIONIDENTIFIER)
        End Get
        Set
            SetStringValueIfChanged(IFCAP_APPLICATIONIDENTIFIER, Value)
        End Set
    End Property


End Class

''' <summary>
''' IfcAppliedValue IFC4
''' </summary>
Public MustInherit Class IfcAppliedValue
    Inherits Ifc2x3Base

    ''' <summary>
    ''' Both constructors are Protected and the class is MustInherit, so instances only arise
    ''' through derived wrappers.
    ''' </summary>
    Protected Sub New(Row As Row)
        MyBase.New(Row)
    End Sub

    ''' <summary>
    ''' The body is empty. The parameterless base constructor runs implicitly, and the Dummy value
    ''' is ignored; no table is attached here.
    ''' </summary>
    Protected Sub New(Dummy As Boolean)
    End Sub

    Public Property Name As String
        Get
            Return GetStringValue(IFCAV_NAME)
        End Get
        Set
            SetStringValueIfChanged(IFCAV_NAME, Value)
        End Set
    End Property

    Public Property Description As String
        Get
            Return GetStringValue(IFCAV_DESCRIPTION)
        End Get
        Set
            SetStringValueIfChanged(IFCAV_DESCRIPTION, Value)
        End Set
    End Property

    Public Property UnitBasis As IfcMeasureWithUnit
        Get
            ' TryCast filters the wrapper, so a unit basis row of another class reads as Nothing.
            Return TryCast(Factory.GetWrapper(GetReferencedRow(IFCAV_UNITBASIS)), IfcMeasureWithUnit)
        End Get
        Set
            SetReferencedRow(IFCAV_UNITBASIS, Value.Row)
        End Set
    End Property

    Public Property ApplicableDate As Ifc2x3Base
        Get
            ' Typed as Ifc2x3Base and returned without a cast, so whatever wrapper the factory
            ' builds comes back as is; callers must test its concrete type.
            Return Factory.GetWrapper(GetReferencedRow(IFCAV_APPLICABLEDATE))
        End Get
        Set
            SetReferencedRow(IFCAV_APPLICABLEDATE, Value.Row)
        End Set
    End Property

    Public Property FixedUntilDate As Ifc2x3Base
        Get
            ' Same as ApplicableDate: the wrapper is returned unfiltered.
            Return Factory.GetWrapper(GetReferencedRow(IFCAV_FIXEDUNTILDATE))
        End Get
        Set
            SetReferencedRow(IFCAV_FIXEDUNTILDATE, Value.Row)
        End Set
    End Property

End Class

''' <summary>
''' IfcAppliedValueRelationship IFC4
''' </summary>
Public Class IfcAppliedValueRelationship
    Inherits Ifc2x3Base

    Public Sub New(Row As Row)
        MyBase.New(Row)
    End Sub

    ''' <summary>
    ''' Relies on the implicit parameterless base constructor, then binds to the table under
    ''' CST_IfcAppliedValueRelationship.
    ''' </summary>
    Public Sub New(Model As Model)
        Dim Table As Table
        Table = Model.Tables(CST_IfcAppliedValueRelationship)
        SetTable(Table, False)
    End Sub

    Public Property ComponentOfTotal As IfcAppliedValue
        Get
            Return TryCast(Factory.GetWrapper(GetReferencedRow(IFCAVRE_COMPONENTOFTOTAL)), IfcAppliedValue)
        End Get
        Set
            SetReferencedRow(IFCAVRE_COMPONENTOFTOTAL, Value.Row)
        End Set
    End Property

    Public Property Components As List(Of IfcAppliedValue)
        Get
            ' A new list is built on every read. Adding to or removing from the returned list does
            ' not change the row; assign the edited list back through the setter.
            Dim IfcAppliedValues As List(Of IfcAppliedValue) = New List(Of IfcAppliedValue)
            Dim Values As List(Of Row)
            Dim X As Ifc2x3Base

            ' A list of Nothing and an empty list both fall through to the empty result, so the
            ' getter never returns Nothing.
            Values = GetReferencedRowList(IFCAVRE_COMPONENTS)
            If Values IsNot Nothing AndAlso Values.Count > 0 Then
                For Each Value As Row In Values
                    X = Factory.GetWrapper(Value)
                    ' Rows whose wrapper is Nothing or not an IfcAppliedValue are skipped. For
                    ' example, with three referenced rows of which one wraps to another class, the
                    ' list holds two items.
                    If X IsNot Nothing AndAlso TypeOf X Is IfcAppliedValue Then
                        IfcAppliedValues.Add(DirectCast(X, IfcAppliedValue))
                    End If
                Next
            End If
            Return IfcAppliedValues
        End Get
        Set
            ' The setter replaces the whole reference list and keeps the given order. A Value of
            ' Nothing throws in For Each, and a Nothing element throws when its Row is read.
            Dim Values As List(Of Row) = New List(Of Row)
            For Each TmpWrapper As IfcAppliedValue In Value
                Values.Add(TmpWrapper.Row)
            Next
            ' The rows are written in one call after the loop, so a failure while collecting them
            ' leaves the stored list untouched.
            SetReferencedRowList(IFCAVRE_COMPONENTS, Values)
        End Set
    End Property

    Public Property ArithmeticOperator As String
        Get
            Return GetStringValue(IFCAVRE_ARITHMETICOPERATOR)
        End Get
        Set
            SetStringValueIfChanged(IFCAVRE_ARITHMETICOPERATOR, Value)
        End Set
    End Property

    Public Property Name As String
        Get
            Return GetStringValue(IFCAVRE_NAME)
        End Get
        Set
            SetStringValueIfChanged(IFCAVRE_NAME, Value)
        End Set
    End Property

    Public Property Description As String
        Get
            Return GetStringValue(IFCAVRE_DESCRIPTION)
        End Get
        Set
            SetStringValueIfChanged(IFCAVRE_DESCRIPTION, Value)
        End Set
    End Property

End Class

''' <summary>
''' IfcApproval IFC4
''' </summary>
Public Class IfcApproval
    Inherits Ifc2x3Base

    Public Sub New(Row As Row)
        MyBase.New(Row)
    End Sub

    ''' <summary>
    ''' Uses the implicit base constructor, then attaches the table under CST_IfcApproval.
    ''' </summary>
    Public Sub New(Model As Model)
        Dim Table As Table
        Table = Model.Tables(CST_IfcApproval)
        SetTable(Table, False)
    End Sub

    Public Property Description As String
        Get
            Return GetStringValue(IFCAPP_DESCRIPTION)
        End Get
        Set
            SetStringValueIfChanged(IFCAPP_DESCRIPTION, Value)
        End Set
    End Property

    Public Property ApprovalDateTime As Ifc2x3Base
        Get
            ' No cast is applied; the approval date may come back as any Ifc2x3Base wrapper, or
            ' whatever the factory returns for a missing row.
            Return Factory.GetWrapper(GetReferencedRow(IFCAPP_APPROVALDATETIME))
        End Get
        Set
            ' The same rule as the other reference setters applies: Value must not be Nothing.
            SetReferencedRow(IFCAPP_APPROVALDATETIME, Value.Row)
        End Set
    End Property

    Public Property ApprovalStatus As String
        Get
            Return GetStringValue(IFCAPP_APPROVALSTATUS)
        End Get
        Set
            SetStringValueIfChanged(IFCAPP_APPROVALSTATUS, Value)
        End Set
    End Property

    Public Property ApprovalLevel As String
        Get
            Return GetStringValue(IFCAPP_APPROVALLEVEL)
        End Get
        Set
            SetStringValueIfChanged(IFCAPP_APPROVALLEVEL, Value)
        End Set
    End Property

    Public Property ApprovalQualifier As String
        Get
            Return GetStringValue(IFCAPP_APPROVALQUALIFIER)
        End Get
        Set
            SetStringValueIfChanged(IFCAPP_APPROVALQUALIFIER, Value)
        End Set
    End Property

    Public Property Name As String
        Get
            Return GetStringValue(IFCAPP_NAME)
        End Get
        Set
            SetStringValueIfChanged(IFCAPP_NAME, Value)
        End Set
    End Property

    Public Property Identifier As String
        Get
            Return GetStringValue(IFCAPP_IDENTIFIER)
        End Get
        Set
            SetStringValueIfChanged(IFCAPP_IDENTIFIER, Value)
        End Set
    End Property

End Class

''' <summary>
''' IfcApprovalActorRelationship IFC4
''' </summary>
Public Class IfcApprovalActorRelationship
    Inherits Ifc2x3Base

    Public Sub New(Row As Row)
        MyBase.New(Row)
    End Sub

    ''' <summary>
    ''' Binds to the table under CST_IfcApprovalActorRelationship after the implicit parameterless
    ''' base constructor.
    ''' </summary>
    Public Sub New(Model As Model)
        Dim Table As Table
        Table = Model.Tables(CST_IfcApprovalActorRelationship)
        SetTable(Table, False)
    End Sub

    Public Property Actor As Ifc2x3Base
        Get
            ' Actor is typed as Ifc2x3Base and returned unfiltered, so a relationship can point at
            ' wrappers of differing classes; check the type before casting.
            Return Factory.GetWrapper(GetReferencedRow(IFCAAR_ACTOR))
        End Get
        Set
            SetReferencedRow(IFCAAR_ACTOR, Value.Row)
        End Set
    End Property

    Public Property Approval As IfcApproval
        Get
            ' TryCast gives Nothing when the referenced row does not wrap to IfcApproval.
            Return TryCast(Factory.GetWrapper(GetReferencedRow(IFCAAR_APPROVAL)), IfcApproval)
        End Get
        Set
            SetReferencedRow(IFCAAR_APPROVAL, Value.Row)
        End Set
    End Property

    Public Property Role As IfcActorRole
        Get
            ' The role reads as Nothing when the wrapper is not an IfcActorRole.
            Return TryCast(Factory.GetWrapper(GetReferencedRow(IFCAAR_ROLE)), IfcActorRole)
        End Get
        Set
            ' Stores the role wrapper's row; passing Nothing throws rather than clearing the role.
            SetReferencedRow(IFCAAR_ROLE, Value.Row)
        End Set
    End Property

End Class

End Namespace
