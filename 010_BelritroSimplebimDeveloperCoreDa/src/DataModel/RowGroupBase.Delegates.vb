Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports Infragistics.Win
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel

    Partial Public MustInherit Class RowGroupBase
        Implements IDisposable

#Region "Events"
        ''' <summary>
        ''' Us this method is excuted when this RowGroup item have been disposed.
        ''' </summary>
        Public Delegate Sub DisposedEventHandler(ByVal sender As Model, ByVal e As EventArgs)
#End Region

#Region "Delegates"
        ''' <summary>
        ''' Indicates that the Rows have been cleared.
        ''' </summary>
        Public Delegate Sub RowGroupRowsClearedEventHandler(ByVal sender As RowGroupBase, ByVal e As RowGroupRowsClearedEventArgs)

        ''' <summary>
        ''' Indicates that Rows have been set (replaced)
        ''' </summary>
        Public Delegate Sub RowGroupRowsSetEventHandler(ByVal sender As RowGroupBase, ByVal e As RowGroupRowsSetEventArgs)

        ''' <summary>
        ''' Indicates that on or more Rows have been removed.
        ''' </summary>
        Public Delegate Sub RowGroupRowsRemovedEventHandler(ByVal sender As RowGroupBase, ByVal e As RowGroupRowsChangedEventArgsBase)

        ''' <summary>
        ''' Indicates that on or more Rows have been added.
        ''' </summary>
        Public Delegate Sub RowGroupRowsAddedEventHandler(ByVal sender As RowGroupBase, ByVal e As RowGroupRowsChangedEventArgsBase)

        ''' <summary>
        ''' Indicates that the Parent RowGroup have changed.
        ''' </summary>
        Public Delegate Sub RowGroupParentChangedEventHandler(ByVal sender As RowGroupBase, ByVal e As EventArgs)

        ''' <summary>
        ''' Indicates that the name of the RowGroup have been changed.
        ''' </summary>
        Public Delegate Sub RowGroupNameChangedEventHandler(ByVal sender As RowGroupBase, ByVal e As RowGroupNameChangedEventArgs)

        ''' <summary>
        ''' Indicates that the classification of the RowGroup or it's parents have been changed.
        ''' </summary>
        Public Delegate Sub RowGroupClassificationChangedEventHandler(ByVal sender As RowGroupBase, ByVal e As RowGroupClassificationChangedEventArgs)

#End Region

    End Class

    ''' <summary>
    ''' The event args used by the RowGroupNameChangedEventHandler.
    ''' </summary>
    Public Class RowGroupNameChangedEventArgs
        Inherits RowGroupEventArgsBase

        ''' <summary>
        ''' Only the previous name is stored here; handlers read the new name from the group itself.
        ''' </summary>
        Sub New(ByVal item As RowGroupBase, ByVal oldName As String)
            MyBase.New(item)
            ' The value is stored exactly as passed, so a group that had no name before may give
            ' Nothing or an empty string here.
            m_OldName = oldName
        End Sub

        Private m_OldName As String

        ''' <summary>
        ''' This is read-only and set only by the constructor, so every handler of the same event
        ''' sees the same previous name.
        ''' </summary>
        Public ReadOnly Property OldName As String
            Get
                Return m_OldName
            End Get
        End Property
    End Class

End Namespace
