' Names three levels a command works at, numbered 1 to 3; zero matches no member.
Namespace Commands
Public Enum CommandLevel
    Cube = 1
    Model = 2
    ModelView = 3
End Enum
End Namespace
