Namespace ColorMath
    Friend Class ColorChannels

        Friend Red As Double()
        Friend Green As Double()
        Friend Blue As Double()
        Friend Alpha As Double()

        ''' <summary>
        ''' Scales a channel value from the range 0..1 to 0..255.
        ''' </summary>
        Friend Shared Function ScaleToByte(value As Double) As Integer
            ' Rounds half to even with no clamping: 0.5 gives 127.5, then 128, and 1.2 gives 306.
            Return Convert.ToInt32(value * 255.0R)
        End Function

    End Class
End Namespace
