' Describes a group definition from a template and the object queries that feed rule-based groups.
' The constructor parses the group type text into RowGroupType, ignoring case, and keeps both the
' raw text and whether parsing succeeded. IsValid accepts manual and container groups that have a
' name, but accepts rule-based groups only once an ObjectQueryItems tree is attached through Item.
' ObjectQueryItems nests further query items, such as ObjectIdentityQueryItem lists of identity
' references, under a QueryBranchLogic that is parsed the same way.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace TemplateItem

Public Class DefineGroup
    Inherits GroupItemBase

    Public Overrides ReadOnly Property IsValid As Boolean
        Get
            If String.IsNullOrWhiteSpace(Name) Then Return False

            Select Case GroupType
                ' Manual and container groups need only a name (CreateRowGroup makes a manual group with a
                ' query rule-based).
                Case RowGroupType.Manual : Return True
                Case RowGroupType.Container : Return True

                Case RowGroupType.RuleBased
                    ' Only the presence of a query tree is checked here; the tree's own IsValid is
                    ' not consulted.
                    Return Item IsNot Nothing
            End Select
            ' A GroupType outside the three listed values is invalid.
            Return False
        End Get
    End Property

    Public Sub New(name As String, groupType As String, isTemporary As Boolean, parentName As String, parentCategoryNameOrKey As String, categoryNameOrKey As String, guid As Guid)
        Me.Name = name
        _GroupTypeString = groupType
        ' On a failed parse, TryParse writes the enum default into GroupType and IsGroupTypeValid
        ' stays False. Because case is ignored, "rulebased" parses to RuleBased.
        _IsGroupTypeValid = [Enum].TryParse(groupType, True, Me.GroupType)
        Me.IsTemporary = isTemporary
        Me.ParentName = parentName
        Me.ParentCategoryNameOrKey = parentCategoryNameOrKey
        Me.CategoryNameOrKey = categoryNameOrKey
        Me.Guid = guid
    End Sub

    Public Property Name As String
    Public Property GroupType As RowGroupType
    Public ReadOnly Property IsGroupTypeValid As Boolean
    Public ReadOnly Property GroupTypeString As String

    Public Property IsTemporary As Boolean

    Public ReadOnly Property HasParentName As Boolean
        Get
            Return Not String.IsNullOrWhiteSpace(ParentName)
        End Get
    End Property
    ''' <summary>
    ''' Name of the direct parent table name.
    ''' </summary>
    Public Property ParentName As String
    Public ReadOnly Property HasParentCategoryNameOrKey As Boolean
        Get
            Return Not String.IsNullOrWhiteSpace(ParentCategoryNameOrKey)
        End Get
    End Property
    ''' <summary>
    ''' Name or key of the category of the direct parent table. Used for group tables.
    ''' </summary>
    Public Property ParentCategoryNameOrKey As String

    Public ReadOnly Property HasCategoryNameOrKey As Boolean
        Get
            Return Not String.IsNullOrWhiteSpace(CategoryNameOrKey)
        End Get
    End Property
    Public Property CategoryNameOrKey As String

    Public Property Item As ObjectQueryItems
    Public ReadOnly Property HasGuid As Boolean
        Get
            ' HasGuid is False when Guid.Empty was passed to the constructor.
            Return Not Guid.Equals(Guid.Empty)
        End Get
    End Property
    Public Property Guid As Guid
End Class
#Region "Query Items"
Public Class ObjectIdentityQueryItem
    Inherits ObjectQueryItemBase
    Sub New(identityKeysOrNames As IEnumerable(Of String))
        ' The sequence is copied into a new list, so later changes to the source do not reach this
        ' item; a Nothing argument makes the List constructor throw.
        Me.IdentityKeysOrNames = New List(Of String)(identityKeysOrNames)
    End Sub
    Public Property IdentityKeysOrNames As List(Of String)

    Public Overrides ReadOnly Property IsValid As Boolean
        Get
            ' An empty identity list makes the item invalid.
            Return IdentityKeysOrNames.Count > 0
        End Get
    End Property

End Class

''' <summary>
''' This common base lets the Items list of ObjectQueryItems hold both identity queries and nested
''' ObjectQueryItems.
''' </summary>
Public MustInherit Class ObjectQueryItemBase
    Inherits GroupItemBase
End Class

Public Class ObjectQueryItems
    Inherits ObjectQueryItemBase

    Public Overrides ReadOnly Property IsValid As Boolean
        Get
            ' Only the count of direct children is checked; nested items are not validated here.
            Return Items.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Enumeration resulting from confluence of objects from all objects identified by ObjectIdentityQueryItem
    ''' </summary>
    Public Property Logic As Developer.Core.DataCube.Query.QueryBranchLogic
    ''' <summary>
    ''' Query items, typically with identity query pointing towards parent block identity.
    ''' </summary>
    Public ReadOnly Property Items As New List(Of ObjectQueryItemBase)

    ''' <summary>
    ''' Add appends without checking for duplicates or Nothing, so the same item can appear twice.
    ''' </summary>
    Public Sub Add(item As ObjectQueryItemBase)
        Items.Add(item)
    End Sub


    Public Sub New(logic As String)
        _LogicString = logic
        ' As with the group type, a failed parse leaves Logic at the enum default and IsLogicValid
        ' False.
        _IsLogicValid = [Enum].TryParse(logic, True, Me.Logic)
    End Sub

    Public ReadOnly Property LogicString As String
    Public ReadOnly Property IsLogicValid As Boolean

End Class
#End Region
End Namespace
