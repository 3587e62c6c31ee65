' Holds two dictionaries from an integer to a set of integers, named forward and reverse. The
' class itself never creates them, so both properties give whatever was last assigned and give
' Nothing after Clear.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace Global.ViewInternals
    Friend Class IndexMaps
        Private _forwardMap As Dictionary(Of Integer, HashSet(Of Integer))
        Private _reverseMap As Dictionary(Of Integer, HashSet(Of Integer))

        Friend ReadOnly Property ForwardMap As Dictionary(Of Integer, HashSet(Of Integer))
            Get
                Return _forwardMap
            End Get
        End Property

        Friend ReadOnly Property ReverseMap As Dictionary(Of Integer, HashSet(Of Integer))
            Get
                Return _reverseMap
            End Get
        End Property

        ''' <summary>
        ''' Drops both dictionaries instead of emptying them, so callers must test for Nothing
        ''' before indexing either map.
        ''' </summary>
        Friend Sub Clear()
            Me._forwardMap = Nothing
            Me._reverseMap = Nothing
        End Sub
    End Class
End Namespace
