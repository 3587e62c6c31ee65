Imports Belritro.simplebim.Developer.Core.DataCube.Query

Namespace DataModel
    ''' <summary>
    ''' Defines the base for the <see cref="System.EventArgs">event data</see> for the
    ''' <see cref="RowGroup.RowsAdded">RowsAdded</see>,
    ''' <see cref="RowGroup.RowsRemoved">RowsRemoved</see>,
    ''' <see cref="RowGroup.RowsCleared">LocalRowsCleared</see>,
    ''' <see cref="RowGroup.RowsSet">LocalRowsSet</see>
    ''' events.
    ''' </summary>
    Public MustInherit Class RowGroupRowsChangedEventArgsBase : Inherits RowGroupEventArgsBase
        ''' <summary>
        ''' When Rs is set, it takes precedence over _Rows in both HasRows and Rows. _Rows is read
        ''' only while Rs is Nothing.
        ''' </summary>
        Private Rs As RowCollection
        Private _Rows As RowReadOnlyCollection

        ''' <summary>
        ''' A value indicating whether there are any <see cref="Rows">rows</see>  affected.
        ''' </summary>
        Public Overridable ReadOnly Property HasRows As Boolean
            Get
                If Rs Is Nothing Then
                    ' One of Rs and _Rows must be set. If both are Nothing, this Count access
                    ' throws.
                    Return _Rows.Count > 0
                Else
                    Return Rs.Count > 0
                End If
            End Get
        End Property

        ''' <summary>
        ''' The <see cref="RowReadOnlyCollection">rows</see>  affected.
        ''' </summary>
        Public Overridable ReadOnly Property Rows As RowReadOnlyCollection
            Get
                If Rs Is Nothing Then
                    Return _Rows
                Else
                    Return Rs.AsReadOnly
                End If
            End Get
        End Property


    End Class

End Namespace
