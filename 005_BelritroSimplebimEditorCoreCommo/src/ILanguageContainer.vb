''' <summary>
''' Marks a row that holds the texts of a language (StringRow implements it). No member is called.
''' </summary>
Public Interface ILanguageContainer
End Interface
