Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel
  <System.Diagnostics.DebuggerDisplay("{DebuggerDisplayValue}")>
  Partial Public Class RuleBasedRowGroup
    Inherits RowGroupBase

#Region "Private Fields"
    ''' <summary>
    ''' Holds the rule (available only for rule based groups)
    ''' </summary>
    Private _rule As ModelRowQueryBase

    ''' <summary>
    ''' Indicates that the rows must be refreshed.
    ''' </summary>
    Private _rowsDirty As Boolean

    ''' <summary>
    ''' Holds all distinct table keys used by the rule. It is used for identifying if an added row is relevant
    ''' </summary>
    Private _allowedTableKeys As New HashSet(Of Integer)

    ''' <summary>
    ''' Holds all distinct column keys used by the rule. It is used for identifying if a cell change is relevant
    ''' </summary>
    Private _usedColumnKeys As New HashSet(Of Integer)
#End Region

#Region "Virtual Overrides"

    ''' <summary>
    ''' The rule is written as its own nested sub-section, which is closed only after the rule has
    ''' appended all of its content.
    ''' </summary>
    Protected Overrides Sub AppendChildToStream(section As StreamSectionWriter)
      Dim ruleSection As StreamSectionWriter

      ruleSection = New StreamSectionWriter(60, section)
      '   Append the rule (a group without one writes an empty section)
      If _rule IsNot Nothing Then _rule.AppendToStreamAsSubSection(ruleSection)
      ruleSection.Close()
      Return
    End Sub

    Public Overrides ReadOnly Property GroupType As RowGroupType
      Get
        Return RowGroupType.RuleBased
      End Get
    End Property

#End Region

#Region "Rule"

        ''' <summary>
        ''' Returns an empty collection when there is no rule. When the rule allows no tables, this
        ''' also includes every table that owns a column matched by the rule's identities.
        ''' </summary>
        Public ReadOnly Property TablesUsedByRule() As TableReadOnlyCollection
            Get

                Dim result As TableCollection
                Dim TableKeyValue As Integer = Nothing
                result = New TableCollection
                If HasRule Then
                    For Each TableKeyValue In AllowedTableKeys
                        result.Add(Me.Model.Tables(TableKeyValue))
                    Next
                End If
                Return result.AsReadOnly

            End Get
        End Property

#End Region

#Region "Virtual Overrides"

    Protected Overrides Sub HandlePrepareReplace(ByVal other As RowGroupBase)
    End Sub

    Protected Overrides Sub UpdateRowsIfNeeded()
      ' The engine runs only when the rows were flagged stale since the last run, so repeated
      ' calls stay cheap.
      RuleBasedRowsSetByModel()
    End Sub

    Public ReadOnly Property HasRule As Boolean
      Get
        Return _rule IsNot Nothing
      End Get
    End Property

#End Region

#Region "Rule"

#Region "Public"

        Public Property Rule As ModelRowQueryBase
            Get
                Return _rule
            End Get
            Set(value As ModelRowQueryBase)

                '   Set value                
                _rule = value
                '   Mark as dirty
                _rowsDirty = True

                ' The key sets must be rebuilt before the event is raised, so handlers see
                ' relevance checks that match the new rule.
                UpdateRuleKeys()

                '   Raise event
                If Me.IsConnected Then
                    '   Raise changed event on model
                    Me.Model.OnRowGroupRuleChanged(New RowGroupRuleChangedEventArgs(Me))
                End If

            End Set
        End Property

#End Region

#End Region

#Region "Virtual Overrides"

    Public Overrides ReadOnly Property CanHaveLocalRows As Boolean
      Get
        Return True
      End Get
    End Property

    Public Overrides ReadOnly Property CanFilterChildGroups As Boolean
      Get
        Return True
      End Get
    End Property

    ''' <summary>
    ''' This only flags the rows as stale. Unlike the model event handlers, it raises no rows-set
    ''' event.
    ''' </summary>
    Friend Sub InvalidateRows()
      _rowsDirty = True
    End Sub

    Private Sub RuleBasedRowsSetByModel()
      Dim rows As RowCollection

      rows = Nothing

      If Not _rowsDirty Then
        Return
      End If

      ' The flag is cleared first, so the next call does not run the engine again unless new
      ' changes arrive.
      _rowsDirty = False

      If _rule IsNot Nothing Then
        rows = Engine.Run(_rule)
      Else
        rows = Nothing
      End If

      '   Update all row criteria collections, they are used for changes and what if analysis    
      If rows Is Nothing Then
        ' Having no rule, or getting no result from the engine, leaves the group with an empty
        ' collection. SetRowsInternal never receives Nothing.
        rows = New RowCollection
      End If

      SetRowsInternal(rows, True)

      Return
    End Sub

#End Region

#Region "Friend Methods"

    Friend Function CellChangeRelevant(ByVal e As CellValueChangeEventArgs) As Boolean
      ' Both relevance checks need the key sets built by the Rule setter. Until a rule is
      ' assigned, they are empty.
      Return _usedColumnKeys.Contains(e.ColumnKey.Value)
    End Function

    Friend Function RowAddedRelevant(ByVal e As RowAddedEventArgs) As Boolean
      ' Only rows of tables the rule uses make the group stale. Rows of any other table are
      ' ignored.
      Return _allowedTableKeys.Contains(e.Row.TableKeyValue)
    End Function

#End Region

#Region "Rule"

#Region "Private"

        Private Sub UpdateRuleKeys()
            Dim tables As TableReadOnlyCollection
            Dim column As ColumnBase
            Dim valueQueryItem As ValueQueryItem
            Dim table As Table

            column = Nothing

            ' The sets are replaced, not cleared. An earlier copy from AllowedTableKeys keeps its
            ' old contents.
            _allowedTableKeys = New HashSet(Of Integer)
            _usedColumnKeys = New HashSet(Of Integer)

            If Not HasRule Then
                Return
            End If

            tables = _rule.AllowedTables

            For Each table In tables
                _allowedTableKeys.Add(table.KeyValue)
            Next

            For Each queryItem In _rule.QueryItems
                If TypeOf queryItem Is ValueQueryItem Then
                    valueQueryItem = CType(queryItem, ValueQueryItem)
                    For Each identity In valueQueryItem.ColumnIdentities
                        '   If there are no relevant tables, we consider all columns
                        If tables.Count = 0 Then
                            For Each column In Me.Model.Identities.GetUsedInColumns(identity)
                                ' This check ensures each column's table is considered only once.
                                ' The add to the column set would ignore duplicates anyway.
                                If Not _usedColumnKeys.Contains(column.KeyValue) Then
                                    '   Add the column key to the list 
                                    _usedColumnKeys.Add(column.KeyValue)
                                    '   To find a common way to detect both cell change, and row removed events
                                    '   we calculate using only rows related to this row group. To archive consistency, 
                                    '   we add columns from other tables as well.
                                    If Not _allowedTableKeys.Contains(column.TableKeyValue) Then
                                        _allowedTableKeys.Add(column.TableKeyValue)
                                    End If
                                End If
                            Next
                        Else
                            '   Add the column of each relevant table that has this identity
                            For Each usedTable As Table In tables
                                ' A table without a column for this identity adds nothing. Column
                                ' is overwritten on each successful lookup.
                                If usedTable.TryGetColumn(identity, column) Then
                                    _usedColumnKeys.Add(column.KeyValue)
                                End If
                            Next
                        End If

                    Next
                End If
            Next


        End Sub

        Friend ReadOnly Property AllowedTableKeys As System.Collections.ObjectModel.ReadOnlyCollection(Of Integer)
            Get
                ' Callers get a snapshot copy, so later rule changes do not alter it. The order
                ' follows the hash set and is not defined.
                Return (New List(Of Integer)(_allowedTableKeys)).AsReadOnly
            End Get
        End Property
#End Region

#End Region

#Region "Overrides"




    ''' <summary>
    ''' Processes new group that will becmoe a child of this group
    ''' </summary>
    ''' <param name="item"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub HandleChildGroupAdded(ByVal item As RowGroupBase)
      '   We postpone processing all new childs till the next row query. No extra processing here.
    End Sub

    ''' <summary>
    ''' Processes group removal from this group
    ''' </summary>    
    ''' <remarks></remarks>
    Protected Overrides Sub HandleChildGroupRemoved(ByVal item As RowGroupBase)
      '   We do not need to do any clean-up here, since the model is responsible for it.
    End Sub

#End Region

#Region "Event Handlers"



        Private Sub RaiseRowsSet(ByVal group As RowGroupBase)
            Me.Model.OnRowGroupRowsSet(New RowGroupRowsSetEventArgs(group))
            ' The event is raised once per level, from this group up to the last ancestor that has
            ' no parent group.
            If group.HasParentGroup Then
                RaiseRowsSet(group.ParentGroup)
            End If
        End Sub

#End Region

#Region "DebuggerDisplayValue"


    ''' <summary>
    ''' Value being displayed in the editor during debugging
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public Overrides ReadOnly Property DebuggerDisplayValue As String
            Get
                Return Me.DebuggerDisplayValueBase("")
            End Get
        End Property

#End Region

#Region "Classs Generic Overrides"

        Protected Overrides Sub HandleBaseDisposing()

            '   Clear rule and disconect it from the group
            _rule = Nothing

            Return
        End Sub

#End Region

    End Class

End Namespace
