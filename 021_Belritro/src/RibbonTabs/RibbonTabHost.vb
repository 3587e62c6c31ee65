' Groups an Infragistics ribbon tab with its ribbon context and the IWithRibbonTab object that
' owns it, so the three travel together and are read back through properties.
Imports Belritro.simplebim.Developer.Desktop.Frame
Imports Belritro.simplebim.Developer.Desktop.Ribbon
Imports Infragistics.Win.UltraWinToolbars

Namespace RibbonTabs

    Friend Class RibbonTabHost

        ''' <summary>
        ''' Read-only fields are set only in the constructor, so a host's pairing never changes.
        ''' </summary>
        Private ReadOnly _tab As Infragistics.Win.UltraWinToolbars.RibbonTab
        Private ReadOnly _ribbonContext As RibbonContext
        Private ReadOnly _parent As IWithRibbonTab

        ''' <summary>
        ''' Stores each argument without checking it, so a property returns Nothing if Nothing was
        ''' passed here.
        ''' </summary>
        Public Sub New(tab As Infragistics.Win.UltraWinToolbars.RibbonTab, ribbonContext As RibbonContext, parent As IWithRibbonTab)
            _tab = tab
            _ribbonContext = ribbonContext
            _parent = parent

        End Sub


        Public ReadOnly Property Tab As Infragistics.Win.UltraWinToolbars.RibbonTab
            Get
                Return _tab
            End Get
        End Property

        Public ReadOnly Property Context As RibbonContext
            Get
                Return _ribbonContext
            End Get
        End Property

        Public ReadOnly Property TabOwner As IWithRibbonTab
            Get
                Return _parent
            End Get
        End Property

    End Class

End Namespace
