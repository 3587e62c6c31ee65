
''' <summary>
''' Callbacks a module receives when it is stored in and taken back from a cache.
''' </summary>
Public Interface ICacheableModule
    Sub PutIntoCache()
    Sub TakenFromCache()
End Interface
