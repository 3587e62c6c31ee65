' Event data naming a model by its ModelKey, set once through the assembly-internal constructor
' and read-only afterward.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel
    Public Class ModelEventArgs
        Inherits EventArgs

        Friend Sub New(ByVal modelKey As ModelKey)
            Me.m_ModelKey = modelKey
        End Sub

        Private m_ModelKey As ModelKey
        Public ReadOnly Property ModelKey() As ModelKey
            Get
                Return Me.m_ModelKey
            End Get
        End Property
    End Class
End Namespace
