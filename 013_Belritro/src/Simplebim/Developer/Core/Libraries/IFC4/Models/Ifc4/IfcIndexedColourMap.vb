' Wraps an indexed colour map record that ties a tessellated face set to a colour list and an
' opacity. The two references are read through the wrapper factory with a type check and written
' back as the referenced object's Row, while the opacity is a nullable double kept under its own
' attribute key.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


    Public Class IfcIndexedColourMap
        Inherits IfcPresentationItem
        '-------------------------------------------------------------------------------'
        '===============================================================================
        '   CONSTRUCTOR
        '===============================================================================
        Public Sub New(ByVal Row As Row)
            MyBase.New(Row)
        End Sub
        Public Sub New(model As Model)
            MyBase.New(True)
            SetTable(model.Tables.Item(476414), False)
        End Sub


        '===============================================================================
        '   ATTRIBUTES
        '===============================================================================
        'ENTITY INHERITED ATTRIBUTES


        'ENTITY ATTRIBUTES
        Public Property MappedTo() As IfcTessellatedFaceSet
            Get
                Dim wrapper = Factory.GetWrapper(GetReferencedRow(53294))
                ' A referenced row that does not wrap to an IfcTessellatedFaceSet reads as
                ' Nothing, the same as having no reference.
                If Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcTessellatedFaceSet Then
                    Return wrapper
                Else
                    Return Nothing
                End If
            End Get
            Set(value As IfcTessellatedFaceSet)
                SetReferencedRow(53294, value.Row)
            End Set
        End Property
        Public Property Opacity() As Nullable(Of Double)
            Get
                ' Nullable, so the value can be Nothing; the setter passes any Double through,
                ' since no range is enforced in this class.
                Return GetDoubleValue(61666)
            End Get
            Set(value As Nullable(Of Double))
                SetDoubleValueIfChanged(61666, value)
            End Set
        End Property
        Public Property Colours() As IfcColourRgbList
            Get
                Dim wrapper = Factory.GetWrapper(GetReferencedRow(10044))
                ' Same check as MappedTo: a row wrapping to anything other than an
                ' IfcColourRgbList reads as Nothing.
                If Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcColourRgbList Then
                    Return wrapper
                Else
                    Return Nothing
                End If
            End Get
            Set(value As IfcColourRgbList)
                ' Stores the list's Row, so the value must be non-Nothing.
                SetReferencedRow(10044, value.Row)
            End Set
        End Property

        'ENTITY INVERSE ATTRIBUTES
    End Class


End Namespace
