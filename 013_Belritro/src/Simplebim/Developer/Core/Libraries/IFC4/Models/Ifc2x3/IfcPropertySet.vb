' Wraps a property set row whose HasProperties list holds the rows of its member properties.
' Reading builds typed IfcProperty wrappers from those rows, and writing replaces the stored list
' with the rows of the given wrappers in order. A model-based instance is attached to the
' IfcPropertySet table after the base constructor runs.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcPropertySet
        Inherits IfcPropertySetDefinition

#Region "INPUT-FIELD PROPERTIES"

#End Region

#Region "INPUT-LIST PROPERTIES"

#End Region

#Region "INPUT-REFERENCE PROPERTIES"

#End Region

#Region "SET PROPERTIES"

        Public Property HasProperties As List(Of IfcProperty)
            Get
                ' Each read returns a fresh list, so edits to it are not stored until the list is
                ' assigned back. Rows that wrap to Nothing or to a non-IfcProperty are dropped, so
                ' the count can be lower than the stored row count.
                Dim result As New List(Of IfcProperty)()
                Dim rowList = Me.GetReferencedRowList(TypeFieldNames.HasProperties)

                If rowList IsNot Nothing AndAlso rowList.Count > 0 Then
                    For Each row As Row In rowList
                        Dim x = Me.Factory.GetWrapper(row)
                        If x IsNot Nothing AndAlso TypeOf x Is IfcProperty Then
                            result.Add(DirectCast(x, Libraries.IFC4.Models.Ifc2x3.IfcProperty))
                        End If
                    Next
                End If

                Return result
            End Get
            Set
                Dim rowList As New List(Of Row)

                For Each item In Value
                    rowList.Add(item.Row)
                Next

                Me.SetReferencedRowList(TypeFieldNames.HasProperties, rowList)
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
            MyBase.New(True)

            Dim table As Table = model.Tables(TableNames.IfcPropertySet)
            Me.SetTable(table, False)
        End Sub

#End Region

    End Class
End Namespace
