' Wraps a space-boundary relationship row and is the base of IfcRelSpaceBoundary1stLevel.
' Reference fields resolve through Factory.GetWrapper on read and store the wrapper's Row on
' write. The two boundary-kind fields are plain strings. The protected flag constructor lets
' subclasses chain up without this class binding a table, so each subclass's model constructor
' selects its own.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcRelSpaceBoundary
        Inherits IfcRelConnects

#Region "Constructors"

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Only forwards the flag to IfcRelConnects and calls no SetTable, which is why
        ''' IfcRelSpaceBoundary1stLevel can chain through it and still end up bound to its own
        ''' table.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim t As Table = model.Tables(TABLEID_IfcRelSpaceBoundary)
            SetTable(t, False)
        End Sub

#End Region

#Region "Properties"

        Public Property RelatingSpace As Ifc4Base
            Get
                ' No TryCast here: whatever wrapper type the factory returns for the referenced
                ' row is passed through, so callers must check its type themselves.
                Return Factory.GetWrapper(GetReferencedRow(FIELDID_IfcRelSpaceBoundary_RelatingSpace))
            End Get
            Set
                SetReferencedRow(FIELDID_IfcRelSpaceBoundary_RelatingSpace, Value.Row)
            End Set
        End Property

        Public Property RelatedBuildingElement As IfcElement
            Get
                ' TryCast yields Nothing, rather than throwing, when the referenced row wraps to
                ' anything other than an IfcElement.
                Return TryCast(Factory.GetWrapper(GetReferencedRow(FIELDID_IfcRelSpaceBoundary_RelatedBuildingElement)), IfcElement)
            End Get
            Set
                SetReferencedRow(FIELDID_IfcRelSpaceBoundary_RelatedBuildingElement, Value.Row)
            End Set
        End Property

        Public Property ConnectionGeometry As IfcConnectionGeometry
            Get
                Return TryCast(Factory.GetWrapper(GetReferencedRow(FIELDID_IfcRelSpaceBoundary_ConnectionGeometry)), IfcConnectionGeometry)
            End Get
            Set
                SetReferencedRow(FIELDID_IfcRelSpaceBoundary_ConnectionGeometry, Value.Row)
            End Set
        End Property

        Public Property PhysicalOrVirtualBoundary As String
            Get
                Return GetStringValue(FIELDID_IfcRelSpaceBoundary_PhysicalOrVirtualBoundary)
            End Get
            Set
                ' The property applies no check to the text; any value, including Nothing, goes
                ' straight to SetStringValueIfChanged.
                SetStringValueIfChanged(FIELDID_IfcRelSpaceBoundary_PhysicalOrVirtualBoundary, Value)
            End Set
        End Property

        Public Property InternalOrExternalBoundary As String
            Get
                Return GetStringValue(FIELDID_IfcRelSpaceBoundary_InternalOrExternalBoundary)
            End Get
            Set
                SetStringValueIfChanged(FIELDID_IfcRelSpaceBoundary_InternalOrExternalBoundary, Value)
            End Set
        End Property

#End Region

    End Class

End Namespace
