' Wraps IFC4 construction resources and their resource types in the DataCube data model. There is
' one concrete class per equipment, material and product kind, each paired with a type-object
' class. The concrete classes add only a PredefinedType string and the two usual constructors:
' wrap an existing Row, or bind to the table named after the entity. The abstract
' IfcConstructionResource holds the members the occurrence classes share: a usage reference, a
' list of base costs and a base quantity. All three are stored as references to other rows and
' turned back into typed wrappers on read.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

        ''' <summary>
        ''' This is the occurrence class; its type counterpart below derives from
        ''' IfcConstructionResourceType, so it does not inherit Usage, BaseCosts or BaseQuantity
        ''' from IfcConstructionResource.
        ''' </summary>
        Public Class IfcConstructionEquipmentResource
            Inherits IfcConstructionResource

            Public Sub New(ByVal row As Row)
                MyBase.New(row)
            End Sub

            Public Sub New(ByVal model As DataCube.DataModel.Model)
                ' Uses IfcConstructionResource's protected Boolean constructor, the only path into
                ' the abstract base that does not take a Row, and then binds this entity's own
                ' table.
                MyBase.New(True)
                Dim t As DataCube.DataModel.Table =  model.Tables ("IfcConstructionEquipmentResource")
                SetTable(t, False)
            End Sub

            ''' <summary>
            ''' A plain string column; nothing here checks the value against a list of allowed
            ''' kinds.
            ''' </summary>
            Public Property PredefinedType As String
                Get
                    Return GetStringValue("PredefinedType")
                End Get
                Set(ByVal value As String)
                    SetStringValueIfChanged("PredefinedType", value)
                End Set
            End Property

        End Class

        Public Class IfcConstructionEquipmentResourceType
            Inherits IfcConstructionResourceType

            Public Sub New(ByVal row As Row)
                MyBase.New(row)
            End Sub

            Public Sub New(ByVal model As DataCube.DataModel.Model)
                MyBase.New(True)
                Dim t As DataCube.DataModel.Table =  model.Tables ("IfcConstructionEquipmentResourceType")
                SetTable(t, False)
            End Sub

            Public Property PredefinedType As String
                Get
                    Return GetStringValue("PredefinedType")
                End Get
                Set(ByVal value As String)
                    SetStringValueIfChanged("PredefinedType", value)
                End Set
            End Property

        End Class

        Public Class IfcConstructionMaterialResource
            Inherits IfcConstructionResource

            Public Sub New(ByVal row As Row)
                MyBase.New(row)
            End Sub

            Public Sub New(ByVal model As DataCube.DataModel.Model)
                MyBase.New(True)
                Dim t As DataCube.DataModel.Table =  model.Tables ("IfcConstructionMaterialResource")
                SetTable(t, False)
            End Sub

            Public Property PredefinedType As String
                Get
                    Return GetStringValue("PredefinedType")
                End Get
                Set(ByVal value As String)
                    SetStringValueIfChanged("PredefinedType", value)
                End Set
            End Property

        End Class

        Public Class IfcConstructionMaterialResourceType
            Inherits IfcConstructionResourceType

            Public Sub New(ByVal row As Row)
                MyBase.New(row)
            End Sub

            Public Sub New(ByVal model As DataCube.DataModel.Model)
                MyBase.New(True)
                Dim t As DataCube.DataModel.Table =  model.Tables ("IfcConstructionMaterialResourceType")
                SetTable(t, False)
            End Sub

            Public Property PredefinedType As String
                Get
                    Return GetStringValue("PredefinedType")
                End Get
                Set(ByVal value As String)
                    SetStringValueIfChanged("PredefinedType", value)
                End Set
            End Property

        End Class

        Public Class IfcConstructionProductResource
            Inherits IfcConstructionResource

            Public Sub New(ByVal row As Row)
                MyBase.New(row)
            End Sub

            Public Sub New(ByVal model As DataCube.DataModel.Model)
                MyBase.New(True)
                Dim t As DataCube.DataModel.Table =  model.Tables ("IfcConstructionProductResource")
                SetTable(t, False)
            End Sub

            Public Property PredefinedType As String
                Get
                    Return GetStringValue("PredefinedType")
                End Get
                Set(ByVal value As String)
                    SetStringValueIfChanged("PredefinedType", value)
                End Set
            End Property

        End Class

        Public Class IfcConstructionProductResourceType
            Inherits IfcConstructionResourceType

            Public Sub New(ByVal row As Row)
                MyBase.New(row)
            End Sub

            Public Sub New(ByVal model As DataCube.DataModel.Model)
                MyBase.New(True)
                Dim t As DataCube.DataModel.Table =  model.Tables ("IfcConstructionProductResourceType")
                SetTable(t, False)
            End Sub

            Public Property PredefinedType As String
                Get
                    Return GetStringValue("PredefinedType")
                End Get
                Set(ByVal value As String)
                    SetStringValueIfChanged("PredefinedType", value)
                End Set
            End Property

        End Class

        ''' <summary>
        ''' MustInherit, with protected constructors only; it is the shared base for the three
        ''' occurrence classes above and is reached through their constructors.
        ''' </summary>
        Public MustInherit Class IfcConstructionResource
            Inherits IfcResource

            Protected Sub New(ByVal row As Row)
                MyBase.New(row)
            End Sub

            ''' <summary>
            ''' Forwarded to IfcResource so that a subclass's model constructor can bind its own
            ''' table after the base chain runs.
            ''' </summary>
            Protected Sub New(ByVal dummy As Boolean)
                MyBase.New(dummy)
            End Sub

            Public Property Usage As IfcResourceTime
                Get
                    ' TryCast yields Nothing when the referenced row wraps to something other than
                    ' IfcResourceTime, so a reference of the wrong kind reads as absent rather
                    ' than throwing.
                    Return TryCast( Factory.GetWrapper( MyBase.GetReferencedRow("Usage")),   IfcResourceTime)
                End Get
                Set(ByVal value As IfcResourceTime)
                    ' value must not be Nothing, because value.Row is read before the reference is
                    ' stored.
                    SetReferencedRow("Usage", value.Row)
                End Set
            End Property

            ''' <summary>
            ''' The getter builds a fresh list on every read, so adding to or removing from the
            ''' returned list changes nothing in the model; to change the costs, assign a whole list
            ''' back through the setter.
            ''' </summary>
            Public Property BaseCosts As List(Of IfcAppliedValue)
                Get
                    Dim result As New List(Of IfcAppliedValue)
                    Dim rows As List(Of Row) = MyBase.GetReferencedRowList("BaseCosts")

                    ' A row list that is Nothing or empty gives an empty result rather than
                    ' Nothing, so callers can iterate without a null check.
                    If rows IsNot Nothing AndAlso rows.Count > 0 Then
                        For Each row As Row In rows
                            Dim w As Ifc4Base = Factory.GetWrapper(row)
                            ' Rows whose wrapper is not an IfcAppliedValue are dropped. For
                            ' example, three referenced rows where the second wraps to another
                            ' class yield a list of two: the first and third, in their original
                            ' order.
                            If w IsNot Nothing AndAlso TypeOf w Is IfcAppliedValue Then
                                result.Add(TryCast(w, IfcAppliedValue))
                            End If
                        Next
                    End If

                    Return result
                End Get
                Set(value As List(Of IfcAppliedValue))
                    ' Replaces the whole reference list with the items' rows, in order. Passing
                    ' Nothing throws at the For Each, and an item that is Nothing throws at
                    ' item.Row.
                    Dim rows As New List(Of Row)
                    For Each item In value
                        rows.Add(item.Row)
                    Next
                    SetReferencedRowList("BaseCosts", rows)
                End Set
            End Property

            Public Property BaseQuantity As IfcPhysicalQuantity
                Get
                    ' Same TryCast rule as Usage: a referenced row that does not wrap to
                    ' IfcPhysicalQuantity reads as Nothing.
                    Return TryCast( Factory.GetWrapper( MyBase.GetReferencedRow("BaseQuantity")),   IfcPhysicalQuantity)
                End Get
                Set(ByVal value As IfcPhysicalQuantity)
                    ' As with the other reference setters, value must not be Nothing, because
                    ' value.Row is read first.
                    SetReferencedRow("BaseQuantity", value.Row)
                End Set
            End Property

        End Class

End Namespace
