Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Xunit

' Parts 017 and 026 build identity names from ColumnType.ToString; a second name for a value
' (e.g. StringField = [String]) makes Mono print that name instead.
Public Class ColumnTypeNameTests

    <Fact>
    Public Sub ColumnTypeNamesAreTheMemberNames()
        Assert.Equal("String", ColumnType.String.ToString())
        Assert.Equal("Double", ColumnType.Double.ToString())
    End Sub

End Class
