Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary>IfcRoundedRectangleProfileDef class of IFC4 data model. Inherits from IfcRectangleProfileDef.</summary>
Public Class IfcRoundedRectangleProfileDef
    Inherits IfcRectangleProfileDef

    ''' <summary>Instantiate IfcRoundedRectangleProfileDef wrapper using data from a Row, usually supplied by a instance IfcRoundedRectangleProfileDef component</summary>
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>Instantiate IfcRoundedRectangleProfileDef wrapper using default values, used to create new instance of component IfcRoundedRectangleProfileDef</summary>
    Public Sub New(model As Model)
        ' True only picks the base constructor that takes no row; the table is bound below.
        MyBase.New(True)

        Dim table As Table = model.Tables(TableNames.IfcRoundedRectangleProfileDef)
        SetTable(table, False)
    End Sub

    'region Properties

    ''' <summary>
    ''' The RoundingRadius defines the radius of the circular arc, all four corners of the rectangle are rounded with the same radius.
    ''' </summary>
    Public Property RoundingRadius As Double?
        Get
            ' Double? lets the property carry no value.
            Return GetMeasureValue(AttributeNames.RoundingRadius)
        End Get
        Set(value As Double?)
            ' The value is passed on as given. Nothing here checks that it is positive or smaller
            ' than the rectangle's sides.
            SetMeasureValueIfChanged(AttributeNames.RoundingRadius, value)
        End Set
    End Property

    'endregion

End Class
End Namespace
