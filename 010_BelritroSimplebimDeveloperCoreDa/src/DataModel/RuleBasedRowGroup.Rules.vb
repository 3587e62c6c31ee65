' Keeps a row group whose rows come from rule queries rather than manual assignment. Cell edits
' and row additions mark the group stale only when some rule says the change matters, then raise a
' rows-set notification on the group and each ancestor. UpdateMyRows later recomputes the rows by
' running each rule's query and folding the results together, and only if the flag it checks is
' enabled. TablesUsedByRules reports the distinct tables referenced by the rules.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports jalroNia.Core.Config
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel

    <DebuggerDisplay("RuleBasedRowGroup, Name = {name}")>
    Partial Public Class RuleBasedRowGroup
        Inherits RowGroupBase


        ''' <summary>
        ''' Every constructor creates this collection with this group as its owner, so it is never
        ''' Nothing.
        ''' </summary>
        Private _rules As RowGroupRuleCollection
        ''' <summary>
        ''' Dirty flag that defers recomputation: event handlers and SetNeedsUpdate set it, and
        ''' UpdateMyRows clears it.
        ''' </summary>
        Private _doUpdateRowsOnModelChange As Boolean

        Public Sub New(ByVal name As String, ByVal classification As Identification.ClassificationBase, ByVal model As Model)
            MyBase.New(name, classification, model)
            _rules = New RowGroupRuleCollection(Me)
        End Sub

        Friend Sub New(ByVal parent As ModelRowGroupCollection, ByVal name As String, ByVal classification As Identification.ClassificationBase, ByVal model As Model)
            MyBase.New(parent, name, classification, model)
            _rules = New RowGroupRuleCollection(Me)
        End Sub


#Region "Overrides"



        ''' <summary>
        ''' Gathers table indexes from every rule into a set, so a table shared by several rules
        ''' appears once. With no rules, the result is an empty collection.
        ''' </summary>
        Public ReadOnly Property TablesUsedByRules As TableReadOnlyCollection
            Get
                Dim result As TableCollection
                If _rules.Count > 0 Then

                    Dim tableKeys As New HashSet(Of Int32)
                    For Each r As RowGroupRule In _rules
                        For Each k As Int32 In r.TableIndex
                            If Not tableKeys.Contains(k) Then
                                tableKeys.Add(k)
                            End If
                        Next
                    Next

                    result = New TableCollection
                    For Each k As Int32 In tableKeys
                        result.Add(Me.Model.Tables(k))
                    Next

                Else
                    result = New TableCollection
                End If

                Return result.AsReadOnly
            End Get
        End Property



#End Region

#Region "Properties"
        Public ReadOnly Property Rules As RowGroupRuleCollection
            Get
                Return _rules
            End Get
        End Property



#End Region

#Region "Methods"


#Region "Internal Methods"
        Friend Sub SetNeedsUpdate()
            Me._doUpdateRowsOnModelChange = True
        End Sub

#End Region

#Region "Private Methods"

        Private Sub UpdateMyRows()
            Dim newRows As RowCollection = Nothing
            Dim ruleRows As RowCollection

            ' Nothing is recomputed unless this configuration flag is enabled.
            If ApplicationConfig.Instance.IsEnabled(276) Then
                newRows = Nothing
                If _doUpdateRowsOnModelChange Then
                    ' The flag is cleared before the queries run, so later calls skip work until
                    ' another change marks the group stale.
                    Me._doUpdateRowsOnModelChange = False

                    If Me._rules.Count = 0 Then
                        newRows = New RowCollection
                    Else
                        ' Results are folded from left to right, and the first rule's UseAndLogic
                        ' is ignored. For example, A gives {1,2,3}, B with AND gives {2,3,4}, and
                        ' C with OR gives {5}. The result is then ({1,2,3}∩{2,3,4})∪{5} = {2,3,5}.
                        ' Reordering the rules can change the result.
                        For Each r As RowGroupRule In _rules
                            ruleRows = Engine.Run(r.Query)

                            If newRows Is Nothing Then
                                newRows = ruleRows
                            ElseIf r.UseAndLogic Then
                                newRows.Intersect(ruleRows)
                            Else
                                newRows.Merge(ruleRows)
                            End If

                        Next
                    End If

                    Me.SetRowsInternal(newRows, True)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Recurses upward, so the model raises one rows-set event for this group and one for each
        ''' ancestor up to the root.
        ''' </summary>
        Private Sub FireModelChangedOnRuleBasedRowGroup(group As RowGroupBase)
            Me.Model.OnRowGroupRowsSet(New RowGroupRowsSetEventArgs(group))
            If group.HasParentGroup Then
                Me.FireModelChangedOnRuleBasedRowGroup(group.ParentGroup)
            End If
        End Sub


#End Region

#Region "Event handlers"

        Friend Overrides Sub HandleParentGroupChanged()
            ' Propagates down to the children only when the new parent is rule-based. Otherwise,
            ' the call does nothing.
            If Me.ParentGroup IsNot Nothing AndAlso Me.ParentGroup.GroupType = RowGroupType.RuleBased Then
                For Each g As RowGroupBase In Me.ChildGroups
                    g.HandleParentGroupChanged()
                Next
            End If
        End Sub



        Protected Overrides Sub HandleCellValueChanged(e As CellValueChangeEventArgs)
            ' Stops at the first rule that reports the change as relevant, so one edit causes at
            ' most one notification chain.
            For Each r As RowGroupRule In _rules
                If r.TriggersChangesReevaluation(e) Then
                    Me._doUpdateRowsOnModelChange = True
                    Me.FireModelChangedOnRuleBasedRowGroup(Me)
                    Exit For
                End If
            Next
        End Sub

        Protected Overrides Sub HandleRowAdded(e As RowAddedEventArgs)
            For Each r As RowGroupRule In _rules
                If r.TriggersRowReevaluation(e) Then
                    ' Only marks the group stale. The rows themselves are rebuilt later by
                    ' UpdateMyRows.
                    Me._doUpdateRowsOnModelChange = True
                    Me.FireModelChangedOnRuleBasedRowGroup(Me)
                    Exit For
                End If
            Next
        End Sub


#End Region

#End Region


    End Class
End Namespace
