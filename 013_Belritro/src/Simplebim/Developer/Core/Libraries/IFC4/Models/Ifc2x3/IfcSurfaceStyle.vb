' Wraps a surface style row with a Side string and a mixed Styles list. Styles can hold wrappers
' of any Ifc2x3Base type, so callers must test the type of each element themselves.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcSurfaceStyle
    Inherits IfcPresentationStyle

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub


    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(Ifc2x3Tables.SurfaceStyle)
        Me.SetTable(table, False)
    End Sub

    Public Property Side() As String
        Get
            Return Me.GetStringValue("Side")
        End Get
        Set(ByVal value As String)
            Me.SetStringValueIfChanged("Side", value)
        End Set
    End Property
    Public Property Styles() As List(Of Ifc2x3Base)
        Get
            Dim styleList As New List(Of Ifc2x3Base)
            Dim relationshipList As List(Of Row) = Me.GetReferencedRowList("Styles")
            If Not relationshipList Is Nothing AndAlso relationshipList.Count > 0 Then
                For Each relationship As Row In relationshipList
                    ' There is no TryCast here, so every wrapper that is not Nothing is kept
                    ' whatever its type, unlike the typed list in IfcStyledItem.
                    Dim relationshipObject As Ifc2x3Base = Factory.GetWrapper(relationship)
                    If Not relationshipObject Is Nothing Then styleList.Add(relationshipObject)
                Next
            End If
            Return styleList
        End Get
        Set(ByVal value As List(Of Ifc2x3Base))
            ' The stored references are replaced by the rows of the given list, in the same order;
            ' value must not be Nothing, and an element that is Nothing throws when its Row is
            ' read.
            Dim rowList As New List(Of Row)
            For Each item In value
                rowList.Add(item.Row)
            Next
            Me.SetReferencedRowList("Styles", rowList)
        End Set
    End Property
End Class
End Namespace
