' Presents a row of the IfcSectionReinforcementProperties table as a typed object with a string
' role, one referenced section and an ordered list of bar properties. Referenced rows become typed
' objects through Factory.GetWrapper and TryCast, and the setters store only each object's Row.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcSectionReinforcementProperties
        Inherits Ifc2x3Base

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' There is no explicit base call here, so VB runs Ifc2x3Base's parameterless constructor
        ''' before the table lookup.
        ''' </summary>
        Public Sub New(model As Model)
            Dim table = model.Tables("IfcSectionReinforcementProperties")
            SetTable(table, False)
        End Sub


        Public Property ReinforcementRole As String
            Get
                Return GetStringValue("ReinforcementRole")
            End Get
            Set(value As String)
                SetStringValueIfChanged("ReinforcementRole", value)
            End Set
        End Property

        Public Property SectionDefinition As IfcSectionProperties
            Get
                ' Yields Nothing, not an error, whenever the wrapper is not an
                ' IfcSectionProperties, since TryCast does not throw.
                Return TryCast(Factory.GetWrapper(GetReferencedRow("SectionDefinition")), IfcSectionProperties)
            End Get
            Set(value As IfcSectionProperties)
                SetReferencedRow("SectionDefinition", value.Row)
            End Set
        End Property

        Public Property CrossSectionReinforcementDefinitions As List(Of IfcReinforcementBarProperties)
            Get
                ' Each call builds a new list, so adding to it changes nothing in the row; assign
                ' the whole list back through the setter. For example, three referenced rows, one
                ' of which wraps to another type, give a list of two.
                Dim list = New List(Of IfcReinforcementBarProperties)
                Dim sourceList = GetReferencedRowList("CrossSectionReinforcementDefinitions")
                If sourceList IsNot Nothing AndAlso sourceList.Count > 0 Then
                    For Each sourceItem In sourceList
                        Dim dtoItem = TryCast(Factory.GetWrapper(sourceItem), IfcReinforcementBarProperties)
                        If dtoItem IsNot Nothing Then
                            list.Add(dtoItem)
                        End If
                    Next
                End If
                Return list
            End Get
            Set(value As List(Of IfcReinforcementBarProperties))
                Dim list = New List(Of Row)
                For Each Dto In value
                    list.Add(Dto.Row)
                Next
                SetReferencedRowList("CrossSectionReinforcementDefinitions", list)
            End Set
        End Property

    End Class

End Namespace
