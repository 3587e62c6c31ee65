' Wraps a row of a model's IfcMaterialProfileSet table and maps its columns to typed properties.
' Name and description use the base class's string helpers. The profile list and the composite
' profile are stored as referenced rows and come back as wrappers built by Factory. Writes hand
' the wrappers' rows back to the base class.
Imports System.Collections.Generic
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Exceptions
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary>
''' Template generated class to wrap a DataModel.Row object with IFC4 concepts
''' </summary>
Public Class IfcMaterialProfileSet
    Inherits IfcMaterialDefinition

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        ' No Row is adopted here; the wrapper is tied to the table found under the
        ' IfcMaterialProfileSet key of model.Tables.
        Dim tdef As Table = model.Tables!IfcMaterialProfileSet
        SetTable(tdef, False)
    End Sub

    ''' <summary>
    ''' Map property to table IfcMaterialProfileSet, Name
    ''' </summary>
    Public Property Name As String
        Get
            Return GetStringValue("Name")
        End Get
        Set(value As String)
            SetStringValueIfChanged("Name", value)
        End Set
    End Property

    ''' <summary>
    ''' Map property to table IfcMaterialProfileSet, Description
    ''' </summary>
    Public Property Description As String
        Get
            Return GetStringValue("Description")
        End Get
        Set(value As String)
            SetStringValueIfChanged("Description", value)
        End Set
    End Property

    ''' <summary>
    ''' Map property to table IfcMaterialProfileSet, MaterialProfiles
    ''' </summary>
    Public Property MaterialProfiles As List(Of IfcMaterialProfile)
        Get
            Dim list As New List(Of IfcMaterialProfile)()
            Dim rowl = GetReferencedRowList("MaterialProfiles")
            ' A Nothing or empty reference list yields an empty list, not Nothing, so callers can
            ' enumerate the result directly.
            If rowl IsNot Nothing AndAlso rowl.Count > 0 Then
                For Each r In rowl
                    Dim w1 = Factory.GetWrapper(r)
                    ' Wrappers of another type are left out without error, so the result can be
                    ' shorter than the stored row list.
                    If w1 IsNot Nothing AndAlso TypeOf (w1) Is IfcMaterialProfile Then list.Add(CType(w1, IfcMaterialProfile))
                Next
            End If
            Return list
        End Get
        Set(value As List(Of IfcMaterialProfile))
            Dim rows As New List(Of Row)()
            ' Each item's Row is read, so value and its items must not be Nothing; the list order
            ' is kept in the stored rows.
            For Each r In value
                rows.Add(r.Row)
            Next
            SetReferencedRowList("MaterialProfiles", rows)
        End Set
    End Property

    ''' <summary>
    ''' Map property to table IfcMaterialProfileSet, CompositeProfile
    ''' </summary>
    Public Property CompositeProfile As IfcCompositeProfileDef
        Get
            Dim w1 = Factory.GetWrapper(GetReferencedRow("CompositeProfile"))
            ' Returns Nothing both when Factory gives no wrapper and when the wrapper is not an
            ' IfcCompositeProfileDef.
            If w1 IsNot Nothing AndAlso TypeOf (w1) Is IfcCompositeProfileDef Then Return CType(w1, IfcCompositeProfileDef)
            Return Nothing
        End Get
        Set(value As IfcCompositeProfileDef)
            ' value must not be Nothing, since its Row is read before the reference is set.
            SetReferencedRow("CompositeProfile", value.Row)
        End Set
    End Property

End Class
End Namespace
