' Part 024: what part 026 (FlatColumnLayer) reads from this library and that the first commit lacks:
' the MVD table and column descriptions (TableInfo, ColumnInfo, IdentitySource) and the key lists the
' Is*/Has*/Get* helpers test against (Identities.SourceKeys/Keys fill the two Shared lists Identities.vb
' declares; Ifc2x3BindingIdentities.Keys), written from their callers. The lists are read off the
' class's own key constants.
Option Explicit On
Option Strict On

Imports System.Reflection

''' <summary>
''' Which library an identity key belongs to. Starts at 1, so an unset value is none of them.
''' </summary>
Public Enum IdentitySource
    MVD = 1
    DC
    IFC2x3
End Enum

''' <summary>
''' One MVD table: its identity, the IFC entity whose table it joins (if any) and its columns.
''' </summary>
Public Class TableInfo
    Public Property IdentityKey As String
    Public Property IdentitySource As IdentitySource
    Public Property IfcEntity As String
    Public ReadOnly Property Columns As New List(Of ColumnInfo)

    Public ReadOnly Property HasIfcEntity As Boolean
        Get
            Return Not String.IsNullOrEmpty(IfcEntity)
        End Get
    End Property
End Class

''' <summary>
''' One MVD column: its identity, the identity it binds to, the source of its metadata with up to
''' five values, and the views (e.g. COBIE) it applies to.
''' </summary>
Public Class ColumnInfo
    Public Property IdentityKey As String
    Public Property IdentitySource As IdentitySource
    Public Property BindingIdentityKey As String
    Public Property BindingIdentitySource As IdentitySource
    Public Property MetadataSource As String
    Public Property MetadataValue1 As String
    Public Property MetadataValue2 As String
    Public Property MetadataValue3 As String
    Public Property MetadataValue4 As String
    Public Property MetadataValue5 As String
    Public ReadOnly Property ApplicableViews As New List(Of String)
End Class

Partial Public Class Identities

    ''' <summary>
    ''' The source codes (KEY_SOURCE_*, "MVD" among them).
    ''' </summary>
    Public Shared ReadOnly Property SourceKeys As List(Of String)
        Get
            If mvdSources Is Nothing Then mvdSources = ConstantValues(GetType(Identities), "KEY_SOURCE_")
            Return mvdSources
        End Get
    End Property

    ''' <summary>
    ''' The identity keys ("MVD:…").
    ''' </summary>
    Public Shared ReadOnly Property Keys As List(Of String)
        Get
            If mvdKeys Is Nothing Then mvdKeys = ConstantValues(GetType(Identities), "KEY_", "KEY_SOURCE_")
            Return mvdKeys
        End Get
    End Property

    ''' <summary>
    ''' The MVD tables and columns to build. The assignment table is not in the first commit, so
    ''' the list is empty.
    ''' </summary>
    Public Shared Function GetIdentityAssignments() As List(Of TableInfo)
        Return New List(Of TableInfo)
    End Function

    ''' <summary>
    ''' The values of the type's String constants whose names start with prefix and not with except.
    ''' </summary>
    Friend Shared Function ConstantValues(type As Type, prefix As String, Optional except As String = Nothing) As List(Of String)
        Dim result As New List(Of String)
        For Each field As FieldInfo In type.GetFields(BindingFlags.Public Or BindingFlags.Static)
            If field.IsLiteral AndAlso field.Name.StartsWith(prefix, StringComparison.Ordinal) AndAlso
               (except Is Nothing OrElse Not field.Name.StartsWith(except, StringComparison.Ordinal)) Then
                result.Add(CStr(field.GetRawConstantValue()))
            End If
        Next
        Return result
    End Function

End Class

Partial Public Class Ifc2x3BindingIdentities

    Private Shared bindingKeys As List(Of String)
    Private Shared ReadOnly root_idm_mappings As New List(Of String)

    ''' <summary>
    ''' The binding identity keys ("MVD:IFC2X3:…").
    ''' </summary>
    Public Shared ReadOnly Property Keys As List(Of String)
        Get
            If bindingKeys Is Nothing Then bindingKeys = Identities.ConstantValues(GetType(Ifc2x3BindingIdentities), "KEY_")
            Return bindingKeys
        End Get
    End Property

    Private Shared Sub add_belongs_to_system()
        root_idm_mappings.Add("belongs_to_system")
    End Sub

    Private Shared Sub add_equals_mapping()
        root_idm_mappings.Add("equals")
    End Sub

End Class
