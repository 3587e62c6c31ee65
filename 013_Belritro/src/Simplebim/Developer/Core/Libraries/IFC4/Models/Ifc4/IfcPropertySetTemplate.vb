' Wraps one IfcPropertySetTemplate row as a typed object with two string columns and a reference
' list to IfcPropertyTemplate wrappers, which is rebuilt from rows on every read and written back
' whole on every assignment.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcPropertySetTemplate
    Inherits IfcPropertyTemplateDefinition

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        ' The table is looked up by this exact name, so it must match the key the model uses.
        Dim table As Table = model.Tables("IfcPropertySetTemplate")
        SetTable(table, False)
    End Sub
#Region "TemplateType"

    Public Property TemplateType() As String
        Get
            Return GetStringValue("TemplateType")
        End Get
        Set
            SetStringValueIfChanged("TemplateType", value)
        End Set
    End Property

#End Region

#Region "ApplicableEntity"

    Public Property ApplicableEntity() As String
        Get
            Return GetStringValue("ApplicableEntity")
        End Get
        Set
            SetStringValueIfChanged("ApplicableEntity", value)
        End Set
    End Property

#End Region

    Public Property HasPropertyTemplates() As List(Of IfcPropertyTemplate)
        Get
            ' A fresh list is built on each read, so editing the returned list does not change the
            ' model until it is assigned back.
            Dim result As New List(Of IfcPropertyTemplate)
            Dim rows As List(Of Row) = GetReferencedRowList("HasPropertyTemplates")
            Dim objH As Ifc4Base
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                For Each row As Row In rows
                    objH = Factory.GetWrapper(row)
                    ' Rows whose wrapper is Nothing or not an IfcPropertyTemplate are dropped;
                    ' three referenced rows with one wrapping to another type give a list of two.
                    If objH IsNot Nothing AndAlso TypeOf objH Is IfcPropertyTemplate Then
                        result.Add(CType(objH, IfcPropertyTemplate))
                    End If
                Next
            End If
            Return result
        End Get
        Set
            ' Replaces the whole reference list with the given wrappers' rows in order; value must
            ' not be Nothing, since For Each over Nothing throws.
            Dim rows As New List(Of Row)
            For Each obj As IfcPropertyTemplate In value
                rows.Add(obj.Row)
            Next
            SetReferencedRowList("HasPropertyTemplates", rows)
        End Set
    End Property

End Class

End Namespace
