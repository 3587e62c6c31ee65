Namespace DataModel
    ''' <summary>
    ''' The <see cref="System.EventArgs">event data</see> for the
    ''' <see cref="RowGroup.NameChanged">NameChanged</see> event.
    ''' </summary>
    Public Class RowGroupNameChangedEventArgs : Inherits RowGroupEventArgsBase
        ''' <summary>
        ''' Only the previous name is stored. This class has no field for the new name.
        ''' </summary>
        Private _OldName As String

        ''' <summary>
        ''' The old <see cref="String">name</see>.
        ''' </summary>
        Public ReadOnly Property OldName As String
            Get
                Return _OldName
            End Get
        End Property
    End Class

End Namespace
