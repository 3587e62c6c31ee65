' Wraps a data-cube row that holds a reinforcement definition: a definition type string and a list
' of section reinforcement properties. The string maps straight onto a row column. The list
' property uses Factory to convert referenced rows to typed wrappers on read, and converts them
' back to rows on write, keeping list order.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Partial Public Class IfcReinforcementDefinitionProperties
	Inherits IfcPreDefinedPropertySet

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Passes True to the base constructor, then binds to whatever table model.Tables returns for
    ''' ifcEntityName.
    ''' </summary>
    Public Sub New(ByVal model As Model)
        MyBase.New(True)

            'do not set any special properties to the model
            Dim table As Table = model.Tables(ifcEntityName)
            SetTable(table, False)
    End Sub

    Public Property DefinitionType As String
        Get
            Return GetStringValue(ifcreinforcementdefinitionproperties_definitiontype)
        End Get

        Set
            Call SetStringValueIfChanged(ifcreinforcementdefinitionproperties_definitiontype, Value)
        End Set
    End Property

    Public Property ReinforcementSectionDefinitions As List(Of IfcSectionReinforcementProperties)
        Get

            ' A new list is returned on each read, so changes to it reach the row only when the
            ' list is assigned back.
            Dim list As List(Of IfcSectionReinforcementProperties) = New List(Of IfcSectionReinforcementProperties)

            Dim dataCubeRows = GetReferencedRowList(ifcreinforcementdefinitionproperties_reinforcementsectiondefinitions)
            If dataCubeRows IsNot Nothing AndAlso dataCubeRows.Count > 0 Then

                For Each row As Row In dataCubeRows
                    Dim wrapper As Ifc4Base = Factory.GetWrapper(row)

                    ' Rows that Factory cannot wrap, or wraps as another type, are left out. A
                    ' Nothing or empty reference list gives an empty result.
                    If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcSectionReinforcementProperties Then
                        list.Add(CType(wrapper, IfcSectionReinforcementProperties))
                    End If
                Next
            End If

            Return list

        End Get

        Set(ByVal value As List(Of IfcSectionReinforcementProperties))

            ' The setter replaces the whole stored reference list. Every item must be non-Nothing
            ' because its Row is read.
            Dim rowList As List(Of Row) = New List(Of Row)

            For Each ifcItem In value
                rowList.Add(ifcItem.Row)
            Next

            SetReferencedRowList(ifcreinforcementdefinitionproperties_reinforcementsectiondefinitions, rowList)

        End Set
    End Property

End Class
End Namespace
