Imports System.ComponentModel

Imports Belritro.simplebim.Developer.Core.Runtime.Exchange

Namespace Belritro.simplebim.Developer.Desktop.Frame


    Partial Public Class BuiltInFunctions


    End Class


End Namespace
