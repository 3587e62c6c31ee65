Namespace App.Runtime.Flags
''' <summary>
''' All values are read-only through getters, and only the constructor assigns anything. The
''' remaining Boolean fields therefore stay False, and _counter stays 0.
''' </summary>
Friend Class FeatureFlags
    Private _flagA As Boolean
    Private _flagB As Boolean
    Private _flagC As Boolean
    Private _flagD As Boolean
    Private _flagE As Boolean
    Private _flagF As Boolean
    Private _flagG As Boolean
    Private _flagH As Boolean
    Private _flagI As Boolean
    ''' <summary>
    ''' _counter is the only non-Boolean value, and GetCounter returns 0 because nothing writes to
    ''' it.
    ''' </summary>
    Private _counter As Integer
    Private _flagJ As Boolean
    Private _flagK As Boolean
    Private _flagL As Boolean
    Private _flagM As Boolean

    ''' <summary>
    ''' Stand-in for the reader of the validator's decrypted answer, whose layout is hidden and is
    ''' not decoded: every answer reads as a refused licence (flag A), so the check stays in force.
    ''' </summary>
    Friend Sub New(ByVal licenseInformation As String)
        ' Only flag A is set, and the licenseInformation argument is not read.
        _flagA = True
    End Sub

    ''' <summary>
    ''' Returns True for every instance, since the constructor always sets this flag.
    ''' </summary>
    Friend Function GetFlagA() As Boolean
        Return _flagA
    End Function

    ''' <summary>
    ''' This getter and each getter after it return the field's default value: False, or 0 for
    ''' GetCounter.
    ''' </summary>
    Friend Function GetFlagB() As Boolean
        Return _flagB
    End Function

    Friend Function GetFlagC() As Boolean
        Return _flagC
    End Function

    Friend Function GetFlagD() As Boolean
        Return _flagD
    End Function

    Friend Function GetFlagE() As Boolean
        Return _flagE
    End Function

    Friend Function GetFlagF() As Boolean
        Return _flagF
    End Function

    Friend Function GetFlagG() As Boolean
        Return _flagG
    End Function

    Friend Function GetFlagH() As Boolean
        Return _flagH
    End Function

    Friend Function GetFlagI() As Boolean
        Return _flagI
    End Function

    Friend Function GetCounter() As Integer
        Return _counter
    End Function

    Friend Function GetFlagJ() As Boolean
        Return _flagJ
    End Function

    Friend Function GetFlagK() As Boolean
        Return _flagK
    End Function

    Friend Function GetFlagL() As Boolean
        Return _flagL
    End Function

    Friend Function GetFlagM() As Boolean
        Return _flagM
    End Function

End Class
End Namespace
