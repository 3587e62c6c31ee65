' Wraps a relationship row that links one time series to a list of other referenced objects.
' ReferencedTimeSeries is a single row reference that is narrowed to IfcTimeSeries on read.
' TimeSeriesReferences is a row list that is wrapped element by element. Both setters store the
' rows taken from the given wrappers.
Option Explicit On

Imports System.Collections.Generic
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


    ''' <summary>
    ''' IfcTimeSeriesReferenceRelationship
    ''' </summary>
    Public Class IfcTimeSeriesReferenceRelationship
        Inherits Ifc2x3Base

        ''' <summary>
        ''' Standard constructor for bound DataModel-Rows.
        ''' </summary>
        Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Constructor for a standalone object 
        ''' not bound to a Model.
        ''' </summary>
        Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
            Dim table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables(CInt(ObjectType.IfcTimeSeriesReferenceRelationship))
            Me.SetTable(table, False)
        End Sub

        ''' <summary>
        ''' IfcTimeSeriesReferenceRelationship.ReferencedTimeSeries
        ''' </summary>
        Public Property ReferencedTimeSeries As IfcTimeSeries
            Get
                Dim result As IfcTimeSeries = Nothing
                Dim wrapper As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow(CInt(IfcTimeSeriesReferenceRelationshipAttribute.ReferencedTimeSeries)))
                ' When the wrapper is Nothing or is not an IfcTimeSeries, the getter returns
                ' Nothing instead of failing the cast.
                If Not (wrapper Is Nothing) AndAlso TypeOf (wrapper) Is IfcTimeSeries Then
                    result = CType(wrapper, IfcTimeSeries)
                End If
                Return result
            End Get
            Set(value As IfcTimeSeries)
                ' The value must be non-Nothing, since its Row is read.
                SetReferencedRow(CInt(IfcTimeSeriesReferenceRelationshipAttribute.ReferencedTimeSeries), value.Row)
            End Set
        End Property

        ''' <summary>
        ''' IfcTimeSeriesReferenceRelationship.TimeSeriesReferences
        ''' </summary>
        Public Property TimeSeriesReferences As List(Of Ifc2x3Base)
            Get
                ' A fresh list is returned on every read, so edits to it reach the model only when
                ' the list is assigned back.
                Dim result As New List(Of Ifc2x3Base)
                Dim rows As List(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row) = GetReferencedRowList(CInt(IfcTimeSeriesReferenceRelationshipAttribute.TimeSeriesReferences))
                If Not (rows Is Nothing) AndAlso rows.Count > 0 Then
                    For Each row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row In rows
                        Dim wrapper As Ifc2x3Base = Factory.GetWrapper(row)
                        ' Because wrapper is already typed Ifc2x3Base, this check passes for every
                        ' non-Nothing wrapper, and only Nothing entries are dropped. Two rows
                        ' where one gives Nothing produce a one-item list.
                        If Not (wrapper Is Nothing) AndAlso TypeOf (wrapper) Is Ifc2x3Base Then
                            result.Add(wrapper)
                        End If
                    Next row
                End If
                Return result
            End Get
            Set(value As List(Of Ifc2x3Base))
                ' The whole reference list is replaced. An empty value list stores no references,
                ' and each item must be non-Nothing.
                Dim rows As New List(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
                For Each item As Ifc2x3Base In value
                    rows.Add(item.Row)
                Next
                SetReferencedRowList(CInt(IfcTimeSeriesReferenceRelationshipAttribute.TimeSeriesReferences), rows)
            End Set
        End Property


    End Class


End Namespace
