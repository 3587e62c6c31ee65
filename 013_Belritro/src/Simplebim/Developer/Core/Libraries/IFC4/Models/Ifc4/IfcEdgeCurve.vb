' Extends the edge wrapper with a geometry curve, stored as a row reference, and a nullable
' SameSense flag kept in its own column. Creation from a model uses the edge's protected Boolean
' constructor.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcEdgeCurve
    Inherits IfcEdge

#Region "CONSTRUCTORS"
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim t = model.Tables(TABLE_IFCEDGECURVE)
        SetTable(t, False)
    End Sub
#End Region

#Region "PROPERTIES"
    Public Property EdgeGeometry As IfcCurve
        Get
            ' Returns Nothing if the referenced row's wrapper is not an IfcCurve, because of
            ' TryCast.
            Return TryCast(Factory.GetWrapper(GetReferencedRow(COL_IFCEDGECURVE_EDGEGEOMETRY)), IfcCurve)
        End Get
        Set(ByVal value As IfcCurve)
            ' Passing Nothing fails on value.Row before anything is stored.
            SetReferencedRow(COL_IFCEDGECURVE_EDGEGEOMETRY, value.Row)
        End Set
    End Property

    ''' <summary>
    ''' Boolean? allows a third, unset state besides True and False.
    ''' </summary>
    Public Property SameSense As Boolean?
        Get
            Return GetBooleanValue(COL_IFCEDGECURVE_SAMESENSE)
        End Get
        Set(ByVal value As Boolean?)
            SetBooleanValueIfChanged(COL_IFCEDGECURVE_SAMESENSE, value)
        End Set
    End Property
#End Region

End Class
End Namespace
