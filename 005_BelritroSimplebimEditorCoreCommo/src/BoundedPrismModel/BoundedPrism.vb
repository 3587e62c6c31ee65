' Models the elements that bound a prism side surface, each wrapping an optional DataCube row. It
' also defines simple holders for a 3D direction and a 3D placement. A BoundingElement reaches its
' side and prism only through the parent surface that assembly code attaches with
' SetPrismSideSurface. Identity, equality and ordering all come from the wrapped row. IsExternal
' reads the IsExternal flag from the element itself or from its host, chosen by caller flags, when
' FillingHelper finds a host.
Imports Belritro.Simplebim.Developer.Core.DataCube
Namespace BoundedPrismModel

#Region "BOUNDING_ELEMENT"
    <System.Diagnostics.DebuggerDisplay("{Type.ToString} [{Guid}]")>
    Partial Public Class BoundingElement
        Implements IDisposable
        Implements IEquatable(Of BoundingElement)
        Implements IComparable(Of BoundingElement)

#Region "MEMBERS"
        ' REFERENCED
        Private _row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row
#End Region

#Region "PROPERTIES"
        ''' <summary>
        ''' Key reads _row.Key with no Nothing check, unlike Guid and IsExternal, so it is only
        ''' meaningful for elements constructed with a row.
        ''' </summary>
        Public ReadOnly Property Key() As Belritro.Simplebim.Developer.Core.DataCube.Identification.RowKey
            Get
                Return _row.Key
            End Get
        End Property

        Public ReadOnly Property Row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row
            Get
                Return _row
            End Get
        End Property

        ''' <summary>
        ''' Type is fixed in the constructor: Virtual when there is no row, Other otherwise. No
        ''' shown code changes it afterwards.
        ''' </summary>
        Private _type As BoundingElementType
        Public ReadOnly Property Type As BoundingElementType
            Get
                Return _type
            End Get
        End Property

        ' REFERENCED
        Private _parent As PrismSideSurface
        ''' <summary>
        ''' Sets the parent link that PrismSideSurface, PrismSide and Prism all read through. Until
        ''' it is called, each of those returns Nothing.
        ''' </summary>
        Friend Sub SetPrismSideSurface(ByVal item As PrismSideSurface)
            _parent = item
        End Sub
        Public ReadOnly Property PrismSideSurface() As PrismSideSurface
            Get
                If _parent IsNot Nothing Then
                    Return _parent
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' The side and prism are not stored here; they are fetched from the parent surface on
        ''' every access.
        ''' </summary>
        Public ReadOnly Property PrismSide() As PrismSide
            Get
                If _parent IsNot Nothing Then
                    Return _parent.PrismSide
                Else
                    Return Nothing
                End If

            End Get
        End Property

        Public ReadOnly Property Prism() As Prism
            Get
                If _parent IsNot Nothing Then
                    Return _parent.Prism
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Reads the GlobalID value of the row. A missing row and a missing or unreadable value
        ''' both give String.Empty.
        ''' </summary>
        Public ReadOnly Property Guid() As String
            Get
                Dim result As String = String.Empty
                If Row IsNot Nothing Then
                    If Not Row.Helper.TryGetString(Simplebim.Editor.PathSegment.GlobalID, result) Then Return String.Empty
                End If
                Return result
            End Get
        End Property

        ''' <summary>
        ''' Returns the IsExternal flag, or Nothing when no value is found. For an element with a
        ''' host, the three flags choose where to look: host first, instance first, or instance
        ''' only. For example, with tryHost=True and hostHasPriority=True, the host's value wins,
        ''' and the instance is read only if the host has none and tryInstance is True.
        ''' </summary>
        Public ReadOnly Property IsExternal(ByVal tryInstance As Boolean, ByVal tryHost As Boolean, ByVal hostHasPriority As Boolean) As System.Nullable(Of Boolean)
            Get
                Dim result As Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues.BooleanValue = Nothing
                Dim ibe As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row = Nothing
                Dim beh As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row = Nothing
                ' Internal DataCube Element
                If Me.Row IsNot Nothing Then
                    ibe = Me.Row
                    ' When no host is found, the instance's own flag is read whatever tryInstance
                    ' and tryHost say.
                    If Not Belritro.Simplebim.Developer.Core.Libraries.DC.FillingHelper.TryGetHost(ibe, beh) Then
                        ' Element hast no host
                        ibe.Helper.TryGetBooleanValue(Simplebim.Editor.PathSegment.IsExternal, result)
                    Else
                        ' IfcRelFillsElement found
                        If (tryHost AndAlso hostHasPriority) Then
                            ' Try the host first
                            beh.Helper.TryGetBooleanValue(Simplebim.Editor.PathSegment.IsExternal, result)
                            ' Falls back to the instance only when the host gave no value and the
                            ' caller allowed instance lookups.
                            If result Is Nothing AndAlso tryInstance Then ibe.Helper.TryGetBooleanValue(Simplebim.Editor.PathSegment.IsExternal, result)
                        ElseIf (tryHost AndAlso Not hostHasPriority) Then
                            ' Try the instance first
                            If tryInstance Then ibe.Helper.TryGetBooleanValue(Simplebim.Editor.PathSegment.IsExternal, result)
                            ' In the instance-first branch, the host is still consulted even if
                            ' tryInstance is False. So tryInstance=False, tryHost=True,
                            ' hostHasPriority=False returns the host's value.
                            If result Is Nothing Then
                                beh.Helper.TryGetBooleanValue(Simplebim.Editor.PathSegment.IsExternal, result)
                            End If
                        Else
                            ' Only use the instance
                            If tryInstance Then ibe.Helper.TryGetBooleanValue(Simplebim.Editor.PathSegment.IsExternal, result)
                        End If
                    End If
                End If

                ' Mapping a missing value to Nothing lets callers tell "not set" apart from an
                ' explicit False.
                If result Is Nothing Then
                    Return Nothing
                Else
                    Return result.Value
                End If
            End Get
        End Property


#End Region

#Region "CONSTRUCTOR"
        ''' <summary>
        ''' A row of Nothing produces a Virtual element. The parameterless constructor relies on
        ''' this, so it always yields Virtual.
        ''' </summary>
        Public Sub New(row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            _row = row
            _type = If(row Is Nothing, BoundingElementType.Virtual, BoundingElementType.Other)
        End Sub
        Public Sub New()
            Me.New(CType(Nothing, Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row))
        End Sub
#End Region

#Region "OVERRIDES"
        ''' <summary>
        ''' Compares the wrapped rows with Object.Equals. Two row-less elements are therefore equal,
        ''' and elements sharing a row are equal whatever surface they belong to.
        ''' </summary>
        Public Overloads Function Equals(ByVal other As BoundingElement) As Boolean Implements IEquatable(Of BoundingElement).Equals
            Return Object.Equals(Me._row, other._row)
        End Function

        ''' <summary>
        ''' Compares the current object with another object of the same type.
        ''' </summary>
        ''' <param name="other">An object to compare with this object.</param>
        ''' <returns>A 32-bit signed integer that indicates the relative order of the objects being compared. The return value has the following meanings:
        ''' This method returns a 32-bit signed integer that indicates whether the current object precedes (-1), 
        ''' follows (1), or occurs in the same position (0) in the sort order as the other object.
        ''' </returns>
        Public Overloads Function CompareTo(ByVal other As BoundingElement) As Integer Implements IComparable(Of BoundingElement).CompareTo
            ' Row-less elements sort first: two of them compare as 0, and one against a row-backed
            ' element gives -1. Otherwise the order of the rows decides.
            If Me._row Is Nothing Then Return If(other._row Is Nothing, 0, -1)
            If other._row Is Nothing Then Return 1
            Return Me._row.CompareTo(other._row)
        End Function

#End Region

#Region "DISPOSE"
        ' To detect redundant calls
        Private disposedValue As Boolean

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Disposal only drops the row reference. Afterwards Row is Nothing, Guid returns
            ' String.Empty and IsExternal returns Nothing.
            If Not Me.disposedValue Then
                If disposing Then
                    Me._row = Nothing
                End If
            End If
            ' The flag is set after cleanup, so later calls skip the release step.
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
        End Sub
#End Region
        
    End Class
#End Region

#Region "DIRECTION 3D"
    ''' <summary>
    ''' Holds three mutable components exactly as given. Nothing here normalises them or checks for
    ''' a zero-length vector.
    ''' </summary>
    Public Class Direction3D
        Public Sub New(x As Double, y As Double, z As Double)
            _x = x
            _y = y
            _z = z
        End Sub

        Private _x As Double
        Public Property X() As Double
            Get
                Return _x
            End Get
            Set(ByVal value As Double)
                _x = value
            End Set
        End Property

        Private _y As Double
        Public Property Y() As Double
            Get
                Return _y
            End Get
            Set(ByVal value As Double)
                _y = value
            End Set
        End Property

        Private _z As Double
        Public Property Z() As Double
            Get
                Return _z
            End Get
            Set(ByVal value As Double)
                _z = value
            End Set
        End Property

    End Class
#End Region

#Region "PLACEMENT3D"
    ''' <summary>
    ''' Note that the constructor takes refDirection before axis. The properties are read-only, but
    ''' Direction3D is a mutable class held by reference, so changes made to the passed objects show
    ''' through here.
    ''' </summary>
    Public Class Placement3D
        Public Sub New(location As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Position3DDouble, refDirection As Direction3D, axis As Direction3D)
            _location = location
            _refDirection = refDirection
            _axis = axis
        End Sub
        Public ReadOnly Property Location() As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Position3DDouble

            Get
                Return _location
            End Get
        End Property
        Private _location As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Position3DDouble

        Public ReadOnly Property Axis() As Direction3D
            Get
                Return _axis
            End Get
        End Property
        Private _axis As Direction3D

        Public ReadOnly Property RefDirection() As Direction3D
            Get
                Return _refDirection
            End Get
        End Property
        Private _refDirection As Direction3D
    End Class
#End Region
End Namespace
