Namespace DataModel.Columns
''' <summary>Provides concrete implementation for the string column.</summary>
''' <remarks>This class currently provides only a string, datetime or timespan column type. I.e. this class is not an aggregatable class.
'''      I.e. this column type is used in categories only. No summary aggregation is allowed.</remarks>
Public NotInheritable Class StringColumn
   Inherits ColumnBase

   Friend Sub New(ByVal identity As Identification.IdentityBase, ByVal parent As TableColumnCollection, ByVal keyValue As Integer)
       MyBase.New(identity, parent, keyValue)
       Me.SetColumnType(ColumnType.String)
   End Sub

   ''' <summary>
   ''' Holds whatever SetColumnType last stored; until that is called it keeps the enum's default
   ''' value.
   ''' </summary>
   Private _columnType As ColumnType

   ''' <summary>
   ''' Only String, Date, DateTime and TimeOfDay are accepted; any other type throws
   ''' ArgumentException and leaves the current type unchanged.
   ''' </summary>
   Friend Sub SetColumnType(ByVal type As ColumnType)
      Select Case type
         Case ColumnType.String
            _columnType = ColumnType.String
         Case ColumnType.Date
            _columnType = ColumnType.Date
         Case ColumnType.DateTime
            _columnType = ColumnType.DateTime
         Case ColumnType.TimeOfDay
            _columnType = ColumnType.TimeOfDay
         Case Else
            Throw New ArgumentException(My.Resources.ErrorStringNotValidColumnType & type.ToString(), My.Resources.ParamType)
      End Select
   End Sub

   ''' <summary>Gets the type of the column as string.</summary>
   Friend Overrides ReadOnly Property ColumnTypeAsString() As String
      Get
         Select Case _columnType
            Case ColumnType.DateTime
               Return My.Resources.DataTypeDateTime
            Case ColumnType.[Date]
               Return My.Resources.DataTypeDate
            Case ColumnType.TimeOfDay
               Return My.Resources.DataTypeTimeOfDay
            ' Covers String and also any value left before SetColumnType was called.
            Case Else
               Return My.Resources.DataTypeString
         End Select
      End Get
   End Property

   ''' <summary>Gets the type of the column.</summary>
   Public Overrides ReadOnly Property ColumnType() As ColumnType
      Get
         Return _columnType
      End Get
   End Property

   ''' <summary>Gets the aggregation type of this column instance. To define the way aggregation is done.</summary>
   ''' <value>The aggregation type. Not aggregationable column types return Single as aggregation type.</value>
   Public Overrides ReadOnly Property AggregationType As AggregationType
      Get
         Return AggregationType.Single
      End Get
   End Property

   ''' <summary>Gets if the column contains any information in any cell.</summary>
   Public ReadOnly Property ValueAvailability As ValueAvailablityType
      Get
         ' With no values at all, the row scan is skipped.
         If Not HasValues Then
            Return ValueAvailablityType.None
         End If

         Dim oneOrMoreHaveValues As Boolean = False
         Dim oneOrMoreHaveNoValues As Boolean = False

         For Each actRow In Table.Rows
            Dim cell = actRow.Cells(Key)
            ' Cells that are not Available and Available cells with a null or empty string both
            ' count as empty.
            If cell.Status = CellStatus.Available Then
               If Not String.IsNullOrEmpty(CType(cell.Value, CellValues.StringValue).Value) Then
                  oneOrMoreHaveValues = True
               Else
                  oneOrMoreHaveNoValues = True
               End If
            Else
               oneOrMoreHaveNoValues = True
            End If

            ' Once a filled and an empty cell have both been seen the answer can only be Some, so
            ' the scan stops early.
            If oneOrMoreHaveValues And oneOrMoreHaveNoValues Then
               Exit For
            End If
         Next

         If oneOrMoreHaveValues And oneOrMoreHaveNoValues Then
            Return ValueAvailablityType.Some
         End If

         If oneOrMoreHaveValues Then
            Return ValueAvailablityType.All
         End If

         ' Reached when no row holds text, including a table with no rows.
         Return ValueAvailablityType.None
      End Get
   End Property

   ''' <summary>Gets the distribution of the contained values.</summary>
   Public ReadOnly Property ValueDistribution As ValueDistributionType
      Get
         If Not HasValues Then
            Return ValueDistributionType.NoValues
         End If

         ' The set holds distinct non-empty strings with case-sensitive comparison; valueCount
         ' counts every non-empty cell.
         Dim theSet As New HashSet(Of String)
         Dim valueCount As Integer = 0
         For Each row In Table.Rows
            Dim theString As String
            Dim cell = row.Cells(Key)

            ' Unavailable and empty cells are skipped and never counted.
            If cell.Status <> CellStatus.Available Then
               Continue For
            End If

            theString = CType(cell.Value, CellValues.StringValue).Value
            If String.IsNullOrEmpty(theString) Then
               Continue For
            End If

            valueCount += 1
            If Not theSet.Contains(theString) Then
               theSet.Add(theString)
            End If
         Next

         If theSet.Count = 0 Then
            Return ValueDistributionType.NoValues
         End If

         ' SingleValue needs exactly one filled cell. Two cells both holding "A" give count 2 and
         ' set 1, so they fall through to MultipleValues. This is checked before UniqueValues
         ' because one value would also pass that test.
         If valueCount = 1 And theSet.Count = 1 Then
            Return ValueDistributionType.SingleValue
         End If

         ' "A","B","C" gives 3 = 3, so UniqueValues; "A","A","B" gives set 2 against count 3, so
         ' MultipleValues.
         If theSet.Count = valueCount Then
            Return ValueDistributionType.UniqueValues
         End If

         Return ValueDistributionType.MultipleValues
      End Get
   End Property

   ''' <summary>Gets a value indicating whether this instance represents a numeric column.</summary>
   ''' <value><c>true</c> if instance implements <see cref="IMeasureValueColumn"/> interface; <c>false</c> otherwise.</value>
   Public Overrides ReadOnly Property IsNumericColumn() As Boolean
      Get
         Return False
      End Get
   End Property

   ''' <summary>Gets a value indicating whether this instance represents a reference column.</summary>
   ''' <value><c>true</c> if instance implements <see cref="IReferenceColumn"/> interface; <c>false</c> otherwise.</value>
   Public Overrides ReadOnly Property IsReferenceColumn() As Boolean
      Get
         Return False
      End Get
   End Property

End Class

End Namespace
