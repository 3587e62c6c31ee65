' Wraps one row of the "ifcownerhistory" table, which records who owns an object and who last
' changed it, with which application and when. Four properties are single references resolved
' through Factory.GetWrapper and filtered by type: owning user, owning application, last modifying
' user and last modifying application. State and ChangeAction are enumeration values kept as plain
' strings. The two time stamps are nullable integers read and written through the integer helpers.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Factory
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcOwnerHistory
    Inherits Ifc2x3Base

#Region "Constructors"
    ''' <summary>
    ''' For internal use.
    ''' </summary>
    ''' <param name="row">refernece to "ifcownerhistory" table row</param>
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
        ' The table name here is singular, unlike plural names such as "ifcorganizations", so it
        ' must be copied exactly when editing.
        Dim table As Table = model.Tables.Item("ifcownerhistory")
        SetTable(table, False)
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' owninguser, IfcPersonAndOrganization
    ''' </summary>
    Public Property OwningUser As IfcPersonAndOrganization
        Get
            ' Resolves the referenced row to a wrapper; anything other than an
            ' IfcPersonAndOrganization is treated as absent.
            Dim result As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow("owninguser"))
            If Not result Is Nothing AndAlso TypeOf result Is IfcPersonAndOrganization Then
                Return CType(result, IfcPersonAndOrganization)
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcPersonAndOrganization)
            ' Dereferences value.Row, so a non-Nothing IfcPersonAndOrganization is required;
            ' Nothing cannot be assigned to clear the owner.
            SetReferencedRow("owninguser", value.Row)
        End Set
    End Property

    ''' <summary>
    ''' owningapplication, IfcApplication
    ''' </summary>
    Public Property OwningApplication As IfcApplication
        Get
            ' As with OwningUser, a wrapper of the wrong type reads as Nothing, so callers must
            ' check before use.
            Dim result As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow("owningapplication"))
            If Not result Is Nothing AndAlso TypeOf result Is IfcApplication Then
                Return CType(result, IfcApplication)
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcApplication)
            SetReferencedRow("owningapplication", value.Row)
        End Set
    End Property

    ''' <summary>
    ''' state, IfcStateEnum
    ''' </summary>
    Public Property State As String
        Get
            ' The enumeration is stored as free text; nothing here checks the string against the
            ' allowed IfcStateEnum values, so any string is accepted.
            Return GetStringValue("state")
        End Get
        Set(value As String)
            SetStringValueIfChanged("state", value)
        End Set
    End Property

    ''' <summary>
    ''' changeaction, IfcChangeActionEnum
    ''' </summary>
    Public Property ChangeAction As String
        Get
            ' As with State, the IfcChangeActionEnum value is a plain string with no check on what
            ' is written.
            Return GetStringValue("changeaction")
        End Get
        Set(value As String)
            SetStringValueIfChanged("changeaction", value)
        End Set
    End Property

    ''' <summary>
    ''' lastmodifieddate, IfcTimeStamp
    ''' </summary>
    Public Property LastModifiedDate As Nullable(Of Integer)
        Get
            ' The time stamp comes back as Nullable(Of Integer), so callers must handle a Nothing
            ' result before treating it as a number.
            Return GetIntegerValue("lastmodifieddate")
        End Get
        Set(value As Nullable(Of Integer))
            SetIntegerValueIfChanged("lastmodifieddate", value)
        End Set
    End Property

    ''' <summary>
    ''' lastmodifyinguser, IfcPersonAndOrganization
    ''' </summary>
    Public Property LastModifyingUser As IfcPersonAndOrganization
        Get
            ' Uses the same wrapping and type filter as OwningUser; a row of another type reads as
            ' Nothing.
            Dim result As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow("lastmodifyinguser"))
            If Not result Is Nothing AndAlso TypeOf result Is IfcPersonAndOrganization Then
                Return CType(result, IfcPersonAndOrganization)
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcPersonAndOrganization)
            ' value must be non-Nothing because value.Row is dereferenced.
            SetReferencedRow("lastmodifyinguser", value.Row)
        End Set
    End Property

    ''' <summary>
    ''' lastmodifyingapplication, IfcApplication
    ''' </summary>
    Public Property LastModifyingApplication As IfcApplication
        Get
            ' Returns Nothing unless the referenced row wraps to an IfcApplication.
            Dim result As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow("lastmodifyingapplication"))
            If Not result Is Nothing AndAlso TypeOf result Is IfcApplication Then
                Return CType(result, IfcApplication)
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcApplication)
            ' Requires a non-Nothing IfcApplication, for the same dereference reason as the other
            ' reference setters.
            SetReferencedRow("lastmodifyingapplication", value.Row)
        End Set
    End Property

    ''' <summary>
    ''' creationdate, IfcTimeStamp
    ''' </summary>
    Public Property CreationDate As Nullable(Of Integer)
        Get
            ' Read the same way as LastModifiedDate: a nullable integer through GetIntegerValue.
            Return GetIntegerValue("creationdate")
        End Get
        Set(value As Nullable(Of Integer))
            SetIntegerValueIfChanged("creationdate", value)
        End Set
    End Property

#End Region

End Class
End Namespace
