' The abstract base for cell values that hold several entries: it reports the List aggregation
' type and a ListType, and requires a Deflate step from subclasses.
Namespace DataModel.CellValues

    Public MustInherit Class CellValueList
        Inherits CellValueBase

        Public Overrides ReadOnly Property AggregationType As AggregationType
            Get
                Return AggregationType.List
            End Get
        End Property

        ''' <summary>
        ''' Get the type of the list
        ''' </summary>
        Public Overridable ReadOnly Property ListType As ListType
            Get
                ' Subclasses that hold a different kind of list override this; otherwise the plain
                ' List kind is reported.
                Return DataCube.ListType.List
            End Get
        End Property

        ''' <summary>
        ''' Friend and MustOverride together mean only types in this assembly can be concrete
        ''' subclasses.
        ''' </summary>
        Friend MustOverride Sub Deflate()

    End Class

End Namespace
