Namespace CoreHelper
    ''' <summary>
    ''' A list of Int32 identifiers (column and row ids of the spreadsheet options), written from its
    ''' user Results/Controls/SpreadSheet/Options.vb; it was defined nowhere.
    ''' </summary>
    Public Class Int32List
        Inherits List(Of Int32)
    End Class
End Namespace
