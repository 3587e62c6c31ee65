' Presents an IfcShapeAspect row as a typed object that ties an ordered list of shape models to an
' owning product definition shape, plus name and description strings. References and lists pass
' through Factory.GetWrapper when read and go back to bare rows when written.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcShapeAspect
        Inherits Ifc2x3Base

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' There is no explicit base call here, so Ifc2x3Base's parameterless constructor runs
        ''' before SetTable.
        ''' </summary>
        Public Sub New(model As Model)
            Dim table = model.Tables("IfcShapeAspect")
            SetTable(table, False)
        End Sub


        Public Property ShapeRepresentations As List(Of IfcShapeModel)
            Get
                Dim list = New List(Of IfcShapeModel)
                Dim sourceList = GetReferencedRowList("ShapeRepresentations")
                If sourceList IsNot Nothing AndAlso sourceList.Count > 0 Then
                    For Each sourceItem In sourceList
                        ' IfcShapeModel is MustInherit, so this cast keeps only wrappers of its
                        ' concrete subclasses, such as IfcShapeRepresentation; any other wrapper
                        ' is dropped silently.
                        Dim dtoItem = TryCast(Factory.GetWrapper(sourceItem), IfcShapeModel)
                        If dtoItem IsNot Nothing Then
                            list.Add(dtoItem)
                        End If
                    Next
                End If
                Return list
            End Get
            Set(value As List(Of IfcShapeModel))
                Dim list = New List(Of Row)
                ' The order of the given list is kept; a Nothing list or element throws
                ' NullReferenceException before anything is written.
                For Each Dto In value
                    list.Add(Dto.Row)
                Next
                SetReferencedRowList("ShapeRepresentations", list)
            End Set
        End Property

        Public Property Name As String
            Get
                Return GetStringValue("Name")
            End Get
            Set(value As String)
                SetStringValueIfChanged("Name", value)
            End Set
        End Property

        Public Property Description As String
            Get
                Return GetStringValue("Description")
            End Get
            Set(value As String)
                SetStringValueIfChanged("Description", value)
            End Set
        End Property

        Public Property PartOfProductDefinitionShape As IfcProductDefinitionShape
            Get
                ' A referenced row that wraps to another type reads back as Nothing, not as an
                ' error.
                Return TryCast(Factory.GetWrapper(GetReferencedRow("PartOfProductDefinitionShape")), IfcProductDefinitionShape)
            End Get
            Set(value As IfcProductDefinitionShape)
                SetReferencedRow("PartOfProductDefinitionShape", value.Row)
            End Set
        End Property

    End Class

End Namespace
