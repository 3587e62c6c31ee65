' Builds and returns a fixed lookup table of string pairs as one shared method on the partial
' Tables class. Each call allocates a new dictionary, so a caller can change its copy without
' affecting later calls.
Imports System.Runtime.CompilerServices

Namespace Simplebim.Developer.Core.Libraries.IFC2x3
Partial Public Class Tables

  ''' <summary>
  ''' The attribute stops the JIT from inlining this method into its callers.
  ''' </summary>
  <MethodImpl(MethodImplOptions.NoInlining)>
  Public Shared Function GetRelAttributeDictionary() As Dictionary(Of String, String)
    ' Keys must stay unique, because Dictionary.Add throws ArgumentException on a repeated key,
    ' while values may repeat freely.
    Dim dict As New Dictionary(Of String, String)

    dict.Add("Key01", "Value01")
    dict.Add("Key02", "Value02")
    dict.Add("Key03", "Value03")
    dict.Add("Key04", "Value04")
    dict.Add("Key05", "Value05")
    dict.Add("Key06", "Value06")
    ' Several keys share one value: Key06 and Key07 both give Value06, so inverting the table
    ' would lose keys.
    dict.Add("Key07", "Value06")
    dict.Add("Key08", "Value07")
    dict.Add("Key09", "Value08")
    ' Key10 gives Value05, the same result as Key05.
    dict.Add("Key10", "Value05")
    dict.Add("Key11", "Value09")
    dict.Add("Key12", "Value10")
    dict.Add("Key13", "Value11")
    dict.Add("Key14", "Value12")
    dict.Add("Key15", "Value13")
    dict.Add("Key16", "Value14")
    dict.Add("Key17", "Value15")
    dict.Add("Key18", "Value08")
    dict.Add("Key19", "Value02")
    dict.Add("Key20", "Value09")
    dict.Add("Key21", "Value13")
    dict.Add("Key22", "Value02")
    dict.Add("Key23", "Value16")
    dict.Add("Key24", "Value17")
    dict.Add("Key25", "Value18")
    dict.Add("Key26", "Value19")
    dict.Add("Key27", "Value20")
    dict.Add("Key28", "Value20")
    dict.Add("Key29", "Value21")
    dict.Add("Key30", "Value07")
    dict.Add("Key31", "Value12")
    dict.Add("Key32", "Value22")
    dict.Add("Key33", "Value22")
    dict.Add("Key34", "Value23")
    dict.Add("Key35", "Value24")
    dict.Add("Key36", "Value24")
    dict.Add("Key37", "Value25")
    dict.Add("Key38", "Value26")
    dict.Add("Key39", "Value21")
    dict.Add("Key40", "Value27")
    dict.Add("Key41", "Value28")
    dict.Add("Key42", "Value29")
    dict.Add("Key43", "Value04")
    dict.Add("Key44", "Value15")
    dict.Add("Key45", "Value30")
    dict.Add("Key46", "Value30")
    dict.Add("Key47", "Value11")
    dict.Add("Key48", "Value31")
    dict.Add("Key49", "Value02")
    dict.Add("Key50", "Value32")
    dict.Add("Key51", "Value33")
    dict.Add("Key52", "Value32")
    dict.Add("Key53", "Value10")
    dict.Add("Key54", "Value33")
    dict.Add("Key55", "Value31")
    dict.Add("Key56", "Value34")

    ' The returned dictionary holds 56 entries, Key01 through Key56, and compares keys with the
    ' default case-sensitive string comparer.
    Return dict
  End Function

End Class
End Namespace
