' Wraps a data-model row as a light intensity distribution, holding a curve name as a string and a
' list of referenced distribution data rows. The class declares no fields, and each property reads
' or writes the row through base-class helpers keyed by HyperLink column identifiers.
Option Explicit On
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.Migration

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' Describes light source intensity distribution.
    ''' </summary>
    Public Class IfcLightIntensityDistribution
        Inherits Ifc2x3Base

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Binds a new wrapper to the model's light intensity distribution table instead of to an
        ''' existing row.
        ''' </summary>
        Public Sub New(ByVal model As DataCube.DataModel.Model)
            Dim table As Table = model.Tables.Item(HyperLink.LightIntensityDistributionTable)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Specifies the variation in photometric data for the application purpose of this class.
        ''' </summary>
        Public Property LightDistributionCurve() As String
            Get
                Return GetStringValue(HyperLink.LightIntensityDistribution_LightDistributionCurve)
            End Get
            Set(ByVal Value As String)
                SetStringValueIfChanged(HyperLink.LightIntensityDistribution_LightDistributionCurve, Value)
            End Set
        End Property


        ''' <summary>
        ''' List of intensities for particular plane measurement.
        ''' </summary>
        Public Property DistributionData() As List(Of IfcLightDistributionData)
            Get
                ' Each read builds a fresh list, so changes made to it reach the model only when
                ' the list is assigned back through the setter.
                Dim Result As New List(Of IfcLightDistributionData)
                Dim rows = GetReferencedRowList(HyperLink.LightIntensityDistribution_DistributionData)

                ' A missing or empty reference list yields an empty list, never Nothing.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    For Each row As Row In rows
                        Dim w As Ifc2x3Base = GetWrapper(row)
                        ' Referenced rows whose wrapper is not IfcLightDistributionData are
                        ' skipped, so the result can hold fewer items than the stored references.
                        If w IsNot Nothing AndAlso TypeOf w Is IfcLightDistributionData Then
                            Result.Add(DirectCast(w, IfcLightDistributionData))
                        End If
                    Next
                End If

                Return Result
            End Get
            Set(Value As List(Of IfcLightDistributionData))
                Dim rows As New List(Of Row)

                For Each item As IfcLightDistributionData In Value
                    rows.Add(item.Row)
                Next

                ' Replaces the whole reference list with the items' rows in the given order.
                SetReferencedRowList(HyperLink.LightIntensityDistribution_DistributionData, rows)
            End Set
        End Property

    End Class

End Namespace
