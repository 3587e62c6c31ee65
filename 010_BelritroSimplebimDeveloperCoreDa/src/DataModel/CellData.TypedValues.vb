' Gives CellData one typed property for each value kind (logical, string, integer, double), and
' each can be set without affecting the others.
Imports System.Diagnostics.CodeAnalysis
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace DataModel

    Partial Public Class CellData
        Public Property LogicalValue As LogicalValue
        Public Property StringValue As StringValue
        Public Property IntegerValue As IntegerValue
        Public Property DoubleValue As DoubleValue
    End Class

End Namespace
