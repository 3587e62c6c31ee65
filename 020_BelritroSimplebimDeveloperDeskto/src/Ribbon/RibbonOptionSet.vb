' Groups RibbonOptions under a key and stores a default option key. It creates the collection that
' links added options back to it, and unCheckOthers clears every option except the one just
' checked.
Namespace Ribbon

    Public Class RibbonOptionSet
        Inherits RibbonToolBase


#Region "Private Fields"

        ''' <summary>
        ''' Only stored and returned here; nothing in this class checks the option it names.
        ''' </summary>
        Private defaultKey As String
        Private myOptions As RibbonOptionCollection

#End Region

        Public Sub New(ByVal key As String, ByVal defaultKey As String)
            MyBase.New(key)
            initialize(defaultKey)
        End Sub

#Region "Private Methods"

        Private Sub initialize(ByVal defaultKey As String)
            DefaultOptionKey = defaultKey
            ' Passing Me lets the collection's Add attach each option to this set.
            Me.myOptions = New RibbonOptionCollection(Me)
        End Sub

#End Region

#Region "Public Properties"

        Public ReadOnly Property Options() As RibbonOptionCollection
            Get
                Return myOptions
            End Get
        End Property

        Public Property DefaultOptionKey() As String
            Get
                Return defaultKey
            End Get
            Set(ByVal value As String)
                defaultKey = value
            End Set
        End Property

#End Region

#Region "Friend Methods"

        ''' <summary>
        ''' Compares by Key, not by reference, so options sharing the checked option's key stay
        ''' checked.
        ''' </summary>
        Friend Sub unCheckOthers(ByVal opt As RibbonOption)
            For Each o As RibbonOption In Options
                If o.Key <> opt.Key Then
                    o.uncheck()
                End If
            Next
        End Sub

#End Region

    End Class

End Namespace
