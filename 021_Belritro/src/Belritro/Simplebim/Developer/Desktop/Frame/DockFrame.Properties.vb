' Exposes the frame's cube, model player, built-in functions, module loader and configuration, and
' derives names and folders from the stored cube and model file paths. FileName is the root value:
' CubeFileName reads it, and setting it to an empty value also clears ModelFileName and
' ActiveModelName. Setting ModelFileName recomputes ActiveModelName through GetNameFromFullPath,
' so a later direct set of ActiveModelName replaces the derived name. The MRU getters defer to
' Frame when it is present and otherwise return an empty read-only list.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Loader
Imports Infragistics.Win.UltraWinStatusBar
Imports System.IO
Imports Belritro.Simplebim.Developer.Core.Progress
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Desktop.Common
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Belritro.Simplebim.Developer.Desktop.Frame
Partial Public Class DockFrame
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' This method is rewricten from the frameCommon to cast non-generic DataCube class to Generic.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Cube As Cube
        Get
            ' Read through CubePlayer on every access, so it reflects whatever cube that player
            ' holds at the moment.
            Return Me.CubePlayer.Cube
        End Get
    End Property

    ''' <summary>
    ''' Gets the <see cref="ModelPlayer"/> currently in the <see cref="DockFrame"/>.
    ''' </summary>
    ''' <remarks></remarks>
    ReadOnly Property ModelPlayer As SingleModelPlayer
        Get
            Return _modelPlayer
        End Get
    End Property

    ''' <summary>
    ''' Gets the <see cref="BuiltInFunctions"/> of the application.
    ''' </summary>
    ''' <remarks></remarks>
    ReadOnly Property BuiltInFunctions As BuiltInFunctions
        Get
            Return _builtInFunctions
        End Get
    End Property

    ''' <summary>
    ''' Gets the ModuleLoader.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property ModuleLoader As Loader.ModuleLoader
        Get
            ' Created on first access; later calls return the same instance.
            If _moduleLoader Is Nothing Then
                _moduleLoader = New Loader.ModuleLoader
            End If
            Return _moduleLoader
        End Get

    End Property

    Public Function GetCubeMruList() As ReadOnlyCollection(Of RibbonListItem)
        ' Returns an empty read-only collection rather than Nothing when Frame is unset, so
        ' callers can enumerate the result without a null check.
        If Me.Frame IsNot Nothing Then
            Return Me.Frame.ListCubeMruItemsInternal
        Else
            Dim list As New List(Of RibbonListItem)
            Return list.AsReadOnly
        End If

    End Function

    Public Function GetDravaRexequenceMruList(context As String) As ReadOnlyCollection(Of RibbonListItem)
        If Me.Frame IsNot Nothing Then
            ' The context is passed to Frame unchanged, with the same empty-list fallback as the
            ' cube list.
            Return Me.Frame.ListDravaRexequenceMRUItemsInternal(context)
        Else
            Dim list As New List(Of RibbonListItem)
            Return list.AsReadOnly
        End If

    End Function


    ''' <summary>
    ''' Gets the name of the current opened cube. (name without extension)
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property CubeName As String
        Get
            ' For example, "C:\data\site.cube" gives "site"; an empty or unset file name gives
            ' String.Empty.
            Return GetNameFromFullPath(Me.CubeFileName)
        End Get
    End Property

    ''' <summary>
    ''' Gets the path where the cube has been opened from.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property CubePath As String
        Get
            ' The guard keeps FileInfo from being built on an empty or null path, which it rejects
            ' with an exception.
            If String.IsNullOrEmpty(Me.CubeFileName) Then
                Return String.Empty
            Else
                Return New FileInfo(Me.CubeFileName).DirectoryName
            End If
        End Get
    End Property

    Public ReadOnly Property CubeFileName As String
        Get
            Return Me.FileName
        End Get

    End Property

    ''' <summary>
    ''' Gets the path of the current opened Model. The path without file name.
    ''' </summary>
    ''' <remarks></remarks>
    Friend ReadOnly Property ModelPath As String
        Get
            If String.IsNullOrEmpty(Me.ModelFileName) Then
                Return String.Empty
            Else
                Return New FileInfo(Me.ModelFileName).DirectoryName
            End If
        End Get
    End Property

    Private m_ModelFileName As String

    Friend Property ModelFileName As String
        Get
            Return m_ModelFileName
        End Get
        Set(value As String)
            m_ModelFileName = value
            ' Keeps ActiveModelName in step with the file, for example "D:\m\tower.ifc" sets it to
            ' "tower".
            Me.ActiveModelName = GetNameFromFullPath(m_ModelFileName)
        End Set
    End Property

    Private m_ActiveModelName As String

    Friend Property ActiveModelName As String
        Get
            Return m_ActiveModelName
        End Get
        Set(value As String)
            m_ActiveModelName = value
        End Set
    End Property

    Private m_FileName As String

    Friend Property FileName As String
        Get
            Return m_FileName
        End Get
        Set(value As String)
            m_FileName = value
            ' Clearing the cube file also resets the model file and model name, so no stale model
            ' stays attached.
            If String.IsNullOrEmpty(m_FileName) Then
                Me.ModelFileName = String.Empty
                Me.ActiveModelName = String.Empty
            End If
        End Set
    End Property


    Friend Shared Function GetNameFromFullPath(fullname As Object) As String
        ' Takes Object so that both Nothing and DBNull yield an empty name.
        If IsNothingOrDBNull(fullname) OrElse String.IsNullOrEmpty(DirectCast(fullname, String)) Then
            Return String.Empty

        End If
        Dim fi As New FileInfo(DirectCast(fullname, String))
        ' Cuts the extension's length off the end of the file name: "plan.v2.cube" is 12
        ' characters with Extension ".cube" of 5, giving "plan.v2". A name without an extension is
        ' returned whole.
        Return fi.Name.Substring(0, fi.Name.Length - fi.Extension.Length)
    End Function


    Friend Sub AllowFocus(Dlg As Control)
        ' Sends message 11 with a False argument to the control's window handle.
        SendMessage(Dlg.Handle, 11, False, 0)
    End Sub

    Friend Sub DisAllowFocus(Dlg As Control)
        ' Sends the same message with True, then Refresh repaints the control at once.
        SendMessage(Dlg.Handle, 11, True, 0)
        Dlg.Refresh()
    End Sub

    Public ReadOnly Property Configuration As FrameConfiguration
        Get
            ' Returns the stored field as it is, with no lazy creation as ModuleLoader has.
            Return _configuration

        End Get
    End Property




End Class
End Namespace
