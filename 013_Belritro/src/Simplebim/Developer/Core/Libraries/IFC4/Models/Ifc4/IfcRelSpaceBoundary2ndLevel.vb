' Adds to the first-level boundary wrapper one reference to a corresponding boundary of the same
' second-level type.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcRelSpaceBoundary2ndLevel
        Inherits IfcRelSpaceBoundary1stLevel

#Region "Constructors"

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            ' MyBase.New(True) lands in IfcRelSpaceBoundary1stLevel's protected flag constructor,
            ' which chains up without either boundary class binding a table, so the SetTable call
            ' below decides it.
            MyBase.New(True)
            Dim t As Table = model.Tables(TABLEID_IfcRelSpaceBoundary2ndLevel)
            SetTable(t, False)
        End Sub

#End Region

#Region "Properties"

        Public Property CorrespondingBoundary As IfcRelSpaceBoundary2ndLevel
            Get
                ' Only a wrapper that is IfcRelSpaceBoundary2ndLevel or derives from it survives
                ' the TryCast; a first-level wrapper yields Nothing.
                Return TryCast(Factory.GetWrapper(GetReferencedRow(FIELDID_IfcRelSpaceBoundary2ndLevel_CorrespondingBoundary)), IfcRelSpaceBoundary2ndLevel)
            End Get
            Set
                SetReferencedRow(FIELDID_IfcRelSpaceBoundary2ndLevel_CorrespondingBoundary, Value.Row)
            End Set
        End Property

#End Region

    End Class

End Namespace
