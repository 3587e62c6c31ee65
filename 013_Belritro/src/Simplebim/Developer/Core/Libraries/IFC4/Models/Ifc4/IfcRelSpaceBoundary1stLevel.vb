' Extends the space-boundary wrapper with one reference to a parent boundary of this same wrapper
' type, and is itself extended by IfcRelSpaceBoundary2ndLevel.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcRelSpaceBoundary1stLevel
        Inherits IfcRelSpaceBoundary

#Region "Constructors"

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        Public Sub New(model As Model)
            ' Calling MyBase.New(model) here would run IfcRelSpaceBoundary's model constructor and
            ' bind that table; the flag route skips it, so SetTable below picks this type's table.
            MyBase.New(True)
            Dim t As Table = model.Tables(TABLEID_IfcRelSpaceBoundary1stLevel)
            SetTable(t, False)
        End Sub

#End Region

#Region "Properties"

        Public Property ParentBoundary As IfcRelSpaceBoundary1stLevel
            Get
                ' A parent row that wraps to a plain IfcRelSpaceBoundary comes back as Nothing,
                ' while a second-level wrapper passes because it derives from this class.
                Return TryCast(Factory.GetWrapper(GetReferencedRow(FIELDID_IfcRelSpaceBoundary1stLevel_ParentBoundary)), IfcRelSpaceBoundary1stLevel)
            End Get
            Set
                SetReferencedRow(FIELDID_IfcRelSpaceBoundary1stLevel_ParentBoundary, Value.Row)
            End Set
        End Property

#End Region

    End Class

End Namespace
