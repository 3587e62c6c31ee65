Imports Belritro.simplebim.Developer.Core.DataCube.Collections

Namespace Identification

    ''' <summary>
    ''' Represents a read-only collection of <see cref="ClassificationBase"/> definitions.
    ''' </summary>
    Public Class ClassificationReadOnlyCollection
        Inherits ChainedReadOnlyCollection(Of ClassificationBase)

        ''' <summary>
        ''' Wraps the collection that AsReadOnly is called on; Count and First are taken now.
        ''' </summary>
        Friend Sub New(ByVal source As IEnumerable(Of ClassificationBase))
            MyBase.New(source, source.Count(), source.FirstOrDefault())
        End Sub

    End Class

End Namespace
