' Wraps a row that links one relating document to a list of related documents, along with a
' relationship type string. The references are stored as rows and turned back into typed wrappers
' by Factory.GetWrapper on every read.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcDocumentInformationRelationship
        Inherits IfcResourceLevelRelationship

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' This creates a new object in given table.
        ''' </summary>
        ''' <param name="model"></param>
        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables(ENTITY_TABLE_INDEX)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' This property returns the RelatingDocument attribute
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public Property RelatingDocument As IfcDocumentInformation
            Get
                ' TryCast yields Nothing when no row is referenced or when the wrapper made for it
                ' is not an IfcDocumentInformation.
                Return TryCast(Factory.GetWrapper(GetReferencedRow(RelatingDocumentProperty)), IfcDocumentInformation)
            End Get
            Set(value As IfcDocumentInformation)
                ' The value must not be Nothing, because its Row is read directly.
                SetReferencedRow(RelatingDocumentProperty, value.Row)
            End Set
        End Property

        ''' <summary>
        ''' This property returns the RelatedDocuments attribute
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public Property RelatedDocuments As List(Of IfcDocumentInformation)
            Get
                ' A new list is built on each read, so changing the returned list leaves the model
                ' as it was until the list is assigned back.
                Dim result = New List(Of IfcDocumentInformation)()
                Dim list = GetReferencedRowList(RelatedDocumentsProperty)

                If list IsNot Nothing AndAlso list.Count > 0 Then
                    Dim item As Ifc4Base = Nothing
                    For Each row As Row In list
                        item = Factory.GetWrapper(row)
                        ' Rows that give no wrapper or a wrapper of another type are skipped:
                        ' three stored rows, one of another type, return two documents.
                        If item IsNot Nothing AndAlso TypeOf item Is IfcDocumentInformation Then
                            result.Add(DirectCast(item, IfcDocumentInformation))
                        End If
                    Next
                End If

                Return result
            End Get
            Set(value As List(Of IfcDocumentInformation))
                ' The stored list is replaced whole by the given items' rows, in their order, and
                ' an empty list clears it.
                Dim list = New List(Of Row)()
                For Each item As IfcDocumentInformation In value
                    list.Add(item.Row)
                Next
                SetReferencedRowList(RelatedDocumentsProperty, list)
            End Set
        End Property

        ''' <summary>
        ''' This property returns the RelationshipType attribute
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public Property RelationshipType As String
            Get
                Return GetStringValue(RelationshipTypeProperty)
            End Get
            Set(value As String)
                SetStringValueIfChanged(RelationshipTypeProperty, value)
            End Set
        End Property

    End Class
End Namespace
