Option Strict On
Imports System.Collections.ObjectModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

Namespace Commands
    ''' <summary>
    ''' Represents Add <see cref="Model"/> <see cref="RowGroup"/> to <see cref="ModelDataCommandBase.Model"/> Command.
    ''' </summary>
    Public Class AddRowGroup
        Inherits ModelDataCommandBase

#Region "Private fields"
        Private _name As String
        Private _groupType As RowGroupType
        Private _classification As ClassificationBase
        Private _rows As IEnumerable(Of Row)
        Private _rules As IEnumerable(Of RowGroupRule)
        Private _parentGroup As RowGroupBase
        '------------------------------
        Private _rowGroupRuleClass As Integer '-1 = not defined
        Private _model As Model
        Private _undo As RemoveRowGroup
#End Region

#Region "Constructors"


        ''' <summary>
        ''' Initializes a new instance of the <see cref="AddRowGroup" /> class.
        ''' </summary>
        ''' <param name="name">The name of the new Row Group.</param>
        ''' <param name="rows">The Collection of rows to assign to the Row Group.</param>
        ''' <param name="model">The model where to add the new Row Group.</param>
        Public Sub New(name As String, rows As IEnumerable(Of Row), model As Model)
            ' -1 means no removed group key is supplied. The same value is set in every public
            ' constructor.
            Me._rowGroupRuleClass = -1
            Me._name = name
            Me._groupType = RowGroupType.Manual
            Me._classification = Nothing
            Me._model = model
            '------------------------------
            Me._rows = rows
            Me._rules = Nothing
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="AddRowGroup" /> class.
        ''' </summary>
        ''' <param name="name">The name of the new Row Group.</param>
        ''' <param name="classification">The classification of rows assigned to the new group.</param>
        ''' <param name="rows">The Collection of rows to assign to the Row Group.</param>
        ''' <param name="model">The model where to add the new Row Group.</param>
        Public Sub New(name As String, classification As ClassificationBase, rows As IEnumerable(Of Row), model As Model)
            Me._rowGroupRuleClass = -1
            Me._name = name
            Me._groupType = RowGroupType.Manual
            Me._classification = classification
            Me._model = model
            '------------------------------
            Me._rows = rows
            Me._rules = Nothing
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="AddRowGroup" /> class.
        ''' </summary>
        ''' <param name="name">The name of the new Row Group.</param>
        ''' <param name="rules">The Collection of <see cref="RowGroupRule">Rules</see> to assign to the Row Group.</param>
        ''' <param name="model">The model where to add the new Row Group.</param>
        ''' <remarks> <see cref="AddRowGroup"/> cannot determine location of <see cref="RuleBasedRowGroup">parent group</see> by
        ''' group rules, therefore parent model must be assigned by <see cref="Model">parent-model</see></remarks>
        Public Sub New(name As String, rules As IEnumerable(Of RowGroupRule), model As Model)
            Me._rowGroupRuleClass = -1
            Me._name = name
            Me._groupType = RowGroupType.RuleBased
            Me._classification = Nothing
            Me._model = model
            '------------------------------
            Me._rows = Nothing
            Me._rules = rules
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="AddRowGroup" /> class.
        ''' </summary>
        ''' <param name="name">The name of the new Row Group.</param>
        ''' <param name="classification">The classification of rows assigned to the new group.</param>
        ''' <param name="rules">The Collection of <see cref="RowGroupRule">Rules</see> to assign to the Row Group.</param>
        ''' <param name="model">The model where to add the new Row Group.</param>
        ''' <remarks> <see cref="AddRowGroup"/> cannot determine location of <see cref="RuleBasedRowGroup">parent group</see> by
        ''' group rules, therefore parent model must be assigned by <see cref="Model">parent-model</see></remarks>
        Public Sub New(name As String, classification As ClassificationBase, rules As IEnumerable(Of RowGroupRule), model As Model)
            Me._rowGroupRuleClass = -1
            Me._name = name
            Me._groupType = RowGroupType.RuleBased
            Me._classification = classification
            Me._model = model
            '------------------------------
            Me._rows = Nothing
            Me._rules = rules
        End Sub


        ''' <summary>
        ''' Initializes a new instance of the <see cref="AddRowGroup" /> class.
        ''' </summary>
        ''' <param name="name">The name of the new Row Group.</param>
        ''' <param name="classification">The classification of rows assigned to the new group.</param>
        ''' <param name="rules">The Collection of <see cref="RowGroupRule">Rules</see> to assign to the Row Group.</param>
        ''' <param name="parentGroup">The parent group child will be attached to.</param>
        Public Sub New(name As String, classification As ClassificationBase, rules As IEnumerable(Of RowGroupRule), parentGroup As RowGroupBase)
            Me._rowGroupRuleClass = -1
            Me._name = name
            Me._groupType = RowGroupType.RuleBased
            Me._classification = classification
            Me._rules = rules
            Me._parentGroup = parentGroup
            ' The model comes from the parent group, so parentGroup must not be Nothing. A Nothing
            ' parent throws here, at construction, not in Execute.
            Me._model = Me._parentGroup.Model
            '------------------------------
            Me._rows = Nothing
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="AddRowGroup" /> class.
        ''' </summary>
        ''' <param name="removedGroupKeyValue">The original key of the removed Row Group.</param>
        ''' <param name="name">The name of the new Row Group.</param>
        ''' <param name="classification">The classification of rows assigned to the new group.</param>
        ''' <param name="rows">The Collection of rows to assign to the Row Group.</param>
        ''' <param name="parentGroup">The parent group child will be attached to.</param>
        ''' <param name="model">The model where to add the new Row Group.</param>
        Friend Sub New(removedGroupKeyValue As Integer, name As String, classification As ClassificationBase, rows As IEnumerable(Of Row), parentGroup As RowGroupBase, model As Model)
            '===========================
            'it is possible to use it for undo command that adds Group.
            '===========================
            Me._rowGroupRuleClass = removedGroupKeyValue
            ' This constructor takes both the parent and the model. The model is not read from the
            ' parent, so the two are stored as given.
            Me._name = name
            Me._groupType = RowGroupType.Manual
            Me._classification = classification
            Me._parentGroup = parentGroup
            Me._model = model
            '------------------------------
            Me._rows = rows
            Me._rules = Nothing
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="AddRowGroup" /> class.
        ''' </summary>
        ''' <param name="removedGroupKeyValue">The original key of the removed Row Group.</param>
        ''' <param name="name">The name of the new Row Group.</param>
        ''' <param name="classification">The classification of rows assigned to the new group.</param>
        ''' <param name="rules">The Collection of <see cref="RowGroupRule">Rules</see> to assign to the Row Group.</param>
        ''' <param name="parentGroup">The parent group child will be attached to.</param>
        ''' <param name="model">The model where to add the new Row Group.</param>
        Friend Sub New(removedGroupKeyValue As Integer, name As String, classification As ClassificationBase, rules As IEnumerable(Of RowGroupRule), parentGroup As RowGroupBase, model As Model)
            '===========================
            'it is possible to use it for undo command that adds Group.
            '===========================
            Me._rowGroupRuleClass = removedGroupKeyValue
            Me._name = name
            Me._groupType = RowGroupType.RuleBased
            Me._classification = classification
            Me._parentGroup = parentGroup
            Me._model = model
            '------------------------------
            Me._rows = Nothing
            Me._rules = rules
        End Sub

        ''' <summary>
        ''' Re-adds a removed container group (no rows, no rules).
        ''' </summary>
        Friend Sub New(removedGroupKeyValue As Integer, name As String, classification As ClassificationBase, parentGroup As RowGroupBase, model As Model)
            Me._rowGroupRuleClass = removedGroupKeyValue
            Me._name = name
            Me._groupType = RowGroupType.Container
            Me._classification = classification
            Me._parentGroup = parentGroup
            Me._model = model
        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        '''  Returns name of the new <see cref="Model"/> <see cref="RowGroup"/>.
        ''' </summary>
        Public ReadOnly Property Name As String
            Get
                Return Me._name
            End Get
        End Property

        ''' <summary>
        ''' The type of the new <see cref="Model"/> <see cref="RowGroup"/>.
        ''' </summary>
        Public ReadOnly Property GroupType As RowGroupType
            Get
                Return Me._groupType
            End Get
        End Property

        ''' <summary>
        ''' The Classification of the new <see cref="Model"/> <see cref="RowGroup"/>.
        ''' </summary>
        Public ReadOnly Property Classification As ClassificationBase
            Get
                Return Me._classification
            End Get
        End Property

        ''' <summary>
        ''' Collection of rows to assign to the new <see cref="Model"/> <see cref="ManualRowGroup"/>.
        ''' </summary>
        Public ReadOnly Property Rows As ReadOnlyCollection(Of Row)
            Get
                ' Each call builds a new list from _rows, so callers get a snapshot that changes
                ' to the group cannot alter. Nothing gives an empty collection, and a lazy
                ' sequence is enumerated again on every call.
                Dim list As List(Of DataModel.Row)
                If Me._rows Is Nothing Then
                    list = New List(Of Row)
                Else
                    list = New List(Of Row)(Me._rows)
                End If
                Return New ReadOnlyCollection(Of Row)(list)
            End Get
        End Property

        ''' <summary>
        ''' Collection of <see cref="RowGroupRule">Rules</see> to assign to the new <see cref="Model"/> <see cref="RuleBasedRowGroup"/>.
        ''' </summary>
        Public ReadOnly Property Rules As ReadOnlyCollection(Of RowGroupRule)
            Get
                Dim list As List(Of DataModel.RowGroupRule)
                ' Like Rows, this returns a fresh snapshot, and Nothing gives an empty collection.
                If Me._rules Is Nothing Then
                    list = New List(Of RowGroupRule)
                Else
                    list = New List(Of RowGroupRule)(Me._rules)
                End If
                Return New ReadOnlyCollection(Of RowGroupRule)(list)
            End Get
        End Property

        ''' <summary>
        ''' See <see cref="CommandBase.IsUndoable">Correspondent member of Command</see> for more details
        ''' </summary>
        Public Overrides ReadOnly Property IsUndoable() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' See <see cref="ModelDataCommandBase.Model">correspondent member of Command</see> for more details
        ''' </summary>
        Public Overrides ReadOnly Property Model As Model
            Get
                Return Me._model
            End Get
        End Property

        ''' <summary>
        ''' See <see cref="CommandBase.Undo">Correspondent member of <see cref="CommandBase"/></see> for more details
        ''' </summary>
        Public Overrides ReadOnly Property Undo() As CommandBase
            Get
                Return Me._undo
            End Get
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Adds the <see cref="Model">Group</see> to the <see cref="ModelDataCommandBase.Model">Command.Models</see>
        ''' </summary>
        ''' <returns>Boolean value depending on the succesfull transaction</returns>
        Friend Function Execute(ByVal rowGroupTracker As RowGroupTracker) As Boolean
            Dim Group As RowGroupBase = Nothing

            Try

                If Me.GroupType = RowGroupType.Ungrouped Then
                    Throw New ArgumentException("AddRowGroup Command cannot add new ungrouped Group.")
                End If
                '---------------------------------
                'ADD GROUP TO MODEL
                Group = Me.Model.Groups.Add(Me.Name, Me.GroupType, Me._classification)
                '------------------------------------------------------------------
                'SET GROUP PARENT
                If Not (Me._parentGroup Is Nothing) Then
                    ' The stored parent is passed through GetSameModelInstance together with this
                    ' command's model, and the parent is set to the group that call returns, not
                    ' to the stored reference.
                    Group.ParentGroup = rowGroupTracker.GetCurrentGroup(Me._parentGroup, Me.Model)
                End If
                '------------------------------------------------------------------
                'ADD ROWS TO GROUP
                If Me._rows Is Nothing = False Then
                    ' Only the Manual constructors set _rows, so this cast expects Groups.Add to
                    ' have returned a ManualRowGroup for a Manual type. A failed cast is caught
                    ' below and turns into False.
                    DirectCast(Group, ManualRowGroup).AddRows(Me._rows)
                    '------------------------------------------------------------------
                ElseIf Me._rules Is Nothing = False Then
                    Dim rule As DataModel.RowGroupRule
                    For Each rule In Me._rules
                        ' Rules are added one at a time in the order the sequence yields them. The
                        ' cast expects a RuleBasedRowGroup, because only the RuleBased
                        ' constructors set _rules.
                        DirectCast(Group, RuleBasedRowGroup).Rules.Add(rule)
                    Next
                End If
                ' The undo is created only after every step above succeeds. Until then Undo
                ' returns Nothing, and a failed Execute leaves any earlier value in place.
                Me._undo = New RemoveRowGroup(Group, Me.Model)
                ' For commands built by the public constructors this passes -1 as the removed key;
                ' the Friend constructors pass the key of the group being recreated, so the
                ' handler receives it together with the key of the group just created.
                rowGroupTracker.AddReplacedKey(Me._rowGroupRuleClass, Group.KeyValue)
                Return True
            Catch ex As Exception
                ' Every exception, including the Ungrouped check and failed casts, is reported
                ' here and returned as False rather than rethrown.
                Application.ReportError("UNABLE TO ADD ROWGROUP '" & Me.Name & "' TO MODEL", ex)
                Return False
            End Try
        End Function

#End Region

    End Class
End Namespace
