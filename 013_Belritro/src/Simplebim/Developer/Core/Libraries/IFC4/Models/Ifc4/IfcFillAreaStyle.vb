' Wraps a fill area style row that holds a list of referenced fill style rows and a nullable
' boolean flag. References are stored as rows. The FillStyles getter turns each referenced row
' into a wrapper through the factory, and the setter turns wrappers back into rows before writing
' the list. The constructors follow the same pattern as the other wrappers: adopt a row, or bind
' to the model's table.
Option Explicit On
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Logging
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC
Imports Belritro.Simplebim.Developer.Core.Libraries

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcFillAreaStyle
        Inherits IfcPresentationStyle

#Region " Constructors "
        Public Sub New(row As Row)
            MyBase.New(row)

        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim sourceTable As Table = model.Tables(DcConstants.IfcFillAreaStyle)
            SetTable(sourceTable, False)
        End Sub
#End Region

#Region " Attributes " ' Begin of Objects Attributes



        Property FillStyles() As List(Of Ifc4Base)
            Get
                ' A new list is built on every read. Adding to or removing from the returned list
                ' therefore changes nothing in the row; to store a change, assign a list back
                ' through the setter.
                Dim value As New List(Of Ifc4Base)
                Dim v As Ifc4Base
                Dim objectList As List(Of Row) = GetReferencedRowList(DcConstants.IfcFillAreaStyle_FillStyles)
                ' A referenced list that is Nothing or empty gives an empty result rather than
                ' Nothing.
                If objectList IsNot Nothing AndAlso objectList.Count > 0 Then
                    For Each element In objectList
                        v = factory.GetWrapper(element)
                        ' Because v is already typed Ifc4Base, this test only drops rows for which
                        ' the factory returns Nothing. For example, three referenced rows where
                        ' one yields no wrapper give a list of two.
                        If v IsNot Nothing AndAlso TypeOf v Is Ifc4Base Then
                            value.Add(v)
                        End If
                    Next
                End If
                Return value
            End Get
            Set(value As List(Of Ifc4Base))
                ' The list and each of its elements must be non-Nothing, since every element's Row
                ' is read. The loop keeps the list order in the stored references.
                Dim objectList As New List(Of Row)
                For Each element In value
                    objectList.Add(element.Row)
                Next
                SetReferencedRowList(DcConstants.IfcFillAreaStyle_FillStyles, objectList)
            End Set
        End Property

        Property ModelorDraughting() As Nullable(Of Boolean)
            Get
                Return GetBooleanValue(DcConstants.IfcFillAreaStyle_ModelorDraughting)
            End Get
            Set(ByVal value As Nullable(Of Boolean))
                SetBooleanValueIfChanged(DcConstants.IfcFillAreaStyle_ModelorDraughting, value)
            End Set
        End Property

#End Region '' End of Objects Attributes

    End Class

End Namespace
