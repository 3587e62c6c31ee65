Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Pairs a distribution curve name with its IfcLightDistributionData rows, one per main plane.
    ''' </summary>
    Public Class IfcLightIntensityDistribution
        Inherits Ifc4Base

#Region "Constructors"
        ''' <summary>
        ''' Initializes an instance of the IfcLightIntensityDistribution with the given row. Use this constructor 
        ''' if you are adding instance data to an existing model.
        ''' </summary>
        ''' <param name="row">Row of an IfcLightIntensityDistribution table.</param>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of IfcLightIntensityDistribution class and adds it to supplied model. Use this constructor
        ''' if you are creating a new model from scratch.
        ''' </summary>
        ''' <param name="model">Model to which the instance will be added.</param>
        Public Sub New(model As Model)
            ' Like IfcLightDistributionData, this names no base constructor, so Ifc4Base's
            ' parameterless one runs first.
            SetTable(model.Tables("IfcLightIntensityDistribution"), False)
        End Sub
#End Region

        ''' <summary>
        ''' Gets or sets the LightDistributionCurve (attribute).
        ''' </summary>
        Public Property LightDistributionCurve() As String
            Get
                Return GetStringValue("LightDistributionCurve")
            End Get
            Set(value As String)
                SetStringValueIfChanged("LightDistributionCurve", value)
            End Set
        End Property

        Public Property DistributionData() As List(Of IfcLightDistributionData)
            Get
                ' Never returns Nothing: an empty list comes back when no rows are referenced, and
                ' rows that wrap another type are skipped. The list is built fresh, so adding to
                ' it does not change the model.
                Dim lst As New List(Of IfcLightDistributionData)
                Dim rowLst = GetReferencedRowList("DistributionData")

                If (rowLst IsNot Nothing AndAlso rowLst.Count > 0) Then
                    Dim wrp As Ifc4Base
                    For Each row As Row In rowLst
                        wrp = Factory.GetWrapper(row)
                        If (wrp IsNot Nothing AndAlso TypeOf wrp Is IfcLightDistributionData) Then
                            lst.Add(TryCast(wrp, IfcLightDistributionData))
                        End If
                    Next
                End If
                Return lst
            End Get
            Set(value As List(Of IfcLightDistributionData))
                Dim rowLst As New List(Of Row)

                ' Passing Nothing throws, because For Each needs a list. Rows are passed on in the
                ' order of value, and an empty list passes no rows.
                For Each light In value
                    rowLst.Add(light.Row)
                Next

                SetReferencedRowList("DistributionData", rowLst)
            End Set
        End Property

    End Class

End Namespace
