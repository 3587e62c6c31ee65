Namespace Query
    ''' <summary>
    '''   Query Items inherited from this class are types of <see cref="DataModel.Table" /> or collections of Tables.
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class TableQueryItem
        Inherits QueryItemBase
        ''' <summary>
        ''' Returns a (read-only) list of all Tables defined by this <see cref="QueryItemBase" />
        ''' </summary>
        ''' <param name="model">
        ''' The <see cref="DataModel.Model" />
        ''' </param>
        ''' <returns>
        ''' A <see cref="TableReadOnlyCollection" /> of <see cref="DataModel.Table" />
        ''' </returns>
        ''' <remarks></remarks>
        Public MustOverride Function Tables(ByVal model As DataModel.Model) As TableReadOnlyCollection
    End Class
End Namespace
