' Wrapper for a group-derived entity that adds no members of its own. It only offers three
' constructors, and the protected Boolean one lets subclasses bind their own table after
' construction.
Imports System
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Reader

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcSystem
        Inherits IfcGroup

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            Dim TheTable = model.Tables("_487484")
            SetTable(TheTable, False)
        End Sub

    End Class

End Namespace
