''' <summary>
''' Specifies the type of the <see cref="CellValue"/> to be aggregated.
''' </summary>
Public Enum AggregationType
	''' <summary>
	''' Zero is the default for an unset field, so unset values read as Unknown.
	''' </summary>
	Unknown = 0
	[Single] = 1
	List = 2
End Enum
