Namespace Belritro.Simplebim.Developer.Desktop.Workers
' The worker texts DecubificationWorker reads as LocalizedStrings.X (the first commit names them but
' does not hold them): plain words made from their names.
Friend Module LocalizedStrings

    Friend ReadOnly Property PrintFinishingPleaseWait As String
        Get
            Return "Finishing, please wait..."
        End Get
    End Property

End Module
End Namespace
