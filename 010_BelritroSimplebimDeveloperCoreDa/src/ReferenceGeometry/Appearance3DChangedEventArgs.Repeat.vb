' Carries a changed Appearance3D to its parent cube's handler, together with two flags that say
' whether its colour, its transparency or both changed. The caller fixes the flags: a colour set
' passes (True, False), a transparency set passes (False, True), and Update passes whichever
' changes it detected.
Namespace ReferenceGeometry

''' <summary>
''' Event arguments class for changed event.
''' </summary>
Public NotInheritable Class Appearance3DChangedEventArgs
    Inherits EventArgs

#Region " Constructor "


    ''' <summary>
    ''' Constructor.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub New(ByVal appearance3D As Appearance3D, ByVal colorChanged As Boolean, ByVal transparencyChanged As Boolean)
        MyBase.New()

        ' The reference is stored as given rather than copied, so handlers read the instance's
        ' current state and not a snapshot of it.
        Me._appearance3D = appearance3D
        Me._colorChanged = colorChanged
        Me._transparencyChanged = transparencyChanged
    End Sub ' New


#End Region ' Constructor


#Region " Appearance3D "


    Private _appearance3D As Appearance3D
    Public ReadOnly Property Appearance3D As Appearance3D
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Get
            Return Me._appearance3D
        End Get
    End Property

#End Region ' Appearance3D

#Region " Color Changed "


    Private _colorChanged As Boolean
    Public ReadOnly Property ColorChanged As Boolean
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Get
            Return Me._colorChanged
        End Get
    End Property

#End Region ' Color Changed

#Region " Transparency Changed "

    Private _transparencyChanged As Boolean
    Public ReadOnly Property TransparencyChanged As Boolean
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Get
            Return Me._transparencyChanged
        End Get
    End Property

#End Region ' Transparency Changed

End Class

End Namespace
