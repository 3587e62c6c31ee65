' Wraps one row of the model's IfcDerivedUnit table. Elements is a list of references to
' IfcDerivedUnitElement rows, and UnitType and UserDefinedType are string columns. On read,
' Elements turns the referenced rows into wrappers through Factory.GetWrapper; on write, it turns
' the wrappers back into rows.
Imports System.Xml.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Types

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public Class IfcDerivedUnit
        Inherits Ifc2x3Base
#Region "Constructors"

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' With no MyBase.New call, this constructor runs the base class's parameterless
        ''' constructor before it binds to the table.
        ''' </summary>
        Public Sub New(model As Model)

            Dim NewTable As Table = model.Tables("IfcDerivedUnit")
            Me.SetTable(NewTable, False)
        End Sub
#End Region

#Region "Properties"

#Region "Elements"
        Public Property Elements As List(Of IfcDerivedUnitElement)
            Get
                ' A fresh list is built on each read, so adding to it or removing from it changes
                ' nothing in the model; assign a list back to store changes.
                Dim ReturnList As New List(Of IfcDerivedUnitElement)
                Dim ReferenceList As List(Of Row) = MyBase.GetReferencedRowList("Elements")

                If ReferenceList IsNot Nothing AndAlso ReferenceList.Count > 0 Then
                    Dim Wrapper As Ifc2x3Base
                    For Each ReferencedRow As Row In ReferenceList

                        Wrapper = Factory.GetWrapper(ReferencedRow)
                        ' Rows whose wrapper is not a derived unit element are dropped, so three
                        ' referenced rows with one of another type give a list of two.
                        If Wrapper IsNot Nothing AndAlso TypeOf (Wrapper) Is IfcDerivedUnitElement Then
                            ReturnList.Add(CType(Wrapper, IfcDerivedUnitElement))
                        End If
                    Next
                End If
                Return ReturnList
            End Get
            Set(value As List(Of IfcDerivedUnitElement))
                ' The whole stored list is replaced, in the given order. value and each of its
                ' elements must not be Nothing, because both are dereferenced.
                Dim TempList As New List(Of Row)
                For Each element In value
                    TempList.Add(element.Row)
                Next
                MyBase.SetReferencedRowList("Elements", TempList)
            End Set
        End Property
#End Region

#Region "UnitType"

        Public Property UnitType As String
            Get
                Return MyBase.GetStringValue("UnitType")
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged("UnitType", value)
            End Set
        End Property
#End Region

#Region "UserDefinedType"

        Public Property UserDefinedType As String
            Get
                Return MyBase.GetStringValue("UserDefinedType")
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged("UserDefinedType", value)
            End Set
        End Property
#End Region

#End Region

    End Class
End Namespace
