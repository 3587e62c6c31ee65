' Implements one option of a radio-button-style group. Setting Checked to True raises
' CheckedChanged and then asks the owning RibbonOptionSet to clear every other option in that set.
' The set is attached through setOptionSet when the option is added to a set's Options, so the
' option must be added before it is checked.
Namespace Ribbon

    Public Class RibbonOption
        Inherits RibbonToolBase
        Implements IDisposable


#Region "Private Fields"

        Private mOptionSet As RibbonOptionSet
        Private mChecked As Boolean

#End Region

#Region "Public Constructors"

        Public Sub New(ByVal key As String, ByVal caption As String)
            MyBase.New(key, caption)
        End Sub

        Public Sub New(ByVal key As String, ByVal caption As String, ByVal toolTipText As String)
            MyBase.New(key, caption, toolTipText)
        End Sub

#End Region

#Region "Friend Methods"
        Friend Sub setOptionSet(o As RibbonOptionSet)
            Me.mOptionSet = o
        End Sub
#End Region

#Region "Public Properties"

        Public Property Checked() As Boolean
            Get
                Return mChecked
            End Get
            Set(ByVal value As Boolean)
                ' Assigning the current value does nothing, so no event fires and no sibling is
                ' touched.
                If mChecked = value Then Return
                mChecked = value
                ' The event fires before the siblings are cleared, so handlers still see the
                ' previously checked sibling as checked.
                RaiseEvent CheckedChanged(Me, New EventArgs())
                ' Only checking spreads to the siblings; unchecking leaves them alone, so a set
                ' can end up with no option checked.
                If value Then
                    mOptionSet.unCheckOthers(Me)
                End If
            End Set
        End Property

#End Region

#Region "Public Events"

        Public Delegate Sub CheckedChangedEventHandler(ByVal sender As RibbonOption, ByVal e As EventArgs)
        Public Event CheckedChanged As CheckedChangedEventHandler

#End Region

#Region "Friend Methods"

        ''' <summary>
        ''' Clears the flag directly without raising CheckedChanged, so siblings turned off by
        ''' unCheckOthers give no event.
        ''' </summary>
        Friend Sub uncheck()
            mChecked = False
        End Sub

#End Region

#Region "IDisposable Implementation"

        Private bDisposed As Boolean

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.bDisposed Then
                If disposing Then
                    ' cleanup here. dispose other disposable objects
                    mOptionSet = Nothing
                End If
            End If
            Me.bDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
        End Sub

#End Region

    End Class

End Namespace
