' Holds the 3D palette's configuration. The constructor seeds the inherited Configuration with
' visibility values for twelve keys and then resolves defaults. The mouse navigation mode is not
' stored per instance: MouseModeValueGlobal reads and writes it in the application-wide settings
' and raises an event when it changes. MouseModeVisible and IsCustomized are per-instance state.
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.Settings
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Geometry3D

    Public Class configPalette3DBase
        Inherits configBase

#Region "Settings"
        ' nazev konfigurace pro uloziste settings
        Public Const SETTING_MOUSE_MODE As String = "3DNavigationMode"

#End Region ' Settings

#Region "Private fields"

        Private _isCustomized As Boolean

#End Region


#Region "Constructors"

        Friend Sub New()
            MyBase.New()

            Me.Configuration.Add(KEY_RIBBON_VISIBLE, VALUE_VISIBLE)
            Me.Configuration.Add(KEY_FOOTER_VISIBLE, VALUE_VISIBLE)
            Me.Configuration.Add(KEY_GRID_VISIBLE, VALUE_VISIBLE_OFF)
            Me.Configuration.Add(KEY_FILTER_ROW_VISIBLE, VALUE_VISIBLE_ON)
            Me.Configuration.Add(KEY_GROUP_BY_VISIBLE, VALUE_VISIBLE_OFF)
            Me.Configuration.Add(KEY_MOUSE_MODE_VISIBLE, VALUE_VISIBLE)
            Me.Configuration.Add(KEY_WORD_WRAP_VISIBLE, VALUE_VISIBLE_OFF)
            Me.Configuration.Add(KEY_PROJECT_COLUMN_VISIBLE, VALUE_VISIBLE_ON)
            Me.Configuration.Add(KEY_SYSTEM_COLUMN_VISIBLE, VALUE_VISIBLE_ON)
            Me.Configuration.Add(KEY_DESCRIPTION_COLUMN_VISIBLE, VALUE_VISIBLE)
            ' This is the only key seeded with VALUE_HIDDEN_OFF. Every other key uses one of the
            ' VALUE_VISIBLE variants.
            Me.Configuration.Add(KEY_SUMMARY_ROW_VISIBLE, VALUE_HIDDEN_OFF)
            Me.Configuration.Add(KEY_TOOLBAR_VISIBLE, VALUE_VISIBLE_ON)

            _isCustomized = False

            ' Called only after all twelve keys are added and the flag is reset, so it runs on the
            ' complete seeded set.
            Me.ResolveDefaults()
        End Sub

#End Region


#Region "Base configuration Header"

        ' jmeno klice (KEY_xxx) v konfiguracni souboru
        Public Const KEY_MOUSE_MODE_VISIBLE As String = "MOUSEMODEVISIBLE"

        ' hodnota konfigurace
        Public Const VALUE_SIMPLEBIM As String = "Simplebim"
        ' hodnota konfigurace
        Public Const VALUE_VIEWER As String = "Viewer"

#End Region ' Base configuration Header

#Region "MouseModeValueGlobal"

        Public Event MouseModeValueGlobalChanged(sender As configPalette3DBase, e As EventArgs)

        ''' <summary>
        ''' Maps the global setting to a mode. A missing setting, or any stored value other than
        ''' VALUE_VIEWER, yields Simplebim, so only an exact "Viewer" match gives Viewer.
        ''' </summary>
        Public Property MouseModeValueGlobal As MouseModeType
            Get
                Dim settingValue As SettingsStringValue = Nothing

                If Not Application.Settings.TryGetStringValue(SETTING_MOUSE_MODE, settingValue) Then
                    Return MouseModeType.Simplebim
                End If
                If settingValue.Value <> VALUE_VIEWER Then
                    Return MouseModeType.Simplebim
                Else
                    Return MouseModeType.Viewer
                End If

            End Get
            Set(value As MouseModeType)
                ' Compares against the value the getter reports, not the stored text. For example,
                ' if the setting is absent and Simplebim is assigned, the getter already returns
                ' Simplebim, so nothing is written and no event is raised.
                If value = MouseModeValueGlobal Then Exit Property

                ' Any value other than Viewer is stored as VALUE_SIMPLEBIM.
                If value = MouseModeType.Viewer Then
                    Application.Settings.SetOrAddValue(SETTING_MOUSE_MODE, VALUE_VIEWER)
                Else
                    Application.Settings.SetOrAddValue(SETTING_MOUSE_MODE, VALUE_SIMPLEBIM)
                End If
                ' Raised after the setting is written, so handlers that read MouseModeValueGlobal
                ' see the new mode. Only the instance whose setter ran raises the event, even
                ' though the setting is shared.
                RaiseEvent MouseModeValueGlobalChanged(Me, New EventArgs)
            End Set
        End Property

#End Region  ' MouseModeValueGlobal

#Region "RibbonVisible"
#End Region ' RibbonVisible

#Region "FooterVisible"
#End Region ' FooterVisible

#Region "MouseModeVisible"
        '''<summary>mouse mode mark visible</summary>
        Friend Property MouseModeVisible As Boolean
            Get
                ' Reads the key that the constructor seeded with VALUE_VISIBLE, using the base
                ' class visibility check.
                Return Me.IsVisible(KEY_MOUSE_MODE_VISIBLE)
            End Get
            Set(value As Boolean)
                Me.SetVisibleHidden(KEY_MOUSE_MODE_VISIBLE, value)
            End Set
        End Property
#End Region ' mouse mode mark visible

#Region "SummaryRowVisible"

#End Region ' SummaryRowVisible

#Region "WordWrapVisible"

#End Region ' word wrap column visible


#Region "ProjectColumnVisible"

#End Region ' project column visible

#Region "SystemColumnVisible"

#End Region ' system column visible

#Region "DescriptionColumnVisible"
#End Region ' description column visible

#Region "IsCustomized"
        ''' <summary>
        ''' A plain flag that starts False. Setting it raises no event and does not touch
        ''' Configuration.
        ''' </summary>
        Friend Property IsCustomized As Boolean
            Get
                Return _isCustomized
            End Get
            Set(value As Boolean)
                _isCustomized = value
            End Set
        End Property
#End Region ' IsCustomized

#Region "GridVisible"

#End Region ' GridVisible

#Region "FilterRowVisible"

#End Region ' FilterRowVisible

#Region "GroupByVisible"

#End Region ' GroupByVisible

    End Class

End Namespace
