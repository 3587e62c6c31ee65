Namespace Results

#Region " TableColumnInfos "

    ''' <summary>
    ''' Contains the columns of a table.
    ''' </summary>
    Public NotInheritable Class TableColumnInfos
        Inherits TableColumnInfosBase

#Region " Constructors "

        ''' <summary>
        ''' Initializes new instance of a type <see cref="TableColumnInfos"/>.
        ''' </summary>
        Friend Sub New()
            ' Friend constructor: only this assembly creates column collections.
            MyBase.New
        End Sub

#End Region

    End Class

#End Region

End Namespace
