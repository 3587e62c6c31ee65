' Event arguments report a column view being added, carrying its table key, its column key and
' whether it is filtered in. Only the Friend constructor sets these values, so they are fixed for
' every subscriber.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView

#Region " Main ColumnView Events "

    Public Class ColumnViewAddedEventArgs
        Inherits EventArgs

#Region " Standard Constructors "
        ''' <summary>
        ''' Summary of ColumnViewAddedEventArgsNew.
        ''' </summary>
        Friend Sub New(tableKey As TableKey, columnKey As ColumnKey, isFilteredIn As Boolean)
            MyBase.New()

            ' Getter-only auto-properties can be assigned only in the constructor, which is why
            ' all three values are set here.
            Me.TableKey = tableKey
            Me.ColumnKey = columnKey
            Me.IsFilteredIn = isFilteredIn

            Return
        End Sub

#End Region

#Region " Exposes Properties as read only "

        Public ReadOnly Property TableKey As TableKey

        Public ReadOnly Property ColumnKey As ColumnKey

        Public ReadOnly Property IsFilteredIn As Boolean

#End Region
    End Class

#End Region

End Namespace
