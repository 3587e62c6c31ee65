' Declares the Model events for changes to table classifications, columns, column identities,
' column classifications, column conversion and rows, each typed by its own handler delegate.
#Region " Imports "

Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Decimator


#End Region
Namespace DataModel
Partial Public NotInheritable Class Model
    Implements IDisposable, IWithAppearance3D, IWithAppearance2D, IComparable(Of Model)

#Region " Events "

    Public Event TableClassificationRemoved As TableClassificationRemovedEventHandler
    ''' <summary>
    ''' Column events come in added and removed pairs, as do the identity and classification events
    ''' below, so listeners can follow both directions of each change.
    ''' </summary>
    Public Event ColumnAdded As ColumnAddedEventHandler
    Public Event ColumnRemoved As ColumnRemovedEventHandler
    Public Event ColumnIdentityAdded As ColumnIdentityAddedEventHandler
    Public Event ColumnIdentityRemoved As ColumnIdentityRemovedEventHandler
    Public Event ColumnClassificationAdded As ColumnClassificationAddedEventHandler
    Public Event ColumnClassificationRemoved As ColumnClassificationRemovedEventHandler
    Public Event ColumnConverted As ColumnConvertedEventHandler
    ''' <summary>
    ''' Row additions and removals are separate events from the column ones, so a subscriber can
    ''' listen to either set alone.
    ''' </summary>
    Public Event RowAdded As RowAddedEventHandler
    Public Event RowRemoved As RowRemovedEventHandler


#End Region

End Class
End Namespace
