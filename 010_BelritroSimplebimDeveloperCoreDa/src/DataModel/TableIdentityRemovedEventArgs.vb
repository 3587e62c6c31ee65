Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel

''' <summary>
''' Event data for removing one identity from a table. Only Friend code can create it, and both
''' values are fixed once it is built.
''' </summary>
Public Class TableIdentityRemovedEventArgs
    Inherits System.EventArgs

#Region "Private Members"

    Private _table As Table
    Private _identity As IdentityBase

#End Region

#Region "Public Class Members"

    ''' <summary>
    ''' Creates a TableIdentityRemovedEventArgs object.
    ''' </summary>
    ''' <param name="item">Table of which one identity should be removed.</param>
    ''' <param name="identity">Identity which should be removed.</param>
    ''' <remarks></remarks>
    Friend Sub New(ByVal item As Table, ByVal identity As IdentityBase)
        ' There is no Nothing check, so each argument is returned by its property exactly as
        ' given.
        _table = item
        _identity = identity
    End Sub

    ''' <summary>
    ''' Returns the table that contains the identity that has to be removed.
    ''' </summary>
    Public ReadOnly Property Table As Table
        Get
            Return _table
        End Get
    End Property

    ''' <summary>
    ''' Returns the identity that has to be removed.
    ''' </summary>
    Public ReadOnly Property Identity As IdentityBase
        Get
            Return _identity
        End Get
    End Property

#End Region


End Class

End Namespace
