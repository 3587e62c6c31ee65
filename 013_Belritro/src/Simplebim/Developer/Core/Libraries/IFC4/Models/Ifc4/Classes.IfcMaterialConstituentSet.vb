' Wraps a row as an IFC4 material constituent set, a named group whose members are
' IfcMaterialConstituent rows held as a reference list. The member getter and setter convert
' between that row list and typed wrappers. Together with IfcMaterialConstituent's Material
' reference, this forms the path from a set to its materials. A wrapper built from a model is
' attached to the IfcMaterialConstituentSets table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcMaterialConstituentSet
        Inherits IfcMaterialDefinition

#Region " Constructors "
        Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
            MyBase.New(True)
            Me.SetTable(model.Tables("IfcMaterialConstituentSets"), False)
        End Sub
#End Region


#Region " Attributes "
        Public Property Name() As String
            Get
                Return Me.GetStringValue("Name")
            End Get
            Set(ByVal value As String)
                Me.SetStringValueIfChanged("Name", value)
            End Set
        End Property

        Public Property Description() As String
            Get
                Return Me.GetStringValue("Description")
            End Get
            Set(ByVal value As String)
                Me.SetStringValueIfChanged("Description", value)
            End Set
        End Property

        Public Property MaterialConstituents() As System.Collections.Generic.List(Of IfcMaterialConstituent)
            Get
                Dim result As New System.Collections.Generic.List(Of IfcMaterialConstituent)
                Dim rowList As System.Collections.Generic.List(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row) = Me.GetReferencedRowList("MaterialConstituents")
                Dim instance As Ifc4Base
                ' Returns an empty list, not Nothing, when nothing is referenced. Each row is
                ' wrapped by the factory and kept only if the wrapper is an
                ' IfcMaterialConstituent, so if four rows are stored and one wraps to another
                ' type, three constituents come back in stored order.
                If rowList IsNot Nothing AndAlso rowList.Count > 0 Then
                    For Each referencedRow As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row In rowList
                        instance = Factory.GetWrapper(referencedRow)
                        If instance IsNot Nothing AndAlso TypeOf instance Is IfcMaterialConstituent Then
                            result.Add(CType(instance, IfcMaterialConstituent))
                        End If
                    Next
                End If
                Return result
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of IfcMaterialConstituent))
                ' The whole reference list is replaced by the given constituents' rows, in order.
                ' Adding to a list returned by the getter changes nothing until that list is
                ' assigned back.
                Dim rowList As New System.Collections.Generic.List(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
                For Each item As IfcMaterialConstituent In value
                    rowList.Add(item.Row)
                Next
                Me.SetReferencedRowList("MaterialConstituents", rowList)
            End Set
        End Property

#End Region


    End Class
End Namespace
