' Exposes rows of a tabular data model as typed IFC4 relationship objects: material association
' and the family of connection relationships. Concrete classes can be built two ways: by wrapping
' an existing Row, or from a Model by calling the Boolean base constructor and then binding to the
' table named by the matching Ifc4Literals constant through SetTable. Reference properties look up
' a referenced row by attribute key, turn it into a wrapper through Factory.GetWrapper, and
' usually discard wrappers of the wrong type. Setters write the argument's Row back under the same
' key. IfcRelationship and IfcRelConnects only forward constructors so that subclasses can reach
' IfcRoot.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel



Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


''' <summary>
''' Links material data to objects; only one reference is mapped here, on top of what
''' IfcRelAssociates provides.
''' </summary>
Public Class IfcRelAssociatesMaterial
    Inherits IfcRelAssociates


#Region "constructors"
    ''' <summary>
    ''' Wraps a row that already exists in a table; nothing is created or copied here.
    ''' </summary>
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Creates a new instance in the given model, bound to the table keyed by
    ''' Ifc4Literals.IfcRelAssociatesMaterial; the other model-based constructors in this file
    ''' follow the same two steps.
    ''' </summary>
    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(Ifc4Literals.IfcRelAssociatesMaterial)
        SetTable(table, False)
    End Sub
#End Region

    ''' <summary>
    ''' Reads the reference stored under the IfcRelAssociates_RelatingMaterial key and returns any
    ''' wrapper the factory produces, with no type filtering, so callers must check the concrete
    ''' type themselves.
    ''' </summary>
    Public Property RelatingMaterial As Ifc4Base
        Get
            Return Factory.GetWrapper(GetReferencedRow(Ifc4Literals.IfcRelAssociates_RelatingMaterial))
        End Get
        Set(value As Ifc4Base)
            ' value.Row is dereferenced, so assigning Nothing raises a NullReferenceException
            ' instead of clearing the reference; the same holds for every reference setter below.
            SetReferencedRow(Ifc4Literals.IfcRelAssociates_RelatingMaterial, value.Row)
        End Set
    End Property
End Class


''' <summary>
''' Abstract layer with no attributes of its own; both constructors are Protected, so only
''' subclasses can create it.
''' </summary>
Public MustInherit Class IfcRelationship
    Inherits IfcRoot

#Region "constructors"
    Protected Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Forwards the Boolean flag to IfcRoot; subclasses pass True from their model-based
    ''' constructors before calling SetTable.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub
#End Region

End Class


''' <summary>
''' Abstract base shared by all the connection relationships in this file; it only forwards both
''' constructor forms.
''' </summary>
Public MustInherit Class IfcRelConnects
    Inherits IfcRelationship

#Region "constructors"
    Protected Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub
#End Region

End Class


''' <summary>
''' Concrete relationship between a relating and a related element, with optional connection
''' geometry; two classes below derive from it.
''' </summary>
Public Class IfcRelConnectsElements
    Inherits IfcRelConnects

#Region "constructors"
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Protected so that IfcRelConnectsPathElements and IfcRelConnectsWithRealizingElements can
    ''' pass True through here before binding to their own tables.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    ''' <summary>
    ''' Binds to the IfcRelConnectsElements table; subclasses skip this constructor and bind to
    ''' their own table.
    ''' </summary>
    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(Ifc4Literals.IfcRelConnectsElements)
        SetTable(table, False)
    End Sub
#End Region

    ''' <summary>
    ''' Returns Nothing both when no row is referenced and when the referenced row wraps to a type
    ''' other than IfcConnectionGeometry, so a mismatched reference never causes a cast failure.
    ''' </summary>
    Public Property ConnectionGeometry As IfcConnectionGeometry
        Get
            Dim wrapper = Factory.GetWrapper(GetReferencedRow(Ifc4Literals.IfcRelConnectsElements_ConnectionGeometry))
            ' The TypeOf test is what keeps the return type honest: a row whose wrapper is, for
            ' example, an IfcPort yields Nothing here rather than an invalid conversion.
            If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcConnectionGeometry Then
                Return wrapper
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcConnectionGeometry)
            SetReferencedRow(Ifc4Literals.IfcRelConnectsElements_ConnectionGeometry, value.Row)
        End Set
    End Property
    ''' <summary>
    ''' Uses the same filtered lookup as ConnectionGeometry, so a reference to something other than
    ''' an IfcElement reads as Nothing.
    ''' </summary>
    Public Property RelatingElement As IfcElement
        Get
            Dim wrapper = Factory.GetWrapper(GetReferencedRow(Ifc4Literals.IfcRelConnectsElements_RelatingElement))
            If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcElement Then
                Return wrapper
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcElement)
            SetReferencedRow(Ifc4Literals.IfcRelConnectsElements_RelatingElement, value.Row)
        End Set
    End Property
    ''' <summary>
    ''' Mirrors RelatingElement but uses the RelatedElement key; the two sides are stored
    ''' independently and are not checked against each other.
    ''' </summary>
    Public Property RelatedElement As IfcElement
        Get
            Dim wrapper = Factory.GetWrapper(GetReferencedRow(Ifc4Literals.IfcRelConnectsElements_RelatedElement))
            If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcElement Then
                Return wrapper
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcElement)
            SetReferencedRow(Ifc4Literals.IfcRelConnectsElements_RelatedElement, value.Row)
        End Set
    End Property

End Class


''' <summary>
''' Adds two connection-type strings on top of the element references it inherits.
''' </summary>
Public Class IfcRelConnectsPathElements
    Inherits IfcRelConnectsElements

#Region "constructors"
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub


    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(Ifc4Literals.IfcRelConnectsPathElements)
        SetTable(table, False)
    End Sub
#End Region

    ''' <summary>
    ''' The connection type is held as a plain string, and no check against a fixed set of values
    ''' happens in this class.
    ''' </summary>
    Public Property RelatedConnectionType As String
        Get
            Return GetStringValue(Ifc4Literals.IfcRelConnectsPathElements_RelatedConnectionType)
        End Get
        Set(value As String)
            SetStringValueIfChanged(Ifc4Literals.IfcRelConnectsPathElements_RelatedConnectionType, value)
        End Set
    End Property
    ''' <summary>
    ''' Stored under its own key, separate from RelatedConnectionType, so either side can be set
    ''' without touching the other.
    ''' </summary>
    Public Property RelatingConnectionType As String
        Get
            Return GetStringValue(Ifc4Literals.IfcRelConnectsPathElements_RelatingConnectionType)
        End Get
        Set(value As String)
            SetStringValueIfChanged(Ifc4Literals.IfcRelConnectsPathElements_RelatingConnectionType, value)
        End Set
    End Property
End Class


''' <summary>
''' Connects two ports, optionally through a realizing element; all three references use the
''' filtered lookup pattern.
''' </summary>
Public Class IfcRelConnectsPorts
    Inherits IfcRelConnects

#Region "constructors"
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub


    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(Ifc4Literals.IfcRelConnectsPorts)
        SetTable(table, False)
    End Sub
#End Region

    ''' <summary>
    ''' A referenced row that wraps to anything other than IfcPort reads as Nothing.
    ''' </summary>
    Public Property RelatingPort As IfcPort
        Get
            Dim wrapper = Factory.GetWrapper(GetReferencedRow(Ifc4Literals.IfcRelConnectsPorts_RelatingPort))
            If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcPort Then
                Return wrapper
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcPort)
            SetReferencedRow(Ifc4Literals.IfcRelConnectsPorts_RelatingPort, value.Row)
        End Set
    End Property
    Public Property RelatedPort As IfcPort
        Get
            Dim wrapper = Factory.GetWrapper(GetReferencedRow(Ifc4Literals.IfcRelConnectsPorts_RelatedPort))
            If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcPort Then
                Return wrapper
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcPort)
            SetReferencedRow(Ifc4Literals.IfcRelConnectsPorts_RelatedPort, value.Row)
        End Set
    End Property
    ''' <summary>
    ''' Optional third party of the connection; it reads as Nothing when unset or when the
    ''' referenced row is not an IfcElement.
    ''' </summary>
    Public Property RealizingElement As IfcElement
        Get
            Dim wrapper = Factory.GetWrapper(GetReferencedRow(Ifc4Literals.IfcRelConnectsPorts_RealizingElement))
            If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcElement Then
                Return wrapper
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcElement)
            SetReferencedRow(Ifc4Literals.IfcRelConnectsPorts_RealizingElement, value.Row)
        End Set
    End Property

End Class


''' <summary>
''' Attaches a port to a distribution element; it derives directly from IfcRelConnects, so no
''' element references are inherited.
''' </summary>
Public Class IfcRelConnectsPortToElement
    Inherits IfcRelConnects

#Region "constructors"
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub


    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(Ifc4Literals.IfcRelConnectsPortToElement)
        SetTable(table, False)
    End Sub
#End Region

    Public Property RelatingPort As IfcPort
        Get
            Dim wrapper = Factory.GetWrapper(GetReferencedRow(Ifc4Literals.IfcRelConnectsPortToElement_RelatingPort))
            If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcPort Then
                Return wrapper
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcPort)
            SetReferencedRow(Ifc4Literals.IfcRelConnectsPortToElement_RelatingPort, value.Row)
        End Set
    End Property
    ''' <summary>
    ''' Narrower than IfcElement: only wrappers that are IfcDistributionElement are returned.
    ''' </summary>
    Public Property RelatedElement As IfcDistributionElement
        Get
            Dim wrapper = Factory.GetWrapper(GetReferencedRow(Ifc4Literals.IfcRelConnectsPortToElement_RelatedElement))
            If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcDistributionElement Then
                Return wrapper
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcDistributionElement)
            SetReferencedRow(Ifc4Literals.IfcRelConnectsPortToElement_RelatedElement, value.Row)
        End Set
    End Property

End Class


''' <summary>
''' Links a structural activity to the element it acts on.
''' </summary>
Public Class IfcRelConnectsStructuralActivity
    Inherits IfcRelConnects


#Region "constructors"
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(Ifc4Literals.IfcRelConnectsStructuralActivity)
        SetTable(table, False)
    End Sub
#End Region

    ''' <summary>
    ''' Unlike RelatedStructuralActivity, this getter returns the factory wrapper unfiltered as
    ''' Ifc4Base, so any wrapped type can appear.
    ''' </summary>
    Public Property RelatingElement As Ifc4Base
        Get
            Return Factory.GetWrapper(GetReferencedRow(Ifc4Literals.IfcRelConnectsStructuralActivity_RelatingElement))
        End Get
        Set(value As Ifc4Base)
            SetReferencedRow(Ifc4Literals.IfcRelConnectsStructuralActivity_RelatingElement, value.Row)
        End Set
    End Property
    Public Property RelatedStructuralActivity As IfcStructuralActivity
        Get
            Dim wrapper = Factory.GetWrapper(GetReferencedRow(Ifc4Literals.IfcRelConnectsStructuralActivity_RelatedStructuralActivity))
            If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcStructuralActivity Then
                Return wrapper
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcStructuralActivity)
            SetReferencedRow(Ifc4Literals.IfcRelConnectsStructuralActivity_RelatedStructuralActivity, value.Row)
        End Set
    End Property

End Class


''' <summary>
''' Describes how a structural member is joined to a structural connection, including conditions,
''' supported length and a local coordinate system.
''' </summary>
Public Class IfcRelConnectsStructuralMember
    Inherits IfcRelConnects

#Region "constructors"
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Lets IfcRelConnectsWithEccentricity build through the Boolean path and then bind to its own
    ''' table.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(Ifc4Literals.IfcRelConnectsStructuralMember)
        SetTable(table, False)
    End Sub
#End Region

    ''' <summary>
    ''' Reads as Nothing unless the referenced row wraps to an IfcStructuralMember.
    ''' </summary>
    Public Property RelatingStructuralMember As IfcStructuralMember
        Get
            Dim wrapper = Factory.GetWrapper(GetReferencedRow(Ifc4Literals.IfcRelConnectsStructuralMember_RelatingStructuralMember))
            If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcStructuralMember Then
                Return wrapper
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcStructuralMember)
            SetReferencedRow(Ifc4Literals.IfcRelConnectsStructuralMember_RelatingStructuralMember, value.Row)
        End Set
    End Property
    Public Property RelatedStructuralConnection As IfcStructuralConnection
        Get
            Dim wrapper = Factory.GetWrapper(GetReferencedRow(Ifc4Literals.IfcRelConnectsStructuralMember_RelatedStructuralConnection))
            If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcStructuralConnection Then
                Return wrapper
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcStructuralConnection)
            SetReferencedRow(Ifc4Literals.IfcRelConnectsStructuralMember_RelatedStructuralConnection, value.Row)
        End Set
    End Property
    ''' <summary>
    ''' The applied and additional conditions are stored under separate keys, and each is filtered
    ''' to its own declared type.
    ''' </summary>
    Public Property AppliedCondition As IfcBoundaryCondition
        Get
            Dim wrapper = Factory.GetWrapper(GetReferencedRow(Ifc4Literals.IfcRelConnectsStructuralMember_AppliedCondition))
            If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcBoundaryCondition Then
                Return wrapper
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcBoundaryCondition)
            SetReferencedRow(Ifc4Literals.IfcRelConnectsStructuralMember_AppliedCondition, value.Row)
        End Set
    End Property
    Public Property AdditionalConditions As IfcStructuralConnectionCondition
        Get
            Dim wrapper = Factory.GetWrapper(GetReferencedRow(Ifc4Literals.IfcRelConnectsStructuralMember_AdditionalConditions))
            If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcStructuralConnectionCondition Then
                Return wrapper
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcStructuralConnectionCondition)
            SetReferencedRow(Ifc4Literals.IfcRelConnectsStructuralMember_AdditionalConditions, value.Row)
        End Set
    End Property
    ''' <summary>
    ''' The value passes straight through GetMeasureValue and SetMeasureValueIfChanged; because it
    ''' is Nullable(Of Double), a missing measure can be represented as Nothing rather than zero.
    ''' </summary>
    Public Property SupportedLength As Nullable(Of Double)
        Get
            Return GetMeasureValue(Ifc4Literals.IfcRelConnectsStructuralMember_SupportedLength)
        End Get
        Set(value As Nullable(Of Double))
            SetMeasureValueIfChanged(Ifc4Literals.IfcRelConnectsStructuralMember_SupportedLength, value)
        End Set
    End Property
    ''' <summary>
    ''' Returns Nothing for any referenced placement that is not an IfcAxis2Placement3D.
    ''' </summary>
    Public Property ConditionCoordinateSystem As IfcAxis2Placement3D
        Get
            Dim wrapper = Factory.GetWrapper(GetReferencedRow(Ifc4Literals.IfcRelConnectsStructuralMember_ConditionCoordinateSystem))
            If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcAxis2Placement3D Then
                Return wrapper
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcAxis2Placement3D)
            SetReferencedRow(Ifc4Literals.IfcRelConnectsStructuralMember_ConditionCoordinateSystem, value.Row)
        End Set
    End Property

End Class


''' <summary>
''' Adds a connection constraint geometry to the inherited structural-member connection.
''' </summary>
Public Class IfcRelConnectsWithEccentricity
    Inherits IfcRelConnectsStructuralMember

#Region "constructors"
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub


    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(Ifc4Literals.IfcRelConnectsWithEccentricity)
        SetTable(table, False)
    End Sub
#End Region

    ''' <summary>
    ''' Typed as IfcConnectionGeometry and filtered the same way as ConnectionGeometry on element
    ''' connections.
    ''' </summary>
    Public Property ConnectionConstraint As IfcConnectionGeometry
        Get
            Dim wrapper = Factory.GetWrapper(GetReferencedRow(Ifc4Literals.IfcRelConnectsWithEccentricity_ConnectionConstraint))
            If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcConnectionGeometry Then
                Return wrapper
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcConnectionGeometry)
            SetReferencedRow(Ifc4Literals.IfcRelConnectsWithEccentricity_ConnectionConstraint, value.Row)
        End Set
    End Property

End Class


''' <summary>
''' Extends an element connection with a list of realizing elements and a free-text connection type.
''' </summary>
Public Class IfcRelConnectsWithRealizingElements
    Inherits IfcRelConnectsElements

#Region "constructors"
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub


    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(Ifc4Literals.IfcRelConnectsWithRealizingElements)
        SetTable(table, False)
    End Sub
#End Region

    ''' <summary>
    ''' The getter builds a new list on every call, so adding to or removing from it does not change
    ''' the model; assign a list back through the setter to persist changes.
    ''' </summary>
    Public Property RealizingElements As List(Of IfcElement)
        Get
            Dim result As New List(Of IfcElement)
            ' A key with no referenced rows may give Nothing or an empty list; both lead to the
            ' empty result below, so callers never receive Nothing.
            Dim rows = GetReferencedRowList(Ifc4Literals.IfcRelConnectsWithRealizingElements_RealizingElements)
            Dim wrapper As Ifc4Base
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                For Each row As Row In rows
                    wrapper = Factory.GetWrapper(row)
                    ' Rows whose wrapper is not an IfcElement are skipped, so the result can be
                    ' shorter than the stored list; for example, three referenced rows with one
                    ' non-element give a list of two.
                    If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcElement Then
                        result.Add(wrapper)
                    End If
                Next
            End If
            Return result
        End Get
        Set(value As List(Of IfcElement))
            ' Each element's Row is copied in order into a fresh list that replaces the stored
            ' list; a Nothing list, or a Nothing item inside it, raises a NullReferenceException
            ' before anything is written.
            Dim rowList As New List(Of Row)
            For Each v In value
                rowList.Add(v.Row)
            Next
            SetReferencedRowList(Ifc4Literals.IfcRelConnectsWithRealizingElements_RealizingElements, rowList)
        End Set
    End Property
    ''' <summary>
    ''' The connection type is a plain string stored and compared through the IfChanged setter,
    ''' independent of the realizing elements list.
    ''' </summary>
    Public Property ConnectionType As String
        Get
            Return GetStringValue(Ifc4Literals.IfcRelConnectsWithRealizingElements_ConnectionType)
        End Get
        Set(value As String)
            SetStringValueIfChanged(Ifc4Literals.IfcRelConnectsWithRealizingElements_ConnectionType, value)
        End Set
    End Property

End Class


End Namespace
