' Wraps one row of the "ifcorganizations" table as a typed object and reads and writes its columns
' through helpers inherited from Ifc2x3Base. Text columns pass straight through GetStringValue and
' SetStringValueIfChanged. The two list properties convert between referenced rows and wrapper
' objects. Reading asks Factory.GetWrapper for each referenced row and keeps only wrappers of the
' expected type. Writing collects the Row of each wrapper and hands the whole list over in one
' call. An instance is either bound to an existing row or created against the model's table with
' no row yet.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Factory
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcOrganization
    Inherits Ifc2x3Base

#Region "Constructors"
    ''' <summary>
    ''' For internal use.
    ''' </summary>
    ''' <param name="row">refernece to "ifcorganizations" table row</param>
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Alternative bare bones constructor with no bound table row.
    ''' </summary>
    ''' <param name="model">reference to the model</param>
    ''' <remarks>This method can be used to create a new empty instance.</remarks>
    Public Sub New(model As Model)
        MyBase.New()
        ' The table is looked up by its lower-case name in the model's Tables collection, so this
        ' name must match the table the row constructor expects.
        Dim table As Table = model.Tables.Item("ifcorganizations")
        SetTable(table, False)
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' id, IfcIdentifier
    ''' </summary>
    Public Property Id As String
        Get
            Return GetStringValue("id")
        End Get
        Set(value As String)
            SetStringValueIfChanged("id", value)
        End Set
    End Property

    ''' <summary>
    ''' name, IfcLabel
    ''' </summary>
    Public Property Name As String
        Get
            Return GetStringValue("name")
        End Get
        Set(value As String)
            SetStringValueIfChanged("name", value)
        End Set
    End Property

    ''' <summary>
    ''' description, IfcText
    ''' </summary>
    Public Property Description As String
        Get
            Return GetStringValue("description")
        End Get
        Set(value As String)
            SetStringValueIfChanged("description", value)
        End Set
    End Property

    ''' <summary>
    ''' roles, IfcActorRole
    ''' </summary>
    Public Property Roles As List(Of IfcActorRole)
        Get
            ' A new list is built on every read, so adding to or removing from the returned list
            ' leaves the stored references unchanged; assign the property to store a change.
            Dim result As New List(Of IfcActorRole)
            Dim rowList As List(Of Row) = GetReferencedRowList("roles")
            ' A missing or empty referenced list gives an empty list, never Nothing.
            If Not rowList Is Nothing AndAlso rowList.Count > 0 Then
                For Each row As Row In rowList
                    Dim item As Ifc2x3Base = Factory.GetWrapper(row)
                    ' Rows with no wrapper, or whose wrapper is not an IfcActorRole, are dropped
                    ' without notice. For example, three referenced rows where one wraps to
                    ' another type read back as two items.
                    If Not item Is Nothing AndAlso TypeOf item Is IfcActorRole Then
                        result.Add(item)
                    End If
                Next
            End If
            Return result
        End Get
        Set(value As List(Of IfcActorRole))
            Dim rowList As New List(Of Row)
            ' Iterating value requires it to be non-Nothing, and el.Row requires every element to
            ' be non-Nothing.
            For Each el As IfcActorRole In value
                rowList.Add(el.Row)
            Next
            ' The complete list is passed in one call, so a caller sets the full collection rather
            ' than adding a single role.
            SetReferencedRowList("roles", rowList)
        End Set
    End Property

    ''' <summary>
    ''' addresses, IfcAddress
    ''' </summary>
    Public Property Addresses As List(Of IfcAddress)
        Get
            Dim result As New List(Of IfcAddress)
            Dim rowList As List(Of Row) = GetReferencedRowList("addresses")
            If Not rowList Is Nothing AndAlso rowList.Count > 0 Then
                For Each row As Row In rowList
                    Dim item As Ifc2x3Base = Factory.GetWrapper(row)
                    ' Follows the same filtering as Roles: only wrappers that are IfcAddress
                    ' survive, so the read count can be lower than the stored count.
                    If Not item Is Nothing AndAlso TypeOf item Is IfcAddress Then
                        result.Add(item)
                    End If
                Next
            End If
            Return result
        End Get
        Set(value As List(Of IfcAddress))
            Dim rowList As New List(Of Row)
            For Each el As IfcAddress In value
                rowList.Add(el.Row)
            Next
            ' As with Roles, pass the full address list; reading, editing the copy and assigning
            ' it back is the way to change one entry.
            SetReferencedRowList("addresses", rowList)
        End Set
    End Property
#End Region

End Class
End Namespace
