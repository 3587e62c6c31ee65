' Wraps rows of a data-cube model as typed IFC4 entity objects, one class per entity, and each
' class reads and writes its attributes by column name through helpers inherited from Ifc4Base. A
' wrapper is built either around an existing Row or from a Model. In the Model case, the base
' chain is first set up through the Boolean constructor, and then the class binds to the model
' table that carries its own entity name. Scalar attributes go through string and Boolean get/set
' helpers, and references go through referenced-row helpers. Factory.GetWrapper turns each stored
' Row back into a wrapper object. List-valued references are rebuilt as a new list on every read
' and replaced whole on every write.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcComplexPropertyTemplate
    Inherits IfcPropertyTemplate

    ''' <summary>
    ''' Wraps an existing row, so every property below reads and writes that row's columns.
    ''' </summary>
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Binds to the model's table named after this class; MyBase.New(True) must run before SetTable
    ''' because the base chain is built without choosing a table.
    ''' </summary>
    Public Sub New(model As Model)
        MyBase.New(True)
        Dim t As Table = model.Tables("IfcComplexPropertyTemplate")
        SetTable(t, False)
    End Sub

    ''' <summary>UsageName</summary>
    Public Property UsageName As String
        Get
            Return GetStringValue("UsageName")
        End Get
        Set
            SetStringValueIfChanged("UsageName", Value)
        End Set
    End Property

    ''' <summary>TemplateType</summary>
    Public Property TemplateType As String
        Get
            Return GetStringValue("TemplateType")
        End Get
        Set
            SetStringValueIfChanged("TemplateType", Value)
        End Set
    End Property

    ''' <summary>The collection of objects IfcPropertyTemplate that are referenced by the property HasPropertyTemplates in the property table.</summary>
    Public Property HasPropertyTemplates As List(Of IfcPropertyTemplate)
        Get
            ' Builds a new list on each read, so adding to or removing from the returned list
            ' leaves the model unchanged; assign a list back through the setter to store a change.
            Dim wrappers As New List(Of IfcPropertyTemplate)
            Dim rows As List(Of Row) = GetReferencedRowList("HasPropertyTemplates")
            ' A Nothing or empty row list gives an empty list, never Nothing.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                For Each r As Row In rows
                    Dim w As Ifc4Base = Factory.GetWrapper(r)
                    ' Rows whose wrapper is Nothing or not an IfcPropertyTemplate are skipped; for
                    ' example, three referenced rows where one has no wrapper give a list of two.
                    If w IsNot Nothing AndAlso TypeOf (w) Is IfcPropertyTemplate Then
                        wrappers.Add(CType(w, IfcPropertyTemplate))
                    End If
                Next
            End If
            Return wrappers
        End Get
        Set(value As List(Of IfcPropertyTemplate))
            ' Replaces the whole reference list with the Row of each given wrapper, keeping the
            ' given order; an empty list stores an empty row list.
            Dim rows As New List(Of Row)
            For Each w As IfcPropertyTemplate In value
                rows.Add(w.Row)
            Next
            SetReferencedRowList("HasPropertyTemplates", rows)
        End Set
    End Property
End Class

Public Class IfcCompositeCurve
    Inherits IfcBoundedCurve

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Lets subclasses pass through to the base chain without binding a table, so a subclass's
    ''' Model constructor can bind its own table instead of this one.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim t As Table = model.Tables("IfcCompositeCurve")
        SetTable(t, False)
    End Sub

    ''' <summary>The collection of objects <see cref="IfcCompositeCurveSegment">IfcCompositeCurveSegment</see> that are referenced by the property Segments in the property table.</summary>
    Public Property Segments As List(Of IfcCompositeCurveSegment)
        Get
            ' Same read pattern as the other list properties: the list is newly built and filtered
            ' to IfcCompositeCurveSegment wrappers, so segments of another type are silently
            ' omitted.
            Dim wrappers As New List(Of IfcCompositeCurveSegment)
            Dim rows As List(Of Row) = GetReferencedRowList("Segments")
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                For Each r As Row In rows
                    Dim w As Ifc4Base = Factory.GetWrapper(r)
                    If w IsNot Nothing AndAlso TypeOf (w) Is IfcCompositeCurveSegment Then
                        wrappers.Add(CType(w, IfcCompositeCurveSegment))
                    End If
                Next
            End If
            Return wrappers
        End Get
        Set(value As List(Of IfcCompositeCurveSegment))
            ' Segment order follows the order of the given list, since rows are added one by one
            ' in that order.
            Dim rows As New List(Of Row)
            For Each w As IfcCompositeCurveSegment In value
                rows.Add(w.Row)
            Next
            SetReferencedRowList("Segments", rows)
        End Set
    End Property
End Class

Public Class IfcCompositeCurveOnSurface
    Inherits IfcCompositeCurve

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Public Sub New(model As Model)
        ' MyBase.New(True) reaches IfcCompositeCurve's protected Boolean constructor, not its
        ' Model one, so only the "IfcCompositeCurveOnSurface" table is looked up; Segments is
        ' inherited and works on this row.
        MyBase.New(True)
        Dim t As Table = model.Tables("IfcCompositeCurveOnSurface")
        SetTable(t, False)
    End Sub
End Class


Public Class IfcCompositeCurveSegment
    Inherits IfcGeometricRepresentationItem

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Protected pass-through used by subclasses that bind their own table from a Model.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim t As Table = model.Tables("IfcCompositeCurveSegment")
        SetTable(t, False)
    End Sub

    ''' <summary>Transition</summary>
    Public Property Transition As String
        Get
            Return GetStringValue("Transition")
        End Get
        Set
            SetStringValueIfChanged("Transition", Value)
        End Set
    End Property

    ''' <summary>SameSense</summary>
    Public Property SameSense As Nullable(Of Boolean)
        Get
            ' The property is Nullable(Of Boolean), so callers should handle a result with no
            ' value rather than assume True or False.
            Return GetBooleanValue("SameSense")
        End Get
        Set
            SetBooleanValueIfChanged("SameSense", Value)
        End Set
    End Property

    ''' <summary>ParentCurve</summary>
    Public Property ParentCurve As IfcCurve
        Get
            ' This getter checks the wrapper type, unlike the Position properties typed as
            ' Ifc4Base, and returns Nothing when the referenced row has no wrapper or wraps
            ' something other than an IfcCurve.
            Dim w As Ifc4Base = Factory.GetWrapper(GetReferencedRow("ParentCurve"))
            If w IsNot Nothing AndAlso TypeOf (w) Is IfcCurve Then
                Return CType(w, IfcCurve)
            Else
                Return Nothing
            End If
        End Get
        Set
            ' Stores the underlying row of the given curve, not the wrapper object, so a later
            ' read builds a wrapper again through the factory.
            SetReferencedRow("ParentCurve", Value.Row)
        End Set
    End Property
End Class

Public Class IfcCompositeProfileDef
    Inherits IfcProfileDef

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim t As Table = model.Tables("IfcCompositeProfileDef")
        SetTable(t, False)
    End Sub

    ''' <summary>The collection of objects IfcProfileDef that are referenced by the property Profiles in the property table.</summary>
    Public Property Profiles As List(Of IfcProfileDef)
        Get
            ' The member profiles are read through the same filter, keeping only wrappers that are
            ' IfcProfileDef.
            Dim wrappers As New List(Of IfcProfileDef)
            Dim rows As List(Of Row) = GetReferencedRowList("Profiles")
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                For Each r As Row In rows
                    Dim w As Ifc4Base = Factory.GetWrapper(r)
                    If w IsNot Nothing AndAlso TypeOf (w) Is IfcProfileDef Then
                        wrappers.Add(CType(w, IfcProfileDef))
                    End If
                Next
            End If
            Return wrappers
        End Get
        Set(value As List(Of IfcProfileDef))
            Dim rows As New List(Of Row)
            For Each w As IfcProfileDef In value
                rows.Add(w.Row)
            Next
            ' Replaces all stored profile references at once; to add one profile, read the list,
            ' append to it, and assign it back.
            SetReferencedRowList("Profiles", rows)
        End Set
    End Property

    ''' <summary>Label</summary>
    Public Property Label As String
        Get
            Return GetStringValue("Label")
        End Get
        Set
            SetStringValueIfChanged("Label", Value)
        End Set
    End Property
End Class

Public Class IfcCompressor
    Inherits IfcFlowMovingDevice

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' This class has only Row and Model constructors, so a derived class could not chain through a
    ''' Boolean constructor as IfcCompositeCurveOnSurface does.
    ''' </summary>
    Public Sub New(model As Model)
        MyBase.New(True)
        Dim t As Table = model.Tables("IfcCompressor")
        SetTable(t, False)
    End Sub

    ''' <summary>PredefinedType</summary>
    Public Property PredefinedType As String
        Get
            Return GetStringValue("PredefinedType")
        End Get
        Set
            ' PredefinedType is held as plain text, and neither accessor here checks it against a
            ' set of allowed values.
            SetStringValueIfChanged("PredefinedType", Value)
        End Set
    End Property
End Class

Public Class IfcCompressorType
    Inherits IfcFlowMovingDeviceType

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim t As Table = model.Tables("IfcCompressorType")
        SetTable(t, False)
    End Sub

    ''' <summary>PredefinedType</summary>
    Public Property PredefinedType As String
        Get
            Return GetStringValue("PredefinedType")
        End Get
        Set
            SetStringValueIfChanged("PredefinedType", Value)
        End Set
    End Property
End Class

Public Class IfcCondenser
    Inherits IfcEnergyConversionDevice

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim t As Table = model.Tables("IfcCondenser")
        SetTable(t, False)
    End Sub

    ''' <summary>PredefinedType</summary>
    Public Property PredefinedType As String
        Get
            Return GetStringValue("PredefinedType")
        End Get
        Set
            SetStringValueIfChanged("PredefinedType", Value)
        End Set
    End Property
End Class

Public Class IfcCondenserType
    Inherits IfcEnergyConversionDeviceType

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim t As Table = model.Tables("IfcCondenserType")
        SetTable(t, False)
    End Sub

    ''' <summary>PredefinedType</summary>
    Public Property PredefinedType As String
        Get
            Return GetStringValue("PredefinedType")
        End Get
        Set
            SetStringValueIfChanged("PredefinedType", Value)
        End Set
    End Property
End Class

''' <summary>
''' Both constructors are protected and the class is MustInherit, so only a concrete subclass can be
''' created, and that subclass chooses the table.
''' </summary>
Public MustInherit Class IfcConic
    Inherits IfcCurve

    Protected Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    ''' <summary>Position</summary>
    Public Property Position As Ifc4Base
        Get
            ' Returns whatever wrapper the factory gives for the referenced row, with no type
            ' check, so callers must test the type themselves.
            Return Factory.GetWrapper(GetReferencedRow("Position"))
        End Get
        Set
            SetReferencedRow("Position", Value.Row)
        End Set
    End Property
End Class

Public Class IfcConnectedFaceSet
    Inherits IfcTopologicalRepresentationItem

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim t As Table = model.Tables("IfcConnectedFaceSet")
        SetTable(t, False)
    End Sub

    ''' <summary>The collection of objects IfcFace that are referenced by the property CfsFaces in the property table.</summary>
    Public Property CfsFaces As List(Of IfcFace)
        Get
            ' Rows that do not map to an IfcFace wrapper are left out, so the count can be lower
            ' than the number of stored references.
            Dim wrappers As New List(Of IfcFace)
            Dim rows As List(Of Row) = GetReferencedRowList("CfsFaces")
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                For Each r As Row In rows
                    Dim w As Ifc4Base = Factory.GetWrapper(r)
                    If w IsNot Nothing AndAlso TypeOf (w) Is IfcFace Then
                        wrappers.Add(CType(w, IfcFace))
                    End If
                Next
            End If
            Return wrappers
        End Get
        Set(value As List(Of IfcFace))
            ' Each face contributes its Row, in list order, to the new reference list.
            Dim rows As New List(Of Row)
            For Each w As IfcFace In value
                rows.Add(w.Row)
            Next
            SetReferencedRowList("CfsFaces", rows)
        End Set
    End Property
End Class

Public Class IfcConnectionCurveGeometry
    Inherits IfcConnectionGeometry

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim t As Table = model.Tables("IfcConnectionCurveGeometry")
        SetTable(t, False)
    End Sub

    ''' <summary>CurveOnRelatingElement</summary>
    Public Property CurveOnRelatingElement As Ifc4Base
        Get
            ' Both connection curves are exposed as Ifc4Base with no type filter, so the returned
            ' object may be any wrapper type the factory produces.
            Return Factory.GetWrapper(GetReferencedRow("CurveOnRelatingElement"))
        End Get
        Set
            SetReferencedRow("CurveOnRelatingElement", Value.Row)
        End Set
    End Property

    ''' <summary>CurveOnRelatedElement</summary>
    Public Property CurveOnRelatedElement As Ifc4Base
        Get
            Return Factory.GetWrapper(GetReferencedRow("CurveOnRelatedElement"))
        End Get
        Set
            SetReferencedRow("CurveOnRelatedElement", Value.Row)
        End Set
    End Property
End Class

Public MustInherit Class IfcConnectionGeometry
    Inherits Ifc4Base

    Protected Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' The body makes no MyBase call, so Visual Basic runs Ifc4Base's parameterless constructor and
    ''' the Boolean argument goes no further up the chain.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
    End Sub

End Class

End Namespace
