Imports Belritro.simplebim.Developer.Core.DataCube.Collections

Namespace Identification

    ''' <summary>
    ''' Represents a read-only collection of <see cref="ClassificationBase"/> definitions.
    ''' </summary>
    Public Class ClassificationReadOnlyCollection
        Inherits ChainedReadOnlyCollection(Of ClassificationBase)

    End Class

End Namespace
