' A classification that hands its key, name, description and cube to the base classification and
' frees nothing of its own when the base calls its disposal step.
Namespace Identification

    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public Class NamedClassification
        Inherits ClassificationBase

        Friend Sub New(ByVal key As String, ByVal name As String, ByVal description As String, ByVal cube As Cube)

            MyBase.New(key, name, description, cube)

        End Sub


        Protected Overrides Sub DisposeChild()

            ' nothing to dispose yet.

        End Sub


    End Class


End Namespace
