Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel

''' <summary>
''' Event data that identifies the removed table by its key alone.
''' </summary>
Public Class TableRemovedEventArgs
    Inherits System.EventArgs

#Region "Private Members"

    Private _key As TableKey

#End Region

#Region "Public Class Members"

    ''' <summary>
    ''' Creates a TableRemovedEventArgs object.
    ''' </summary>
    ''' <param name="key">Table key of the table to be removed.</param>
    ''' <remarks></remarks>
    Friend Sub New(ByVal key As TableKey)
        ' The key is stored as given, without validation.
        _key = key
    End Sub

    ''' <summary>
    ''' Table key of the table to be removed.
    ''' </summary>
    Public ReadOnly Property TableKey As TableKey
        Get
            Return _key
        End Get
    End Property

#End Region

End Class

End Namespace
