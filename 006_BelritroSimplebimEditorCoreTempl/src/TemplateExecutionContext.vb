''' <summary>
''' Names the context a template runs in; Unspecified comes first and so is the zero default.
''' </summary>
Public Enum TemplateExecutionContext
    Unspecified
    Editor
    EDXL
    ServerRefGeneration
    ServerValueGeneration
End Enum
