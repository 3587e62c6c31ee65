' Wraps an IfcQuantityCount row; CountValue goes through the same measure accessors as the area
' and length quantities, and Formula through the string accessors.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcQuantityCount
    Inherits IfcPhysicalSimpleQuantity

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        ' The table is found by this exact name, which must match the model's key.
        Dim table As Table = model.Tables("IfcQuantityCount")
        SetTable(table, False)
    End Sub
#Region "CountValue"

    ''' <summary>
    ''' A count is still held as Double?, so callers read a nullable floating value, not an integer.
    ''' </summary>
    Public Property CountValue() As Double?
        Get
            Return GetMeasureValue("CountValue")
        End Get
        Set
            SetMeasureValueIfChanged("CountValue", value)
        End Set
    End Property

#End Region

#Region "Formula"

    Public Property Formula() As String
        Get
            Return GetStringValue("Formula")
        End Get
        Set
            SetStringValueIfChanged("Formula", value)
        End Set
    End Property

#End Region

End Class

End Namespace
