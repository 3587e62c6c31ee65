Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel
    ''' <summary>
    ''' Defines the <see cref="System.EventArgs" /> required for the
    ''' <see cref="Table.IdentityAdded">IdentityAdded</see> event.
    ''' </summary>
    Public Class TableIdentityAddedEventArgs : Inherits EventArgs


        ''' <summary>
        ''' Instanciates a new event argument instance.
        ''' </summary>
        ''' <param name="item">The <see cref="Table">Table</see> for which an <see cref="Identification.IdentityBase">equality Identity</see> was added.</param>
        Friend Sub New(item As Table, identity As IdentityBase)
            ' Neither argument is checked for Nothing. Table and Identity return exactly what the
            ' raiser supplied.
            _Table = item
            _Identity = identity
        End Sub

        ''' <summary>
        ''' Only the constructor assigns this. Because the constructor is Friend, only code in this
        ''' assembly can create the event data.
        ''' </summary>
        Private _Table As Table

        ''' <summary>
        ''' The <see cref="Table">Table</see> for which an <see cref="Identification.IdentityBase">equality Identity</see> was added.
        ''' </summary>
        Public ReadOnly Property Table As Table
            Get
                Return _Table
            End Get
        End Property

        Private _Identity As IdentityBase

        ''' <summary>
        ''' The <see cref="Identification.IdentityBase">identity</see> which was added.
        ''' </summary>
        Public ReadOnly Property Identity As IdentityBase
            Get
                Return _Identity
            End Get
        End Property
    End Class

End Namespace
