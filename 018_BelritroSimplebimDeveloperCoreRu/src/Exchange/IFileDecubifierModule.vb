' Extends the decubifier contract with file selection data: a read-only filter and default
' extension, a settable file name, and a file name proposal built from a model name.
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange

Namespace Exchange
Public Interface IFileDecubifierModule
    Inherits IDecubifierModule

    ReadOnly Property FileFilter As String
    ReadOnly Property DefaultFileExtension As String
    Property FileName As String
    Function GetFileNameProposal(ByVal modelName As String) As String

End Interface
End Namespace
