Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView
''' <summary>
''' Data model view reload event data
''' </summary>
Public NotInheritable Class ModelViewReloadEventArgs
    Inherits EventArgs

#Region "Variables"

    Private ReadOnly m_AddedToScopeTables As List(Of TableKey)

    Private ReadOnly m_RemovedFromScopeTables As List(Of TableKey)

    Private ReadOnly m_RemainingInScopeTables As List(Of TableViewReloadResult)

    Private ReadOnly m_GeometryChanged As Boolean

    Private ReadOnly m_EventGuid As Guid

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Create data model view reload event data
    ''' </summary>
    ''' <param name="addedToScopeTables">List of tables added to scope due to reload</param>
    ''' <param name="removedFromScopeTables">List of tables removed from scope due to reload</param>
    ''' <param name="remainingInScopeTables">List of tables still in view model after reload</param>
    ''' <param name="geometryChanged">True if geometry or visibility of data items changed</param>
    Friend Sub New(ByVal addedToScopeTables As List(Of TableKey),
                   ByVal removedFromScopeTables As List(Of TableKey),
                   ByVal remainingInScopeTables As List(Of TableViewReloadResult),
                   ByVal geometryChanged As Boolean)
        MyBase.New()

        ' The list is kept as passed, not copied, so later changes by the caller show through the
        ' properties. Nothing is not rejected here and makes the getter throw.
        m_AddedToScopeTables = addedToScopeTables

        m_RemovedFromScopeTables = removedFromScopeTables

        m_RemainingInScopeTables = remainingInScopeTables

        m_GeometryChanged = geometryChanged

        ' Set once per instance, so every handler given the same event object sees the same ID,
        ' and each new reload event gets a different one.
        m_EventGuid = Guid.NewGuid()

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' List of tables added to scope due to reload
    ''' </summary>
    Public ReadOnly Property AddedToScopeTables As System.Collections.ObjectModel.ReadOnlyCollection(Of TableKey)

        Get
            ' AsReadOnly wraps the stored list rather than copying it, so handlers cannot modify
            ' it but do see any change made to the underlying list.
            Return m_AddedToScopeTables.AsReadOnly()
        End Get

    End Property

    ''' <summary>
    ''' List of tables removed from scope due to reload
    ''' </summary>
    Public ReadOnly Property RemovedFromScopeTables As System.Collections.ObjectModel.ReadOnlyCollection(Of TableKey)

        Get
            Return m_RemovedFromScopeTables.AsReadOnly()
        End Get

    End Property

    ''' <summary>
    ''' List of tables remaning in scope after reload
    ''' </summary>
    Public ReadOnly Property RemainingInScopeTables As System.Collections.ObjectModel.ReadOnlyCollection(Of TableViewReloadResult)

        Get
            Return m_RemainingInScopeTables.AsReadOnly()
        End Get

    End Property

    ''' <summary>
    ''' True if geometry or visibility of data items was changed
    ''' </summary>
    Public ReadOnly Property GeometryChanged As Boolean

        Get
            Return m_GeometryChanged
        End Get

    End Property

    ''' <summary>
    ''' Globally unique event ID
    ''' </summary>
    Public ReadOnly Property EventGuid As Guid

        Get
            Return m_EventGuid
        End Get

    End Property

#End Region

End Class
End Namespace
