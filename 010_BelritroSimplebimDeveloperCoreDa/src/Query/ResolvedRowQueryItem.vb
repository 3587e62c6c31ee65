Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Query
  Partial Public Class ResolvedRowQueryItem
    Inherits RowQueryItem
    ''' <summary>
    ''' Keeps record of all referenced values
    ''' </summary>
    Private ReadOnly _referencedValues As HashSet(Of ReferenceValue)

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ResolvedRowQueryItem"/> class.
    ''' </summary>
    ''' <param name="rows"></param>
    Public Sub New(rows As IEnumerable(Of DataModel.Row))
      _referencedValues = New HashSet(Of ReferenceValue)()
      For Each row In rows
        ' A row passed more than once is stored only once, so the count and the serialized list
        ' hold each table and row key pair a single time.
        If Not _referencedValues.Contains(row.Reference) Then
          _referencedValues.Add(row.Reference)
        End If
      Next
    End Sub

    ''' <summary>
    ''' Gets references to the <see cref="DataModel.Row"/> rows that match the definition of the current
    ''' query item in a certain <see cref="DataModel.Model"/>. Resolves the reference values to 
    ''' <see cref="DataModel.Row"/>
    ''' </summary>
    ''' <param name="model"></param>
    ''' <returns></returns>
    Public Function Rows(model As DataModel.Model) As RowReadOnlyCollection
      Dim result As New RowCollection()
      Dim lastTable As DataModel.Table = Nothing
      Dim lastRow As DataModel.Row = Nothing
      ' Hash set order is not defined, so the result need not follow the input order and
      ' consecutive references may switch tables.
      For Each reference In _referencedValues
        ' The table is looked up again only when the table key differs from the previous
        ' reference's.
        If lastTable Is Nothing OrElse lastTable.KeyValue <> reference.TableKeyValue Then
          lastTable = model.Tables.Item(reference.TableKeyValue)
        End If
        ' If the table lookup yields Nothing or the row key is not found, the reference adds
        ' nothing, so the result may be shorter than the stored set.
        If lastTable IsNot Nothing AndAlso lastTable.TryGetRow(reference.RowKeyValue, lastRow) Then
          result.Add(lastRow)
        End If
      Next
      Return result.AsReadOnly()
    End Function

    ''' <inheritdoc />
    Friend Overrides Sub AppendToStreamAsSubSection(section As StreamSectionWriter)
      Dim writer As New StreamSectionWriter(57, section)
      ' Write the references
      writer.Write(_referencedValues.Count)
      For Each reference In _referencedValues
        writer.Write(reference.TableKeyValue)
        writer.Write(reference.RowKeyValue)
      Next
      writer.Dispose()
    End Sub

    ''' <inheritdoc />
    Friend Overrides Function EqualsInternal(other As QueryItemBase) As Boolean
      If TypeOf other Is ResolvedRowQueryItem Then
        Dim otherResolvedRowQueryItem As ResolvedRowQueryItem =
          CType(other, ResolvedRowQueryItem)

        ' With equal counts, finding every item in the other set means both hold the same
        ' references, whatever their order.
        If _referencedValues.Count = otherResolvedRowQueryItem._referencedValues.Count Then
          For Each item In _referencedValues
            If Not otherResolvedRowQueryItem._referencedValues.Contains(item) Then
              Return False
            End If
          Next
          Return True
        End If
      End If

      Return False
    End Function

    ''' <inheritdoc />
    Public Overrides Function Clone() As QueryItemBase
      Dim result As New ResolvedRowQueryItem(Enumerable.Empty(Of DataModel.Row)())

      ' The clone gets its own set holding the same references.
      For Each reference In _referencedValues
        result._referencedValues.Add(reference)
      Next

      Return result
    End Function
  End Class
End Namespace
