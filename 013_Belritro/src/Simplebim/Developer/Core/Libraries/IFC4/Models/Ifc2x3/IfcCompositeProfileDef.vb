' Wraps a row as a composite profile that holds a list of IfcProfileDef wrappers, stored as
' referenced rows at attribute 13, plus an optional Label stored as text at attribute 14. Each
' read of Profiles rebuilds a list from the stored rows via Factory. Each write replaces the
' stored rows with those of the given objects. The model constructor runs the base's Boolean
' constructor before attaching to table 26.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcCompositeProfileDef
Inherits IfcProfileDef

#Region "Entities"
#Region "ENTITY DEFINITIONS"
    '# IFCCOMPOSITEPROFILEDEF: SUBTYPE OF (IFCPROFILEDEF);
#End Region
#Region "ATTRIBUTE DEFINITIONS"
    '# Profiles             : LIST [2:?] OF IfcProfileDef;
    '# Label                : optional IfcLabel;
#End Region
#End Region

#Region "Constructors for Creating"
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table = model.Tables(26)
        SetTable(table, False)
    End Sub
#End Region

#Region "Row attributes"

#Region "IfcReferencing"

    Public Property Profiles As List(Of IfcProfileDef)
        Get
            ' Because a new list is returned, changes made to it are kept only after the list is
            ' assigned back through the setter.
            Dim res As New List(Of IfcProfileDef)
            Dim rowList = GetReferencedRowList(13)
            If rowList IsNot Nothing AndAlso rowList.Count > 0 Then
                For Each row As Row In rowList
                    Dim obj As Ifc2x3Base = Factory.GetWrapper(row)
                    If obj IsNot Nothing AndAlso TypeOf obj Is IfcProfileDef Then res.Add(DirectCast(obj, IfcProfileDef))
                Next
            End If
            Return res
        End Get
        Set(value As List(Of IfcProfileDef))
            ' Any number of profiles, including none, is written as given, in the order of value;
            ' value must not be Nothing.
            Dim rows As New List(Of Row)
            For Each obj In value
                rows.Add(obj.Row)
            Next
            SetReferencedRowList(13, rows)
        End Set
    End Property

#End Region

#Region "IfcAttribute"
    Public Property Label As String
        Get
            Return GetStringValue(14)
        End Get
        Set(value As String)
            SetStringValueIfChanged(14, value)
        End Set
    End Property
#End Region

#End Region

End Class
End Namespace
