' Turns model-close and 3D appearance changes into public events, holds the cube's geometry memory
' and checks a temporary folder. Each event raiser returns early while events are suspended or the
' cube is loading, so loading raises no notifications.
#Region "Imports"

Imports System.Reflection
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports System.Drawing

#End Region

Partial Public NotInheritable Class Cube
    Implements IDisposable,
               ReferenceGeometry.IWithAppearance3D

#Region "Fields"
    Private _cubeGeometryMemory As CubeGeometryMemory
    ''' <summary>
    ''' Backs IsLoading; every raiser below stays silent while it is True.
    ''' </summary>
    Private _isLoading As Boolean
#End Region

    ''' <summary>
    ''' True while the cube reads its stream (row groups then take loaded rows without checks or events).
    ''' </summary>
    Friend ReadOnly Property IsLoading As Boolean
        Get
            Return Me._isLoading
        End Get
    End Property

#Region "Events"

#End Region

#Region "Methods"

    Friend Sub OnBeforeModelClose(ByVal key As ModelKey)

        If Me._eventsSuspended Then
            Return
        End If
        If Me._isLoading Then
            Return
        End If
        ' New args are built only after both checks pass, so a suppressed event costs no
        ' allocation.
        Dim e As ModelEventArgs = New DataModel.ModelEventArgs(key)
        RaiseEvent BeforeModelClose(Me, e)

    End Sub

    Friend Sub OnModelClosed(ByVal key As ModelKey)

        If Me._eventsSuspended Then
            Return
        End If
        If Me._isLoading Then
            Return
        End If
        Dim e As ModelEventArgs = New DataModel.ModelEventArgs(key)
        RaiseEvent ModelClosed(Me, e)

    End Sub

    Friend Sub OnAppearance3DChanged(a As Appearance3DChangedEventArgs)

        If Me._eventsSuspended Then
            Return
        End If
        If Me._isLoading Then
            Return
        End If
        ' The caller's args pass through unchanged, unlike the model-close raisers.
        RaiseEvent Appearance3DChanged(Me, a)

    End Sub
#End Region

#Region "Interface"


















    Friend ReadOnly Property GeometryMemory As CubeGeometryMemory
        Get
            Return Me._cubeGeometryMemory
        End Get
    End Property





    ''' <summary>
    ''' Returns False whenever createIfMissing is False, even for an existing folder; folder must
    ''' convert to a path string through CStr.
    ''' </summary>
    Private Shared Function CheckTempFolder(ByVal folder As Object, ByVal createIfMissing As Boolean) As Boolean

        Dim dir As IO.DirectoryInfo

        If Not createIfMissing Then Return False

        dir = New IO.DirectoryInfo(CStr(folder))
        If dir.Exists Then Return True

        IO.Directory.CreateDirectory(CStr(folder))

        ' A fresh DirectoryInfo is used so the result reflects the disk after creation.
        dir = New IO.DirectoryInfo(CStr(folder))
        Return (dir.Exists)

    End Function
#End Region

#Region "Event Suspension"




#End Region

End Class
