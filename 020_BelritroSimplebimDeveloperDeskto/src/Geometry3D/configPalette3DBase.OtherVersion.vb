' Exposes palette UI settings as Boolean properties over keyed settings. Most elements have two
' properties on one key: the plain one uses IsVisible and SetVisibleHidden, and the _TurnOn one
' uses IsOn and SetOnOff. Ribbon, footer and description column have only the visibility form.
' Only the ribbon and footer properties are Public; the rest are Friend and hidden outside the
' assembly.
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.Settings
Imports Belritro.Simplebim.Developer.Core.DataCube

' Members of configPalette3DBase from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Public Class configPalette3DBase

        '''<summary>Ribbon visible</summary>
        Public Property RibbonVisible As Boolean
            Get
                ' Assigning to the property name sets the getter's return value, the same effect
                ' as Return in the other getters.
                RibbonVisible = Me.IsVisible(KEY_RIBBON_VISIBLE)
            End Get
            Set(value As Boolean)
                Me.SetVisibleHidden(KEY_RIBBON_VISIBLE, value)
            End Set
        End Property

        '''<summary>Footer visible</summary>
        Public Property FooterVisible As Boolean
            Get
                FooterVisible = Me.IsVisible(KEY_FOOTER_VISIBLE)
            End Get
            Set(value As Boolean)
                Me.SetVisibleHidden(KEY_FOOTER_VISIBLE, value)
            End Set
        End Property

        ''' <summary>
        ''' Uses the same key as SummaryRowVisible but reads and writes the on/off state instead of
        ''' the visibility.
        ''' </summary>
        Friend Property SummaryRowVisible_TurnOn As Boolean
            Get
                SummaryRowVisible_TurnOn = Me.IsOn(KEY_SUMMARY_ROW_VISIBLE)
            End Get
            Set(value As Boolean)
                Me.SetOnOff(KEY_SUMMARY_ROW_VISIBLE, value)
            End Set
        End Property

        '''<summary>summary row visible</summary>
        Friend Property SummaryRowVisible As Boolean
            Get
                Return Me.IsVisible(KEY_SUMMARY_ROW_VISIBLE)
            End Get
            Set(value As Boolean)
                Me.SetVisibleHidden(KEY_SUMMARY_ROW_VISIBLE, value)
            End Set
        End Property

        '''<summary>word wrap column visible</summary>
        Friend Property WordWrapVisible As Boolean
            Get
                Return Me.IsVisible(KEY_WORD_WRAP_VISIBLE)
            End Get
            Set(value As Boolean)
                Me.SetVisibleHidden(KEY_WORD_WRAP_VISIBLE, value)
            End Set
        End Property

        ''' <summary>
        ''' On/off counterpart of WordWrapVisible on the same key.
        ''' </summary>
        Friend Property WordWrapVisible_TurnOn As Boolean
            Get
                WordWrapVisible_TurnOn = Me.IsOn(KEY_WORD_WRAP_VISIBLE)
            End Get
            Set(value As Boolean)
                Me.SetOnOff(KEY_WORD_WRAP_VISIBLE, value)
            End Set
        End Property

        '''<summary>project column visible</summary>
        Friend Property ProjectColumnVisible As Boolean
            Get
                Return Me.IsVisible(KEY_PROJECT_COLUMN_VISIBLE)
            End Get
            Set(value As Boolean)
                Me.SetVisibleHidden(KEY_PROJECT_COLUMN_VISIBLE, value)
            End Set
        End Property

        ''' <summary>
        ''' On/off counterpart of ProjectColumnVisible on the same key.
        ''' </summary>
        Friend Property ProjectColumnVisible_TurnOn As Boolean
            Get
                ProjectColumnVisible_TurnOn = Me.IsOn(KEY_PROJECT_COLUMN_VISIBLE)
            End Get
            Set(value As Boolean)
                Me.SetOnOff(KEY_PROJECT_COLUMN_VISIBLE, value)
            End Set
        End Property

        '''<summary>system column visible</summary>
        Friend Property SystemColumnVisible As Boolean
            Get
                Return Me.IsVisible(KEY_SYSTEM_COLUMN_VISIBLE)
            End Get
            Set(value As Boolean)
                Me.SetVisibleHidden(KEY_SYSTEM_COLUMN_VISIBLE, value)
            End Set
        End Property

        ''' <summary>
        ''' On/off counterpart of SystemColumnVisible on the same key.
        ''' </summary>
        Friend Property SystemColumnVisible_TurnOn As Boolean
            Get
                SystemColumnVisible_TurnOn = Me.IsOn(KEY_SYSTEM_COLUMN_VISIBLE)
            End Get
            Set(value As Boolean)
                Me.SetOnOff(KEY_SYSTEM_COLUMN_VISIBLE, value)
            End Set
        End Property

        '''<summary>description column visible</summary>
        Friend Property DescriptionColumnVisible As Boolean
            Get
                ' The description column has only this visibility form, with no _TurnOn
                ' counterpart.
                Return Me.IsVisible(KEY_DESCRIPTION_COLUMN_VISIBLE)
            End Get
            Set(value As Boolean)
                Me.SetVisibleHidden(KEY_DESCRIPTION_COLUMN_VISIBLE, value)
            End Set
        End Property

        ''' <summary>
        ''' On/off form of the grid key; GridVisible below gives its visibility.
        ''' </summary>
        Friend Property GridVisible_TurnOn As Boolean
            Get
                GridVisible_TurnOn = Me.IsOn(KEY_GRID_VISIBLE)
            End Get
            Set(value As Boolean)
                Me.SetOnOff(KEY_GRID_VISIBLE, value)
            End Set
        End Property

        Friend Property GridVisible As Boolean
            Get
                Return Me.IsVisible(KEY_GRID_VISIBLE)
            End Get
            Set(value As Boolean)
                Me.SetVisibleHidden(KEY_GRID_VISIBLE, value)
            End Set
        End Property

        ''' <summary>
        ''' On/off form of the filter-row key, paired with FilterRowVisible.
        ''' </summary>
        Friend Property FilterRowVisible_TurnOn As Boolean
            Get
                FilterRowVisible_TurnOn = Me.IsOn(KEY_FILTER_ROW_VISIBLE)
            End Get
            Set(value As Boolean)
                Me.SetOnOff(KEY_FILTER_ROW_VISIBLE, value)
            End Set
        End Property

        Friend Property FilterRowVisible As Boolean
            Get
                Return Me.IsVisible(KEY_FILTER_ROW_VISIBLE)
            End Get
            Set(value As Boolean)
                Me.SetVisibleHidden(KEY_FILTER_ROW_VISIBLE, value)
            End Set
        End Property

        ''' <summary>
        ''' On/off form of the group-by key, paired with GroupByVisible.
        ''' </summary>
        Friend Property GroupByVisible_TurnOn As Boolean
            Get
                GroupByVisible_TurnOn = Me.IsOn(KEY_GROUP_BY_VISIBLE)
            End Get
            Set(value As Boolean)
                Me.SetOnOff(KEY_GROUP_BY_VISIBLE, value)
            End Set
        End Property

        Friend Property GroupByVisible As Boolean
            Get
                Return Me.IsVisible(KEY_GROUP_BY_VISIBLE)
            End Get
            Set(value As Boolean)
                Me.SetVisibleHidden(KEY_GROUP_BY_VISIBLE, value)
            End Set
        End Property

End Class
End Namespace
