' Wraps a row as a complex property with a UsageName, stored as text in attribute 261, and a list
' of nested IfcProperty objects referenced through the row list at attribute 278. Reading
' HasProperties turns each referenced row into a wrapper via Factory and keeps only IfcProperty
' results. Writing HasProperties replaces the stored list with the rows of the given objects, in
' order. The model constructor runs the base's Boolean constructor before attaching to table 56.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcComplexProperty
Inherits IfcProperty

#Region "Entities"
#Region "ENTITY DEFINITIONS"
    '# IFCCOMPLEXPROPERTY: SUBTYPE OF (IFCPROPERTY);
#End Region
#Region "ATTRIBUTE DEFINITIONS"
    '# UsageName            : IfcIdentifier
    '# HasProperties        : IFCPROPERTY LIST [1:?]
#End Region
#End Region

#Region "Constructors for Creating"
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table = model.Tables(56)
        SetTable(table, False)
    End Sub
#End Region

#Region "Row attributes"

#Region "IfcAttribute"

    Public Property UsageName As String
        Get
            Return GetStringValue(261)
        End Get
        Set(value As String)
            SetStringValueIfChanged(261, value)
        End Set
    End Property

#End Region

#Region "IFCReferencing"

    Public Property HasProperties As List(Of IfcProperty)
        Get
            ' Built fresh on each read and never Nothing: an absent or empty row list gives an
            ' empty list.
            Dim res As New List(Of IfcProperty)
            Dim rowList = GetReferencedRowList(278)
            If rowList IsNot Nothing AndAlso rowList.Count > 0 Then
                For Each row As Row In rowList
                    Dim obj As Ifc2x3Base = Factory.GetWrapper(row)
                    If obj IsNot Nothing AndAlso TypeOf obj Is IfcProperty Then res.Add(DirectCast(obj, IfcProperty))
                Next
            End If
            Return res
        End Get
        Set(value As List(Of IfcProperty))
            Dim rows As New List(Of Row)
            ' Each element's Row is taken directly, so neither value nor any of its elements may
            ' be Nothing.
            For Each obj As IfcProperty In value
                rows.Add(obj.Row)
            Next
            SetReferencedRowList(278, rows)
        End Set
    End Property

#End Region

#End Region

End Class
End Namespace
