' Wraps a relationship row that links one constraint to a set of properties, with string Name and
' Description fields, a RelatingConstraint reference and a RelatedProperties list. Reads turn
' stored rows into typed wrappers through the model's factory, and writes turn wrappers back into
' their rows. The model constructor runs the base constructor first and then binds the instance to
' the IfcPropertyConstraintRelationship table.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcPropertyConstraintRelationship
        Inherits Ifc2x3Base

#Region "INPUT-FIELD PROPERTIES"

        Public Property Name As String
            Get
                Return Me.GetStringValue(TypeFieldNames.Name)
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged(TypeFieldNames.Name, value)
            End Set
        End Property

        Public Property Description As String
            Get
                Return Me.GetStringValue(TypeFieldNames.Description)
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged(TypeFieldNames.Description, value)
            End Set
        End Property

#End Region

#Region "INPUT-LIST PROPERTIES"

#End Region

#Region "INPUT-REFERENCE PROPERTIES"

        Public Property RelatingConstraint As IfcConstraint
            Get
                ' TryCast yields Nothing, instead of throwing, when the referenced row wraps to
                ' something other than an IfcConstraint.
                Return TryCast(Me.Factory.GetWrapper(Me.GetReferencedRow(TypeFieldNames.RelatingConstraint)), IfcConstraint)
            End Get
            Set
                Me.SetReferencedRow(TypeFieldNames.RelatingConstraint, Value.Row)
            End Set
        End Property

#End Region

#Region "SET PROPERTIES"

        Public Property RelatedProperties As List(Of IfcProperty)
            Get
                ' A new list is built on each read, so adding to it or removing from it leaves the
                ' stored references unchanged until the list is assigned back.
                Dim result As New List(Of IfcProperty)()
                Dim rowList = Me.GetReferencedRowList(TypeFieldNames.RelatedProperties)

                If rowList IsNot Nothing AndAlso rowList.Count > 0 Then
                    For Each row As Row In rowList
                        Dim x = Me.Factory.GetWrapper(row)
                        ' Rows whose wrapper is Nothing or not an IfcProperty are skipped. For
                        ' example, three stored rows with one unusable wrapper give a two-item
                        ' list.
                        If x IsNot Nothing AndAlso TypeOf x Is IfcProperty Then
                            result.Add(DirectCast(x, Libraries.IFC4.Models.Ifc2x3.IfcProperty))
                        End If
                    Next
                End If

                Return result
            End Get
            Set
                ' The setter replaces the whole stored list with the items' rows in the same
                ' order. Value and every item must be non-null, because their Row is read.
                Dim rowList As New List(Of Row)

                For Each item In Value
                    rowList.Add(item.Row)
                Next

                Me.SetReferencedRowList(TypeFieldNames.RelatedProperties, rowList)
            End Set
        End Property

#End Region

#Region "INVERSE PROPERTIES"

#End Region

#Region "CONSTRUCTORS"

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New()

            Dim table As Table = model.Tables(TableNames.IfcPropertyConstraintRelationship)
            Me.SetTable(table, False)
        End Sub

#End Region

    End Class
End Namespace
