Namespace DataModelView
    ''' <summary>
    ''' Event data carrying the group, the kind of change and the rows involved.
    ''' </summary>
    Public Class RowViewGroupRowsChangedEventArgs
        Inherits RowViewGroupEventArgsBase

        Private _rows As RowViewCollection

        ''' <summary>
        ''' Friend, so only code in this assembly can create these args; rows gets no null check
        ''' here.
        ''' </summary>
        Friend Sub New(group As RowViewGroup, changeType As RowViewGroupChangeType, rows As RowViewCollection)
            MyBase.New(group)
            Me.ChangeType = changeType
            _rows = rows
        End Sub

        Public ReadOnly Property ChangeType As RowViewGroupChangeType

        ''' <summary>
        ''' Each read calls AsReadOnly again, so a null rows argument fails here, not in the
        ''' constructor.
        ''' </summary>
        Public ReadOnly Property Rows As RowViewReadOnlyCollection
            Get
                ' Handed out as a read-only collection rather than the stored RowViewCollection.
                Return _rows.AsReadOnly()
            End Get
        End Property

    End Class
End Namespace
