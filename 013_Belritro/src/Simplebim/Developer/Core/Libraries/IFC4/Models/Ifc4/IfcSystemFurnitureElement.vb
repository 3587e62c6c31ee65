' Wraps a system furniture element row with one string column for PredefinedType. Instances built
' from a Model start without a row and are then bound to this class's table.
Imports System
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Reader

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcSystemFurnitureElement
        Inherits IfcFurnishingElement

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            Dim TheTable = model.Tables("_491488")
            SetTable(TheTable, False)
        End Sub

        Public Property PredefinedType As String
            Get
                ' Returns the stored string as is; nothing here checks it against a set of allowed
                ' values.
                Return GetStringValue("_87116")
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged("_87116", value)
            End Set
        End Property


    End Class

End Namespace
