
''' <summary>
''' Extends ICacheableModule with callbacks that run before each of those two cache steps.
''' </summary>
Public Interface ICacheableModule2
    Inherits ICacheableModule

    Sub BeforePutIntoCache()
    Sub BeforeTakenFromCache()
End Interface
