' Wraps a single Ifc4IrregularTimeSeriesValue row and exposes its time stamp as a string.
' IfcIrregularTimeSeries holds these rows as its value list.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcIrregularTimeSeriesValue
    Inherits Ifc4Base
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    Public Sub New(ByVal model As Model)

        Me.SetTable(model.Tables("Ifc4IrregularTimeSeriesValue"), False)
    End Sub
#Region "Public Properties"
    ''' <summary>
    ''' The time stamp is stored and returned as plain text, with no parsing or format check here.
    ''' </summary>
    Public Property TimeStamp() As String
        Get
            Return Me.GetStringValue("TimeStamp")
        End Get
        Set
            Me.SetStringValueIfChanged("TimeStamp", Value)
        End Set
    End Property

#End Region
End Class
End Namespace
