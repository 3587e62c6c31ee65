' Wraps an interference relationship row between two elements, with an optional connection
' geometry and an optional identifier string. The reference properties resolve stored rows through
' Factory.GetWrapper and return a typed wrapper or Nothing. The string property passes straight
' through the base class's string helpers, and the class declares no fields of its own.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Namespace  Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcRelInterferesElements
    Inherits IfcRelConnects


    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' MyBase.New has to come first in a VB constructor, so the table is bound only after the base
    ''' is set up.
    ''' </summary>
    Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(IFCConstants.IFCRELINTERFERESELEMENTS)
        SetTable(table, False)
    End Sub

    ''' <summary>
    ''' RelatingElement : IfcElement
    ''' </summary>
    Public Property RelatingElement() As IfcElement
        Get
            Dim wrapper As Ifc4Base = Factory.GetWrapper(GetReferencedRow(IFCRELINTERFERESELEMENTS.RELATINGELEMENT))
            ' Nothing is returned both when no row is stored and when the row wraps something
            ' other than IfcElement.
            If Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcElement Then
                Return DirectCast(wrapper, IfcElement)
            End If
            Return Nothing
        End Get
        Set(value As IfcElement)
            SetReferencedRow(IFCRELINTERFERESELEMENTS.RELATINGELEMENT, value.Row)
        End Set
    End Property

    ''' <summary>
    ''' RelatedElement : IfcElement
    ''' </summary>
    Public Property RelatedElement() As IfcElement
        Get
            ' This reads a different column from RelatingElement, though both are typed
            ' IfcElement; swapping the two constants would quietly reverse the direction of the
            ' relationship.
            Dim wrapper As Ifc4Base = Factory.GetWrapper(GetReferencedRow(IFCRELINTERFERESELEMENTS.RELATEDELEMENT))
            If Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcElement Then
                Return DirectCast(wrapper, IfcElement)
            End If
            Return Nothing
        End Get
        Set(value As IfcElement)
            SetReferencedRow(IFCRELINTERFERESELEMENTS.RELATEDELEMENT, value.Row)
        End Set
    End Property

    ''' <summary>
    ''' InterferenceGeometry : OPTIONAL IfcConnectionGeometry
    ''' </summary>
    Public Property InterferenceGeometry() As IfcConnectionGeometry
        Get
            ' Because the attribute is optional, Nothing is an expected result here.
            Dim wrapper As Ifc4Base = Factory.GetWrapper(GetReferencedRow(IFCRELINTERFERESELEMENTS.INTERFERENCEGEOMETRY))
            If Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcConnectionGeometry Then
                Return DirectCast(wrapper, IfcConnectionGeometry)
            End If
            Return Nothing
        End Get
        Set(value As IfcConnectionGeometry)
            ' The setter reads value.Row, so it needs a geometry wrapper that is not Nothing.
            SetReferencedRow(IFCRELINTERFERESELEMENTS.INTERFERENCEGEOMETRY, value.Row)
        End Set
    End Property

    ''' <summary>
    ''' InterferenceType : OPTIONAL IfcIdentifier
    ''' </summary>
    Public Property InterferenceType() As String
        Get
            ' Returned as a plain String; this class checks no length or format for the
            ' identifier.
            Return GetStringValue(IFCRELINTERFERESELEMENTS.INTERFERENCETYPE)
        End Get
        Set(value As String)
            ' Written through the IfChanged helper, unlike the reference setters, which always
            ' call SetReferencedRow.
            SetStringValueIfChanged(IFCRELINTERFERESELEMENTS.INTERFERENCETYPE, value)
        End Set
    End Property

End Class
End Namespace
