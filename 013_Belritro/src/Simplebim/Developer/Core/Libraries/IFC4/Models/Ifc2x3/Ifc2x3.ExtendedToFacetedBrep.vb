' Typed wrapper classes expose rows of the data cube model as IFC 2x3 entities such as material
' properties, external references, faces, face bounds, breps and extruded solids, and none
' declares a field of its own. Each class can wrap an existing Row, or it can be built from a
' Model: first the base constructor taking a Boolean runs, then the instance is attached to the
' table fetched with ReflectionDispatcher.IFC2X3. Scalar properties read and write string or
' nullable Boolean cells by attribute key. Reference properties turn stored row links into
' wrappers through Factory.GetWrapper and write back only each wrapper's Row. List getters build a
' fresh List on every call, so changes to a returned list reach the model only when the list is
' assigned back through the setter.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataCubeSchema
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>
''' Adds a list of linked properties plus a name and a description to IfcMaterialProperties, stored
''' under the YEINCLUDES, YENAME and YEDESCRIPTION keys.
''' </summary>
Public Class IfcExtendedMaterialProperties
    Inherits IfcMaterialProperties


    ''' <summary>
    ''' Wraps a row that already exists, with no table lookup; this is the overload used when an
    ''' existing row is turned into an object.
    ''' </summary>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub New(ByVal model As Model)
        ' Passing True selects the base overload that takes a Boolean rather than a Row, so no Row
        ' is supplied and the table is attached only by the lines that follow.
        MyBase.New(True)

        ' Every Model constructor in these classes uses this same IFC2X3 key, whatever the entity
        ' type.
        Dim t As Table = model.Tables.Item(ReflectionDispatcher.IFC2X3)
        Me.SetTable(t, False)
    End Sub

    Public Property ExtendedProperties As List(Of IfcProperty)
        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Get
            ' A new list is built on each read, and a link list that is Nothing or empty yields an
            ' empty list rather than Nothing.
            Dim list As New List(Of IfcProperty)

            Dim prows As List(Of Row) = Me.GetReferencedRowList(ReflectionDispatcher.YEINCLUDES)
            If prows IsNot Nothing AndAlso prows.Count > 0 Then
                For Each r As Row In prows
                    ' A linked row whose wrapper is Nothing or not an IfcProperty is skipped
                    ' without error, so the result can be shorter than the stored links. For
                    ' example, three links where one wraps to another type give a list of two, in
                    ' stored order.
                    Dim o = Factory.GetWrapper(r)
                    If o IsNot Nothing AndAlso TypeOf o Is IfcProperty Then
                        list.Add(DirectCast(o, IfcProperty))
                    End If
                Next
            End If

            Return list
        End Get
        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Set(value As List(Of IfcProperty))
            ' Replaces the whole link list with the rows of the given wrappers, in the same order.
            ' The list and each of its elements must be non-Nothing, because the loop reads p.Row.
            Dim prows As New List(Of Row)
            For Each p As IfcProperty In value
                prows.Add(p.Row)
            Next
            Me.SetReferencedRowList(ReflectionDispatcher.YEINCLUDES, prows)
        End Set
    End Property


    Public Property Description As String
        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Get
            Return Me.GetStringValue(ReflectionDispatcher.YEDESCRIPTION)
        End Get
        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Set(value As String)
            ' The write goes through the IfChanged variant of the base setter, as do all string
            ' and Boolean setters in these classes.
            Me.SetStringValueIfChanged(ReflectionDispatcher.YEDESCRIPTION, value)
        End Set
    End Property


    Public Property Name As String
        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Get
            Return Me.GetStringValue(ReflectionDispatcher.YENAME)
        End Get
        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Set(value As String)
            Me.SetStringValueIfChanged(ReflectionDispatcher.YENAME, value)
        End Set
    End Property

End Class
''' <summary>
''' The hatch style, surface style, symbol and text font classes add only constructors, so Location,
''' ItemReference and Name all come from IfcExternalReference.
''' </summary>
Public Class IfcExternallyDefinedHatchStyle
    Inherits IfcExternalReference


    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub New(ByVal model As Model)
        MyBase.New(True)

        Dim t As Table = model.Tables.Item(ReflectionDispatcher.IFC2X3)
        Me.SetTable(t, False)
    End Sub

End Class
Public Class IfcExternallyDefinedSurfaceStyle
    Inherits IfcExternalReference


    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub New(ByVal model As Model)
        MyBase.New(True)

        Dim t As Table = model.Tables.Item(ReflectionDispatcher.IFC2X3)
        Me.SetTable(t, False)
    End Sub

End Class
Public Class IfcExternallyDefinedSymbol
    Inherits IfcExternalReference


    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub New(ByVal model As Model)
        MyBase.New(True)

        Dim t As Table = model.Tables.Item(ReflectionDispatcher.IFC2X3)
        Me.SetTable(t, False)
    End Sub

End Class
Public Class IfcExternallyDefinedTextFont
    Inherits IfcExternalReference


    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub New(ByVal model As Model)
        MyBase.New(True)

        Dim t As Table = model.Tables.Item(ReflectionDispatcher.IFC2X3)
        Me.SetTable(t, False)
    End Sub

End Class
''' <summary>
''' Both constructors are protected, so instances exist only through the concrete subclasses.
''' </summary>
Public MustInherit Class IfcExternalReference
    Inherits Ifc2x3Base

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Protected Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New()
    End Sub

    Public Property Location As String
        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Get
            ' Location is stored under the SLFILELOCATION key.
            Return Me.GetStringValue(ReflectionDispatcher.SLFILELOCATION)
        End Get
        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Set(value As String)
            Me.SetStringValueIfChanged(ReflectionDispatcher.SLFILELOCATION, value)
        End Set
    End Property

    Public Property ItemReference As String
        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Get
            ' ItemReference is stored under the YEINFOCTOFINFO key.
            Return Me.GetStringValue(ReflectionDispatcher.YEINFOCTOFINFO)
        End Get
        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Set(value As String)
            Me.SetStringValueIfChanged(ReflectionDispatcher.YEINFOCTOFINFO, value)
        End Set
    End Property

    Public Property Name As String
        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Get
            ' Uses the same YENAME key as the Name of IfcExtendedMaterialProperties.
            Return Me.GetStringValue(ReflectionDispatcher.YENAME)
        End Get
        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Set(value As String)
            Me.SetStringValueIfChanged(ReflectionDispatcher.YENAME, value)
        End Set
    End Property

End Class
Public Class IfcExtrudedAreaSolid
    Inherits IfcSweptAreaSolid

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub New(ByVal model As Model)
        MyBase.New(True)

        Dim t As Table = model.Tables.Item(ReflectionDispatcher.IFC2X3)
        Me.SetTable(t, False)
    End Sub

    Public Property ExtrudedDirection As IfcDirection
        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Get
            ' The referenced row goes straight into Factory.GetWrapper. A wrapper of another type
            ' returns Nothing, exactly as a missing link does, so callers cannot tell the two
            ' apart.
            Dim w = Factory.GetWrapper(Me.GetReferencedRow(ReflectionDispatcher.KDDIR))
            If w IsNot Nothing AndAlso TypeOf w Is IfcDirection Then
                Return DirectCast(w, IfcDirection)
            Else
                Return Nothing
            End If

        End Get
        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Set(value As IfcDirection)
            ' The value must be non-Nothing because its Row is read. The single link is
            ' overwritten, not added to.
            Me.SetReferencedRow(ReflectionDispatcher.KDDIR, value.Row)
        End Set
    End Property

End Class
Public Class IfcFace
    Inherits IfcTopologicalRepresentationItem

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub New(ByVal model As Model)
        MyBase.New(True)

        Dim t As Table = model.Tables.Item(ReflectionDispatcher.IFC2X3)
        Me.SetTable(t, False)
    End Sub

    Public Property Bounds As List(Of IfcFaceBound)
        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Get
            Dim list As New List(Of IfcFaceBound)

            ' Same pattern as the other list getters: links under BOUNDS whose wrapper is not an
            ' IfcFaceBound are dropped, and the rest keep their stored order.
            Dim prows As List(Of Row) = Me.GetReferencedRowList(ReflectionDispatcher.BOUNDS)
            If prows IsNot Nothing AndAlso prows.Count > 0 Then
                For Each r As Row In prows
                    Dim o = Factory.GetWrapper(r)
                    If o IsNot Nothing AndAlso TypeOf o Is IfcFaceBound Then
                        list.Add(DirectCast(o, IfcFaceBound))
                    End If
                Next
            End If

            Return list
        End Get
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Set(value As List(Of IfcFaceBound))
            ' The whole BOUNDS list is rewritten from the given wrappers, so assigning an empty
            ' list clears every bound.
            Dim prows As New List(Of Row)
            For Each p As IfcFaceBound In value
                prows.Add(p.Row)
            Next
            Me.SetReferencedRowList(ReflectionDispatcher.BOUNDS, prows)
        End Set
    End Property

End Class
Public Class IfcFaceBasedSurfaceModel
    Inherits IfcGeometricRepresentationItem

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub New(ByVal model As Model)
        MyBase.New(True)

        Dim t As Table = model.Tables.Item(ReflectionDispatcher.IFC2X3)
        Me.SetTable(t, False)
    End Sub

    Public Property FbsmFaces As List(Of IfcConnectedFaceSet)
        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Get
            Dim list As New List(Of IfcConnectedFaceSet)

            ' Faces are read from the FBSMFACES links, keeping only those that wrap to
            ' IfcConnectedFaceSet.
            Dim prows As List(Of Row) = Me.GetReferencedRowList(ReflectionDispatcher.FBSMFACES)
            If prows IsNot Nothing AndAlso prows.Count > 0 Then
                For Each r As Row In prows
                    Dim o = Factory.GetWrapper(r)
                    If o IsNot Nothing AndAlso TypeOf o Is IfcConnectedFaceSet Then
                        list.Add(DirectCast(o, IfcConnectedFaceSet))
                    End If
                Next
            End If

            Return list
        End Get
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Set(value As List(Of IfcConnectedFaceSet))
            ' Replaces all FBSMFACES links; the list and its elements must be non-Nothing.
            Dim prows As New List(Of Row)
            For Each p As IfcConnectedFaceSet In value
                prows.Add(p.Row)
            Next
            Me.SetReferencedRowList(ReflectionDispatcher.FBSMFACES, prows)
        End Set
    End Property

End Class
Public Class IfcFaceBound
    Inherits IfcTopologicalRepresentationItem

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub New(ByVal model As Model)
        MyBase.New(True)

        Dim t As Table = model.Tables.Item(ReflectionDispatcher.IFC2X3)
        Me.SetTable(t, False)
    End Sub

    Public Property Bound As IfcLoop
        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Get
            ' Returns Nothing when the BOUND link is missing or wraps to something other than an
            ' IfcLoop.
            Dim o = Factory.GetWrapper(Me.GetReferencedRow(ReflectionDispatcher.BOUND))
            If o IsNot Nothing AndAlso TypeOf o Is IfcLoop Then
                Return DirectCast(o, IfcLoop)
            Else
                Return Nothing
            End If
        End Get
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Set(value As IfcLoop)
            ' The value must be non-Nothing, since its Row is taken as the new BOUND link.
            Me.SetReferencedRow(ReflectionDispatcher.BOUND, value.Row)
        End Set
    End Property

    Public Property Orientation As Boolean?
        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Get
            ' The Boolean? type lets the getter return Nothing, and the setter passes Nothing
            ' through as well.
            Return Me.GetBooleanValue(ReflectionDispatcher.ORIENTATION)
        End Get
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Set(ByVal value As Boolean?)
            Me.SetBooleanValueIfChanged(ReflectionDispatcher.ORIENTATION, value)
        End Set
    End Property

End Class
''' <summary>
''' Adds only constructors, so Bound and Orientation are inherited from IfcFaceBound and read the
''' same keys.
''' </summary>
Public Class IfcFaceOuterBound
    Inherits IfcFaceBound

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub New(ByVal model As Model)
        ' The True argument reaches the protected Boolean constructor of IfcFaceBound, which
        ' forwards it further up.
        MyBase.New(True)

        Dim t As Table = model.Tables.Item(ReflectionDispatcher.IFC2X3)
        Me.SetTable(t, False)
    End Sub

End Class
Public Class IfcFaceSurface
    Inherits IfcFace

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub New(ByVal model As Model)
        ' The True argument reaches the protected Boolean constructor of IfcFace.
        MyBase.New(True)

        Dim t As Table = model.Tables.Item(ReflectionDispatcher.IFC2X3)
        Me.SetTable(t, False)
    End Sub

    Public Property FaceSurface As IfcSurface
        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Get
            ' Returns Nothing when the FACESURFACE link is missing or does not wrap to an
            ' IfcSurface.
            Dim w = Factory.GetWrapper(Me.GetReferencedRow(ReflectionDispatcher.FACESURFACE))
            If w IsNot Nothing AndAlso TypeOf w Is IfcSurface Then
                Return DirectCast(w, IfcSurface)
            Else
                Return Nothing
            End If
        End Get
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Set(value As IfcSurface)
            ' The value must be non-Nothing because its Row is read.
            Me.SetReferencedRow(ReflectionDispatcher.FACESURFACE, value.Row)
        End Set
    End Property
    Public Property SameSense As Boolean?
        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Get
            ' Nullable like Orientation, stored under the SAMESENSE key.
            Return Me.GetBooleanValue(ReflectionDispatcher.SAMESENSE)
        End Get
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Set(ByVal value As Boolean?)
            Me.SetBooleanValueIfChanged(ReflectionDispatcher.SAMESENSE, value)
        End Set
    End Property

End Class
''' <summary>
''' Adds only constructors on top of IfcManifoldSolidBrep.
''' </summary>
Public Class IfcFacetedBrep
    Inherits IfcManifoldSolidBrep

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub New(ByVal model As Model)
        MyBase.New(True)

        Dim t As Table = model.Tables.Item(ReflectionDispatcher.IFC2X3)
        Me.SetTable(t, False)
    End Sub

End Class
''' <summary>
''' Derives from IfcManifoldSolidBrep directly, not from IfcFacetedBrep, so a TypeOf check against
''' IfcFacetedBrep is False for its instances.
''' </summary>
Public Class IfcFacetedBrepWithVoids
    Inherits IfcManifoldSolidBrep

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub New(ByVal model As Model)
        MyBase.New(True)

        Dim t As Table = model.Tables.Item(ReflectionDispatcher.IFC2X3)
        Me.SetTable(t, False)
    End Sub

    Public Property Voids As List(Of IfcClosedShell)
        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Get
            Dim list As New List(Of IfcClosedShell)

            ' Voids are read from the VOIDSXXX links, and rows that do not wrap to IfcClosedShell
            ' are skipped.
            Dim prows As List(Of Row) = Me.GetReferencedRowList(ReflectionDispatcher.VOIDSXXX)
            If prows IsNot Nothing AndAlso prows.Count > 0 Then
                For Each r As Row In prows
                    Dim o = Factory.GetWrapper(r)
                    If o IsNot Nothing AndAlso TypeOf o Is IfcClosedShell Then
                        list.Add(DirectCast(o, IfcClosedShell))
                    End If
                Next
            End If

            Return list
        End Get
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Set(value As List(Of IfcClosedShell))
            ' The whole VOIDSXXX link list is replaced in the given order; the list and each
            ' element must be non-Nothing.
            Dim prows As New List(Of Row)
            For Each p As IfcClosedShell In value
                prows.Add(p.Row)
            Next
            Me.SetReferencedRowList(ReflectionDispatcher.VOIDSXXX, prows)
        End Set
    End Property

End Class
End Namespace
