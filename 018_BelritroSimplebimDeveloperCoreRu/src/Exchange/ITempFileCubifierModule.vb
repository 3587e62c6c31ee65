' Extends the cubifier contract with a Cleanup call and read-only values for a temp file name, a
' message, a model name and BaseDravaRexequenceGuid.
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange

Namespace Exchange
Public Interface ITempFileCubifierModule
    Inherits ICubifierModule
    Sub Cleanup()
    ReadOnly Property TempFileName As String
    ReadOnly Property Message As String
    ReadOnly Property ModelName As String
    ReadOnly Property BaseDravaRexequenceGuid As Guid

End Interface
End Namespace
