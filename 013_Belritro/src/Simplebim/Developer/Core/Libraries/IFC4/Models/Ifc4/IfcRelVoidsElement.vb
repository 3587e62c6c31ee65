' Wraps a relationship row holding two single references, one to an IfcElement and one to an
' IfcFeatureElementSubtraction. Both properties read through Factory.GetWrapper with TryCast and
' write the given wrapper's Row, so a stored row of an unexpected type reads back as Nothing.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcRelVoidsElement
        Inherits IfcRelDecomposes

#Region "Constructors"

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            ' The flag constructor is used instead of a model constructor, so SetTable below alone
            ' picks this type's table.
            MyBase.New(True)
            Dim t As Table = model.Tables(TABLEID_IfcRelVoidsElement)
            SetTable(t, False)
        End Sub

#End Region

#Region "Properties"

        Public Property RelatingBuildingElement As IfcElement
            Get
                Return TryCast(Factory.GetWrapper(GetReferencedRow(FIELDID_IfcRelVoidsElement_RelatingBuildingElement)), IfcElement)
            End Get
            Set
                ' Setting Nothing fails at Value.Row with NullReferenceException, so this setter
                ' cannot clear the reference.
                SetReferencedRow(FIELDID_IfcRelVoidsElement_RelatingBuildingElement, Value.Row)
            End Set
        End Property

        Public Property RelatedOpeningElement As IfcFeatureElementSubtraction
            Get
                ' A referenced row that wraps to a non-subtraction type reads as Nothing rather
                ' than raising a cast error.
                Return TryCast(Factory.GetWrapper(GetReferencedRow(FIELDID_IfcRelVoidsElement_RelatedOpeningElement)), IfcFeatureElementSubtraction)
            End Get
            Set
                SetReferencedRow(FIELDID_IfcRelVoidsElement_RelatedOpeningElement, Value.Row)
            End Set
        End Property

#End Region

    End Class

End Namespace
