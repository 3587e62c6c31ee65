Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>Definition of a table, consisting of rows and headings</summary>
''' <remarks>The table consists of a set of rows (IfcTableRow) with the IsHeading attribute set to false, and an
''' optional set of rows (IfcTableRow) with the IsHeading attribute set to true.
''' If the Heading attribute of the IfcPropertyTableValue is specified, the rows with IsHeading = TRUE are formatted
''' as row headings. Similar, if the Defining attribute of the IfcPropertyTableValue is specified, the rows with
''' IsHeading = TRUE are used as defining values.
''' If the Expression attribute of the IfcPropertyTableValue is specified then the values from both table columns
''' and rows should be used for constructing the expression.
''' In most cases the table has exactly 2 columns. If there are more than 2 columns identified as defining values, then they
''' will represent an n-tuple of defining values, e.g. a list of points (X,Y,Z,...). In this case, the list of defining values is
''' explicit, such that the defining values will form, after removing duplicate ntuples, a function, or the points will form a polyline.
''' If the expression is specified in combination with defining values, the values from the columns are aggregated in a list, and the
''' expression is evaluated for each entry in the list. Whether or not the values are ordered depends on the nature of the values
''' (strings, numbers, tuples).
''' Inverse attributes are:
''' NONE</remarks>
Public Class IfcTable
  Inherits Ifc2x3Base
  Public Sub New(row As Row)
    MyBase.New(row)
  End Sub
  Public Sub New(model As Model)
    MyBase.New()
    SetTable(model.Tables("IfcTable"), False)
  End Sub
  ''' <summary>Optional name for the table.</summary>
  Public Property Name As String
    Get
      Return GetStringValue(993808)
    End Get
    Set
      SetStringValueIfChanged(993808, Value)
    End Set
  End Property

  ''' <summary>Specification of the table rows. At least one row shall be specified.</summary>
  Public Property Rows As List(Of IfcTableRow)
    Get
      ' A new list is built on every read, so editing it leaves the model unchanged. Assign Rows
      ' to store a change.
      Dim result As New List(Of IfcTableRow)
      ' With no referenced rows the result is an empty list, never Nothing.
      Dim rowList = GetReferencedRowList(993852)
      If (rowList IsNot Nothing AndAlso rowList.Count > 0) Then
        For Each row As Row In rowList
          Dim wrapper = Factory.GetWrapper(row)
          ' Entries that do not wrap an IfcTableRow are dropped, so the count can be lower than
          ' the stored row count.
          If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcTableRow Then
            result.Add(DirectCast(wrapper, IfcTableRow))
          End If
        Next
      End If
      Return result
    End Get
    Set
      ' Row order follows Value. Value and each of its items must not be Nothing.
      Dim rowList As New List(Of Row)
      For Each item As IfcTableRow In Value
        rowList.Add(item.Row)
      Next
      ' An empty list is stored as given. The at-least-one-row rule in the summary is not checked
      ' here.
      SetReferencedRowList(993852, rowList)
    End Set
  End Property

End Class
End Namespace
