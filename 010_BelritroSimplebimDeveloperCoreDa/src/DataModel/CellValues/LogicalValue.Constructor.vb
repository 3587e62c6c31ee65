Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports System.IO
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel.CellValues

    ''' <summary>Represents an logical value.</summary>
    Partial Public NotInheritable Class LogicalValue
        Inherits CellValueSingle

        ''' <summary>
        ''' The only field shown in this part of the class, and the only code shown that sets it is
        ''' the constructor below.
        ''' </summary>
        Private _value As LogicalType


        ''' <summary>Initializes new instance</summary>
        Public Sub New(ByVal value As LogicalType)
            ' The argument is stored as given, with no check or conversion.
            _value = value
        End Sub









    End Class

End Namespace
