' Keeps a named layer together with the distinct references assigned to it. References go in one
' at a time through a duplicate check, or the whole list is swapped in at once. Two instances are
' equal when their layer names match, whatever references they hold, so a hash-based collection
' keeps one entry per name.
Option Strict On
Option Explicit On
Option Infer On

Imports Belritro.Simplebim.Developer.Core.DataCube

Imports System.ComponentModel
Imports System.Drawing.Design
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues


Namespace Belritro.Simplebim.Developer.Core.Modules.IFC4Dedravarex

    Public Class layerAssignment

        Private layerNameValue As String
        ''' <summary>
        ''' Starts empty, so AddReference works without SetReferences having been called.
        ''' </summary>
        Private referenceList As New List(Of ReferenceValue)

        Friend Sub New(ByVal name As String)
            layerNameValue = name
        End Sub

        ''' <summary>
        ''' The target layer name.
        ''' </summary>
        ''' <remarks></remarks>
        Friend ReadOnly Property LayerName As String
            Get
                Return layerNameValue
            End Get
        End Property

        Friend Sub AddReference(ByVal target As ReferenceValue)
            ' List.Contains compares with Equals in a linear scan, so each add costs time in
            ' proportion to the list length.
            If Not Me.References.Contains(target) Then
                Me.References.Add(target)
            End If
        End Sub

        ''' <summary>
        ''' Returns the stored list itself, so items added here skip the duplicate check in
        ''' AddReference.
        ''' </summary>
        Friend ReadOnly Property References As List(Of ReferenceValue)
            Get
                Return referenceList
            End Get
        End Property

        Friend Sub SetReferences(ByVal value As List(Of ReferenceValue))
            ' Keeps the caller's list instance, and its contents are not checked for duplicates.
            referenceList = value
        End Sub

        Public Overrides Function GetHashCode() As Integer
            ' Nothing and "" both hash to 0, which matches Equals, because VB's = treats those two
            ' strings as equal.
            If Not String.IsNullOrEmpty(Me.LayerName) Then
                Return Me.LayerName.GetHashCode()
            End If

            Return 0
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If Not obj Is Nothing AndAlso TypeOf obj Is layerAssignment Then
                With CType(obj, layerAssignment)
                    ' Only the names are compared, and the reference lists are ignored.
                    If Me.LayerName = .LayerName Then
                        Return True
                    End If
                End With
            End If
            Return False
        End Function

    End Class

End Namespace
