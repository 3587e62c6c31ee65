' Wraps an IfcQuantityLength row, reading LengthValue through the measure accessors and Formula
' through the string accessors, each by its column name.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcQuantityLength
    Inherits IfcPhysicalSimpleQuantity

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        ' The table is found by this exact name, which must match the model's key.
        Dim table As Table = model.Tables("IfcQuantityLength")
        SetTable(table, False)
    End Sub
#Region "LengthValue"

    ''' <summary>
    ''' Typed Double? so the property can carry Nothing as well as a number.
    ''' </summary>
    Public Property LengthValue() As Double?
        Get
            Return GetMeasureValue("LengthValue")
        End Get
        Set
            SetMeasureValueIfChanged("LengthValue", value)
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
