Namespace Pending
' The form hook TransparentProgressForm's constructor calls first (an obfuscator's name; nothing
' in the program defines it or says what it did). It does nothing here.
Partial Friend Class TransparentProgressForm

    Private Shared Sub CIkejZCxD6fhAoEfHax(ByVal form As TransparentProgressForm)
    End Sub

End Class
End Namespace
