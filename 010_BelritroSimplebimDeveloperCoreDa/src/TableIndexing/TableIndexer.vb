' Keeps a growable list of integer indices tied to one write-once table, with a new GUID string as
' its name. Depending on the table's on-demand setting, the list is created in the constructor or
' on first access through Indices. HasIndices reports whether the list exists yet without creating
' it.
Imports Belritro.Simplebim.Developer.Core.DataCube
Namespace Global.TableIndexing
    Class TableIndexer

        Private _table As DataModel.WriteOnceTable
        Private _indices As List(Of Integer)
        Friend Property Name As String

        Public Sub New(ByVal p As DataModel.WriteOnceTable)
            '' Set parent.
            _table = p
            '' Create buffer key.
            Name = Guid.NewGuid().ToString()
            '' Determine whether to create array immediately or on demand.
            If Not p.CreateIndexBufferArraysOnDemand Then
                '' Create index list.
                Indices = New List(Of Integer)
            End If
        End Sub

        Friend ReadOnly Property HasIndices As Boolean
            Get
                Return Not _indices Is Nothing
            End Get
        End Property

        ''' <summary>
        ''' Reading this property creates the list if it is missing, so HasIndices is true after any
        ''' read. Assigning Nothing means the next read starts over with an empty list.
        ''' </summary>
        Friend Property Indices As List(Of Integer)
            Get
                If _indices Is Nothing Then
                    _indices = New List(Of Integer)
                End If
                Return _indices
            End Get
            Set(ByVal value As List(Of Integer))
                _indices = value
            End Set
        End Property

        Friend ReadOnly Property Table As DataModel.WriteOnceTable
            Get
                Return _table
            End Get
        End Property

    End Class
End Namespace
