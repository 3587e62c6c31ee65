' Wraps one row of the "ifcorganizationrelationships" table and links one organization to a list
' of others. Name and Description are plain text columns. RelatingOrganization holds a single row
' reference. RelatedOrganizations holds a list of row references. Both reference properties turn
' rows into IfcOrganization wrappers through Factory.GetWrapper on read and store the wrappers'
' Row objects on write.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Factory
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcOrganizationRelationship
    Inherits Ifc2x3Base

#Region "Constructors"
    ''' <summary>
    ''' For internal use.
    ''' </summary>
    ''' <param name="row">refernece to "ifcorganizationrelationships" table row</param>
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
        ' Binds the new instance to the relationships table by its lower-case name, leaving it
        ' without a row as the remarks describe.
        Dim table As Table = model.Tables.Item("ifcorganizationrelationships")
        SetTable(table, False)
    End Sub
#End Region

#Region "Properties"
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
    ''' relatingorganization, IfcOrganization
    ''' </summary>
    Public Property RelatingOrganization As IfcOrganization
        Get
            ' The result is typed as Ifc2x3Base first because the factory can return any wrapper
            ' type; the type test below narrows it.
            Dim result As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow("relatingorganization"))
            ' Returns Nothing both when the wrapper is missing and when it is some other type, so
            ' callers cannot tell these cases apart and must test for Nothing.
            If Not result Is Nothing AndAlso TypeOf result Is IfcOrganization Then
                Return CType(result, IfcOrganization)
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcOrganization)
            ' value.Row is dereferenced, so assigning Nothing raises a NullReferenceException
            ' instead of clearing the reference.
            SetReferencedRow("relatingorganization", value.Row)
        End Set
    End Property

    ''' <summary>
    ''' relatedorganizations, IfcOrganization
    ''' </summary>
    Public Property RelatedOrganizations As List(Of IfcOrganization)
        Get
            ' Each read returns a fresh list; only assigning the property writes back.
            Dim result As New List(Of IfcOrganization)
            Dim rowList As List(Of Row) = GetReferencedRowList("relatedorganizations")
            If Not rowList Is Nothing AndAlso rowList.Count > 0 Then
                For Each row As Row In rowList
                    Dim item As Ifc2x3Base = Factory.GetWrapper(row)
                    ' Rows that do not wrap to an IfcOrganization are skipped, so, for example,
                    ' four stored references with one foreign type read back as three
                    ' organizations.
                    If Not item Is Nothing AndAlso TypeOf item Is IfcOrganization Then
                        result.Add(item)
                    End If
                Next
            End If
            Return result
        End Get
        Set(value As List(Of IfcOrganization))
            Dim rowList As New List(Of Row)
            ' value and each of its elements must be non-Nothing, because the loop and el.Row
            ' dereference them.
            For Each el As IfcOrganization In value
                rowList.Add(el.Row)
            Next
            SetReferencedRowList("relatedorganizations", rowList)
        End Set
    End Property
#End Region

End Class
End Namespace
