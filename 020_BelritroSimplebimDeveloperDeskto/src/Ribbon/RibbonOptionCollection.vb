' Holds the options of one RibbonOptionSet and, on Add, links each option back to that set so
' checking it can clear its siblings.
Namespace Ribbon
    Public Class RibbonOptionCollection
        Inherits System.Collections.Generic.List(Of RibbonOption)
        Implements IDisposable


#Region "Private Fields"

        Private parent As RibbonOptionSet

#End Region

#Region "Friend CTor"

        Friend Sub New(ByVal parent As RibbonOptionSet)
            MyBase.New()
            Me.parent = parent
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Overloads, not overrides, List.Add, so the back-link is set only when called through
        ''' this type; Insert, AddRange or a call through a List or IList reference skips it.
        ''' </summary>
        Public Overloads Sub Add(ByVal item As RibbonOption)
            MyBase.Add(item)
            item.setOptionSet(parent)
        End Sub

#End Region

#Region "IDisposable Implementation"

        Private bDisposed As Boolean

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.bDisposed Then
                If disposing Then
                    ' cleanup here. dispose other disposable objects
                    parent = Nothing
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
