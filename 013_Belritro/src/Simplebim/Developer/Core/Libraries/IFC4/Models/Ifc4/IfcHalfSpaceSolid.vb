' Wraps a half-space solid record: a reference to a surface and an agreement flag, each read and
' written through attribute keys on the underlying row. The protected constructor lets derived
' classes chain through without binding this class's table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


    Public Class IfcHalfSpaceSolid
        Inherits IfcGeometricRepresentationItem
        '-------------------------------------------------------------------------------'
        '===============================================================================
        '   CONSTRUCTOR
        '===============================================================================
        Public Sub New(ByVal Row As Row)
            MyBase.New(Row)
        End Sub
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub
        Public Sub New(model As Model)
            MyBase.New(True)
            SetTable(model.Tables.Item(470962), False)
        End Sub


        '===============================================================================
        '   ATTRIBUTES
        '===============================================================================
        'ENTITY INHERITED ATTRIBUTES


        'ENTITY ATTRIBUTES
        Public Property BaseSurface() As IfcSurface
            Get
                Dim wrapper = Factory.GetWrapper(GetReferencedRow(5520))
                ' Returns Nothing when no surface row is referenced or when the row wraps to
                ' something other than an IfcSurface.
                If Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcSurface Then
                    Return wrapper
                Else
                    Return Nothing
                End If
            End Get
            Set(value As IfcSurface)
                ' Writes the surface's Row, so the value must be non-Nothing.
                SetReferencedRow(5520, value.Row)
            End Set
        End Property
        Public Property AgreementFlag() As Nullable(Of Boolean)
            Get
                ' Nullable Boolean, so the flag can be read or set as Nothing as well as True or
                ' False.
                Return GetBooleanValue(1276)
            End Get
            Set(value As Nullable(Of Boolean))
                SetBooleanValueIfChanged(1276, value)
            End Set
        End Property

        'ENTITY INVERSE ATTRIBUTES
    End Class


End Namespace
