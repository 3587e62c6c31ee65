Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Query

''' <summary>
''' This structure references a particular slot in a table context.
''' </summary>
'''<remarks>Must be sealed to prevent unexpected equality using
''' unexpected types.</remarks>
Public NotInheritable Class RowViewClassificationQueryItem
    Inherits RowViewQueryItem
    ''' <summary>
    ''' Gets a collection of classification ends at which classification the
    ''' row referred by the current object resides (context and range).
    ''' </summary>
    Public ReadOnly Property RowClassifications As ClassificationCollection
End Class
End Namespace
