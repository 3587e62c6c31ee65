' Wraps an internal reload result and exposes its table key and three row-key lists (added to
' scope, removed from scope, still in scope) as read-only collections. Only the internal reference
' is stored, so each property reads that object when it is called.
Imports System.Collections.ObjectModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView
    Public NotInheritable Class TableViewReloadResult

        ''' <summary>
        ''' The internal result is kept as given, with no null check, so a Nothing argument only
        ''' fails on the first property access.
        ''' </summary>
        Friend Sub New(resultInternal As DataModel.TableViewReloadResult)
            MyBase.New()

            Me._Internal = resultInternal
        End Sub

        Public ReadOnly Property TableKey As TableKey
            Get
                Return _Internal.TableKey
            End Get
        End Property

        ''' <summary>
        ''' Each get calls AsReadOnly again, so callers receive a ReadOnlyCollection and cannot add
        ''' or remove keys through it.
        ''' </summary>
        Public ReadOnly Property AddedToScopeRows As ReadOnlyCollection(Of RowKey)
            Get
                Return _Internal.AddedToScopeRows.AsReadOnly()
            End Get
        End Property

        Public ReadOnly Property RemovedFromScopeRows As ReadOnlyCollection(Of RowKey)
            Get
                Return _Internal.RemovedFromScopeRows.AsReadOnly()
            End Get
        End Property

        Public ReadOnly Property RemainingInScopeRows As ReadOnlyCollection(Of RowKey)
            Get
                Return _Internal.RemainingInScopeRows.AsReadOnly()
            End Get
        End Property

        Private ReadOnly _Internal As DataModel.TableViewReloadResult

    End Class
End Namespace
