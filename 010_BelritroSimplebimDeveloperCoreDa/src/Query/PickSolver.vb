' Chooses a representative sample row from candidate row views, and can expand that row into the
' rows a pick covers. GetPickedRow picks the row by whichever CandidateSolver setting is present,
' in a fixed priority: no solver, then target table identity, then table filter, then referenced
' identities. GetPickedRows applies that choice to each candidate on its own. ExpandPickedRow runs
' the SampleExpander query against the picked row's model view and can keep only rows that have
' given classifications. IsSingleObject reports when neither a candidate solver nor an effective
' expansion is configured.
Option Explicit On
Option Infer Off
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

Namespace Query

Partial Public NotInheritable Class PickSolver
	Inherits PickSolverBase

#Region "Constructors"

	''' <summary>
	''' Initializes a new instance of the <see cref="PickSolver"/> class.
	''' </summary>
	''' <param name="name">Name.</param>
	''' <param name="description">Description.</param>
	''' <param name="tableFilter">Table filter.</param>
  Public Sub New(ByVal name As String, ByVal description As String, ByVal tableFilter As TableQueryItem)
		' Delegates to the four-argument constructor with no sample expander; the other overloads
		' likewise pass Nothing for whatever they omit.
		Me.New(name, description, tableFilter, Nothing)
	End Sub

	''' <summary>
	''' Initializes a new instance of the <see cref="PickSolver"/> class.
	''' </summary>
	''' <param name="name">Name.</param>
	''' <param name="description">Description.</param>
	''' <param name="sampleExpander">Sample expander.</param>
  Public Sub New(ByVal name As String, ByVal description As String, ByVal sampleExpander As SampleExpander)
		Me.New(name, description, Nothing, sampleExpander)
	End Sub

	''' <summary>
	''' Initializes a new instance of the <see cref="PickSolver"/> class.
	''' </summary>
	''' <param name="name">Name.</param>
	''' <param name="description">Description.</param>
  Public Sub New(ByVal name As String, ByVal description As String)
		Me.New(name, description, Nothing, Nothing)
	End Sub

#End Region

#Region "Overriden PickSolverBase methods"

	''' <summary>
	''' Whether the rule is relevant for the modelview
	''' </summary>
	''' <param name="modelView">Modelview</param>
	''' <returns>Whether the rule is relevant for the modelview</returns>
	Public Overrides Function IsRelevant(ByVal modelView As DataModelView.ModelView) As Boolean
		'Minden modellView-ra alkalmazható.
		Return True
	End Function

  ''' <summary>
  ''' Returns the sample row.
  ''' </summary>
  ''' <param name="candidates">Candidate row view collection.</param>
  ''' <returns>Sample row</returns>
  Public Overrides Function GetPickedRow(ByVal candidates As RowViewCollection) As RowView
    Dim sampleRow As RowView
    Dim referencedRows As RowCollection
    Dim referencedRowViews As RowViewCollection
    Dim currentModelView As ModelView

    Dim success As Boolean
    Dim id As IdentityBase

    ' If the table filter branch finds no match, or no branch applies, the result remains this
    ' Nothing.
    sampleRow = Nothing
    referencedRows = Nothing

    ' The branches are exclusive and tried in order, so a solver with a target table identity
    ' never reaches its table filter or referenced identity settings.
    If (Not HasCandidateSolver) Then
      'Without a candidate solver the first candidate is the sample row.
      sampleRow = candidates.First
    ElseIf (CandidateSolver.HasTargetTableIdentity) Then
      sampleRow = candidates.First
      currentModelView = sampleRow.Table.ModelView
      ' If the first candidate's table already carries the target identity, that candidate is
      ' returned without following any reference.
      If (sampleRow.Table.Identities.Contains(CandidateSolver.TargetTableIdentity)) Then
        success = True
      Else
        success = False
        ' Only the first referenced identity is followed in this branch; later ones are not
        ' consulted.
        id = CandidateSolver.ReferencedIdentities(0)
        'Follow the first referenced identity until a row of the target table is reached.
        Do While (sampleRow.Table.InScopeColumns.Contains(id))
          If (Not sampleRow.ModelRow.Helper.TryGetReferencedRows(id, referencedRows)) Then
            Exit Do
          End If
          ' Referenced rows come from the data model, so they are mapped back into the starting
          ' model view; rows that view filters out cannot be reached. For example, a row in table
          ' T1 follows id to a row in T2, and the search stops there only if T2 has the target
          ' identity.
          referencedRowViews = currentModelView.GetFilteredInRowCollection(CType(referencedRows, IEnumerable(Of DataModel.Row)))
          If (referencedRowViews.Count = 0) Then
            Exit Do
          End If
          sampleRow = referencedRowViews.First
          If (sampleRow.Table.Identities.Contains(CandidateSolver.TargetTableIdentity)) Then
            success = True
            Exit Do
          End If
        Loop
      End If
      ' The walk can stop before reaching the target table: the table may lack the id column, the
      ' row may have no references, or the filtered set may be empty. In each case the result is
      ' Nothing.
      If (Not success) Then
        sampleRow = Nothing
      End If
    ElseIf (CandidateSolver.HasTableFilter) Then
      ' The first candidate that matches the filter is taken, in candidate order.
      If (TypeOf CandidateSolver.TableFilter Is TableIdentityQueryItem) Then
        Dim identityQueryItem As TableIdentityQueryItem = CType(CandidateSolver.TableFilter, TableIdentityQueryItem)
        For Each candidate As RowView In candidates
          For Each identity As IdentityBase In identityQueryItem.Identities
            If (candidate.Table.Identities.Contains(identity)) Then
              sampleRow = candidate
              Exit For
            End If
          Next
          ' Exit For above leaves only the inner identity loop, so this check ends the outer
          ' candidate loop once a match is found.
          If (sampleRow IsNot Nothing) Then Exit For
        Next
      ElseIf (TypeOf CandidateSolver.TableFilter Is TableInstanceQueryItem) Then
        Dim instanceQueryItem As TableInstanceQueryItem = CType(CandidateSolver.TableFilter, TableInstanceQueryItem)
        For Each candidate As RowView In candidates
          ' Matches a candidate when its underlying model table equals the table named by the
          ' filter.
          If (candidate.Table.ModelTable = instanceQueryItem.Table) Then
            sampleRow = candidate
            Exit For
          End If
        Next
      ElseIf (TypeOf CandidateSolver.TableFilter Is TableClassificationQueryItem) Then
        Dim classificationQueryItem As TableClassificationQueryItem = CType(CandidateSolver.TableFilter, TableClassificationQueryItem)
        For Each candidate As RowView In candidates
          If (candidate.Table.Classifications.Contains(classificationQueryItem.Classification)) Then
            sampleRow = candidate
            Exit For
          End If
        Next
      End If
    ElseIf (CandidateSolver.HasReferencedIdentities) Then
      sampleRow = candidates.First
      currentModelView = sampleRow.Table.ModelView
      ' Each referenced identity is one hop from the row reached so far. For identities A then B,
      ' the result is the first row referenced via B from the first row referenced via A from the
      ' first candidate.
      For Each id In CandidateSolver.ReferencedIdentities
        success = False
        If (sampleRow.ModelRow.Helper.TryGetReferencedRows(id, referencedRows)) Then
          referencedRowViews = currentModelView.GetFilteredInRowCollection(CType(referencedRows, IEnumerable(Of DataModel.Row)))
          If (referencedRowViews.Count > 0) Then
            sampleRow = referencedRowViews.First
            success = True
          End If
        End If
        ' One missing hop discards the whole chain rather than returning a partial result.
        If (Not success) Then
          'ha nincs hivatkozott sor, akkor ez kizáró feltétel.
          sampleRow = Nothing
          Exit For
        End If
      Next
    End If

    Return sampleRow
  End Function

  ''' <summary>
  ''' Lekérdezi a minta sort.
  ''' </summary>
  Public Overrides Function GetPickedRows(ByVal candidates As RowViewCollection) As RowViewCollection
    Dim pickedRows As RowViewCollection = New RowViewCollection()

    For Each candidate As RowView In candidates
      ' Each candidate is solved alone by wrapping it in a one-element collection, so the
      ' first-candidate branches act on that candidate. Candidates that resolve to Nothing are
      ' left out.
      Dim pickedRowView As RowView = GetPickedRow(New RowViewCollection(candidate))
      If (pickedRowView IsNot Nothing) Then
        pickedRows.Add(pickedRowView)
      End If
    Next
    Return pickedRows
  End Function

#End Region

#Region "ExpandPickedRow method"

  Public Overloads Overrides Function ExpandPickedRow(ByVal sampleRow As DataModelView.RowView) As RowViewCollection
    Dim expandedRowViews As RowViewCollection
    Dim filteredRowViews As RowViewCollection
    Dim sampleExpanded As RowViewCollection
    Dim classification As ClassificationBase
    If (HasSampleExpander) Then
      If (SampleExpander.HasRowViewFilter) Then
        ' Runs the expander query starting from the sample row, inside the sample row's own model
        ' view.
        sampleExpanded = sampleRow.Table.ModelView.RunQuery(sampleRow, SampleExpander)
        filteredRowViews = New RowViewCollection()
        For Each rowView As DataModelView.RowView In sampleExpanded
          ' A row is kept while reject stays True, which happens only when it has every
          ' classification listed in the filter; the first missing classification drops it. Row
          ' view filters of other types keep every queried row.
          Dim reject As Boolean = True
          If (TypeOf SampleExpander.RowViewFilter Is RowViewClassificationQueryItem) Then
            For Each classification In CType(SampleExpander.RowViewFilter, RowViewClassificationQueryItem).RowClassifications
              If (rowView.Table.RowClassifications.HasClassification(classification, rowView)) Then
              Else
                reject = False
                Exit For
              End If
            Next
          End If
          If (reject) Then
            filteredRowViews.Add(rowView)
          End If
        Next
      Else
        ' Without a row view filter, the query result is returned as it is.
        filteredRowViews = sampleRow.Table.ModelView.RunQuery(sampleRow, SampleExpander)
      End If
      expandedRowViews = filteredRowViews
    Else
      'Csak egy elemű listát adok vissza, magát a sorviewt,
      expandedRowViews = New RowViewCollection(sampleRow)
    End If
    Return expandedRowViews
  End Function

#End Region

#Region "GetPickData method"

  Public Overrides Function GetPickData(ByVal sampleRow As DataModelView.RowView,
                                        ByVal pickedRows As DataModelView.RowViewCollection,
                                        ByVal style As Query.PickDataStyle) As Query.PickData
    Select Case style
      Case PickDataStyle.Minimal
      Case PickDataStyle.Expanded
      Case PickDataStyle.Full
    End Select
    Return Nothing
  End Function

#End Region

#Region "Properties"

  Public Overrides ReadOnly Property IsSingleObject() As Boolean
		Get
			' True only when no candidate solver is set and the expander is absent or has
			' expansion type None. An expander with any other expansion type makes this False even
			' without a candidate solver.
			If Not HasCandidateSolver AndAlso (Not HasSampleExpander OrElse SampleExpander.ExpansionType = SampleExpansionType.None) Then Return True
			Return False
		End Get
	End Property

	''' <summary>
	''' Whether the tooltip shall contain the value of the first object
	''' </summary>
  Public Property ShowSampleRowPropertiesInTooltip() As Boolean

  ''' <summary>
  ''' Whether a candidate solver has been set
  ''' </summary>
  Public ReadOnly Property HasCandidateSolver() As Boolean
    Get
      ' GetPickedRow checks this first and takes the first candidate when no solver is set.
      Return CandidateSolver IsNot Nothing
    End Get
  End Property

  ''' <summary>
  ''' CandidateSolver
  ''' </summary>
  Public ReadOnly Property CandidateSolver() As CandidateSolver

  ''' <summary>
  ''' Whether a sample expander has been set
  ''' </summary>
  Public ReadOnly Property HasSampleExpander() As Boolean
    Get
      ' ExpandPickedRow and IsSingleObject check this before reading SampleExpander, so the
      ' expander may be left Nothing.
      Return SampleExpander IsNot Nothing
    End Get
  End Property

  ''' <summary>
  ''' SampleExpander
  ''' </summary>
  Public Property SampleExpander() As SampleExpander

#End Region

End Class

End Namespace
