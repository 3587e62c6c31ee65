' Extends the cubifier contract with a read-only file filter and a settable file name.
Imports Belritro.Simplebim.Developer.Core.Application

Namespace Exchange
Public Interface IFileCubifierModule
    Inherits ICubifierModule

    ReadOnly Property FileFilter As String
    Property FileName As String


End Interface
End Namespace
