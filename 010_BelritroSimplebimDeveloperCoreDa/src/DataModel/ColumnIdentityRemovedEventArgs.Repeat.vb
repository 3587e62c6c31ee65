' Event data pairing a column with an IdentityBase for an identity-removed notification, both set
' once by the Friend constructor and read-only afterward.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel

    Public Class ColumnIdentityRemovedEventArgs
        Inherits EventArgs

        Friend Sub New(ByVal item As ColumnBase, ByVal identity As IdentityBase)
            Me.m_Table = item
            Me.m_Identity = identity
        End Sub

        Private m_Table As ColumnBase
        ''' <summary>
        ''' Table returns the ColumnBase given as item, not a table object.
        ''' </summary>
        Public ReadOnly Property Table() As ColumnBase
            Get
                Return Me.m_Table
            End Get
        End Property

        Private m_Identity As IdentityBase
        Public ReadOnly Property Identity() As IdentityBase
            Get
                Return Me.m_Identity
            End Get
        End Property
    End Class

End Namespace
