' Wraps an IfcLibraryInformation row. Two string columns are read and written directly. Two single
' references are returned only when the factory's wrapper has the expected type, and
' LibraryReference maps a stored row list to IfcLibraryReference wrappers. Every reference setter
' stores just the wrapper's Row.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcLibraryInformation
    Inherits Ifc2x3Base
    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
Sub New(ByVal model As Model)
        MyBase.New()
        Dim table As Table = model.Tables("IfcLibraryInformation")
        Me.SetTable(table, False)
    End Sub
     Public Property Name As String
        Get
            Return MyBase.GetStringValue("Name")
        End Get
        Set(value As String)
            MyBase.SetStringValueIfChanged("Name", value)
        End Set
    End Property
     Public Property Version As String
        Get
            Return MyBase.GetStringValue("Version")
        End Get
        Set(value As String)
            MyBase.SetStringValueIfChanged("Version", value)
        End Set
    End Property
    Public Property Publisher As IfcOrganization
        Get
            ' Publisher yields Nothing when no row is referenced or the row wraps to a type other
            ' than IfcOrganization.
            Dim entity As Ifc2x3Base = Factory.GetWrapper(MyBase.GetReferencedRow("Publisher"))
            If entity IsNot Nothing AndAlso TypeOf entity Is IfcOrganization Then
                Return CType(entity, IfcOrganization)
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcOrganization)
            ' Reading value.Row means a Nothing value throws instead of clearing the reference.
            MyBase.SetReferencedRow("Publisher", value.Row)
        End Set
    End Property
    Public Property VersionDate As IfcCalendarDate
        Get
            ' A row that wraps to anything other than IfcCalendarDate reads as Nothing, the same
            ' as an empty reference.
            Dim entity As Ifc2x3Base = Factory.GetWrapper(MyBase.GetReferencedRow("VersionDate"))
            If entity IsNot Nothing AndAlso TypeOf entity Is IfcCalendarDate Then
                Return CType(entity, IfcCalendarDate)
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcCalendarDate)
            MyBase.SetReferencedRow("VersionDate", value.Row)
        End Set
    End Property
    Public Property LibraryReference As List(Of IfcLibraryReference)
        Get
            ' Each read builds a new list, skipping rows that do not wrap to IfcLibraryReference;
            ' four stored rows with one foreign type give three items. Changes to that list reach
            ' the model only when it is assigned back.
            Dim entities As New List(Of IfcLibraryReference)
            Dim rows As List(Of Row) = MyBase.GetReferencedRowList("LibraryReference")
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                For Each row As Row In rows
                    Dim entity As Ifc2x3Base = Factory.GetWrapper(row)
                    If entity IsNot Nothing AndAlso TypeOf entity Is IfcLibraryReference Then
                        entities.Add(CType(entity, IfcLibraryReference))
                    End If
                Next
            End If
            Return entities
        End Get
        Set(value As List(Of IfcLibraryReference))
            ' Stored order follows the list passed in; an empty list stores an empty row list, and
            ' a Nothing list throws in For Each.
            Dim rows As New List(Of Row)
            For Each entity In value
                rows.Add(entity.Row)
            Next
            MyBase.SetReferencedRowList("LibraryReference", rows)
        End Set
    End Property
End Class
End Namespace
