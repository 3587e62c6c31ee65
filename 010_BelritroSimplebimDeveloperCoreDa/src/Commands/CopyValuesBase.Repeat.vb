Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Query

Namespace Commands
  Partial Public MustInherit Class CopyValuesBase
    Inherits ModelDataCommandBase

    Private _undoGroup As ModelCommandGroup
    Private _regularExpression As String

    ''' <summary>
    ''' Konstruktor.
    ''' </summary>
    ''' <param name="table">Tabulka</param>
    ''' <param name="rows">Kolekce řádků, pro které budou cílové hodnoty nastaveny.</param>
    ''' <param name="columnIdentityTo">Identita sloupce, do kterého budou hodnoty zkopírovány.</param>
    ''' <remarks>Pozor, kolekce řádků nemusí být při předání zaručeně platná, tento aspekt se řeší až v akci.</remarks>
    Protected Sub New(ByVal table As Table, ByVal rows As IEnumerable(Of Row), ByVal columnIdentityTo As IdentityBase)
      ' StoreRow filters by Me.Table, so rows are stored only after the chained constructor has
      ' run.
      Me.New(table, columnIdentityTo)

      StoreRows(rows)
    End Sub

    ''' <summary>
    ''' Konstruktor.
    ''' </summary>
    ''' <param name="table">Tabulka</param>
    ''' <param name="rows">Kolekce řádků, pro které budou cílové hodnoty nastaveny.</param>
    ''' <param name="columnIdentityTo">Identita sloupce, do kterého budou hodnoty zkopírovány</param>
    ''' <param name="copyEmptyValues">Zdali mají být kopírovány i prázdné hodnoty.</param>
    ''' <param name="overwriteNonEmptyValues">Zdali mají být přepisovány neprázdné hodnoty.</param>
    ''' <param name="regularExpression">Regulární výraz zadaný uživatelem.</param>
    ''' <remarks>Pozor, kolekce řádků nemusí být při předání zaručeně platná, tento aspekt se řeší až v akci.</remarks>
    Public Sub New(ByVal table As Table, ByVal rows As IEnumerable(Of Row), ByVal columnIdentityTo As IdentityBase, ByVal copyEmptyValues As Boolean, ByVal overwriteNonEmptyValues As Boolean, ByVal regularExpression As String)
      Me.New(table, columnIdentityTo, copyEmptyValues, overwriteNonEmptyValues, regularExpression)

      StoreRows(rows)
    End Sub

    ''' <summary>
    ''' Uloží řádky, pro které funkce proběhne.
    ''' </summary>
    ''' <param name="rows">Kolekce řádků.</param>
    Private Sub StoreRows(ByVal rows As IEnumerable(Of Row))
      ' rows must not be Nothing. An empty sequence leaves _rows Nothing, so the command then
      ' covers the whole table.
      For Each row As Row In rows
        ' Přidáme do kolekce řádků, pro které funkce proběhne
        StoreRow(row)
      Next
    End Sub

    ''' <summary>
    ''' Přidá řádek do kolekce řádků, pokud patří do zadané tabulky.
    ''' </summary>
    ''' <param name="row">Řádek.</param>
    Private Sub StoreRow(ByVal row As Row)
      If row Is Nothing Then Return

      ' The collection is created before the table check, so rows that all belong to other tables
      ' still set HasRows and give an empty selection, not the whole table.
      If _rows Is Nothing Then
        _rows = New RowCollection()
      End If

      ' Reference comparison: rows of any other table are dropped without notice.
      If row.Table Is Me.Table Then
        _rows.Add(row)
      End If
    End Sub

    ''' <summary>
    ''' Vrací příznak, zdali je příkaz validní.
    ''' </summary>
    Public ReadOnly Property IsValid As Boolean
      Get
        ' Table is checked first because ColumnTo reads Me.Table.Columns.
        If Table Is Nothing Then Return False
        If ColumnTo Is Nothing Then Return False

        Return True
      End Get
    End Property

    ''' <summary>
    ''' Vrací tabulku.
    ''' </summary>
    Public ReadOnly Property Table As Table
      Get
        Return _table
      End Get
    End Property

    ''' <summary>
    ''' Vrací model.
    ''' </summary>
    Public Overrides ReadOnly Property Model As Model
      Get
        ' Does not check _table; read it only when a table is stored.
        Return _table.Model
      End Get
    End Property

    ''' <summary>
    ''' Vrací příznak, zdali collection obsahuje nějaké řádky.
    ''' </summary>
    Public ReadOnly Property HasRows As Boolean
      Get
        ' True once a row list was given, even if it is empty.
        Return _rows IsNot Nothing
      End Get
    End Property

    ''' <summary>
    ''' Uloží modifikovanou kolekci řádků, pokud jsou pro tuto akci nějaké řádky definovány (nemusí totiž jít o informaci o všech řádcích).
    ''' </summary>
    ''' <param name="modificationRowHandler">Rozhraní pro modifikaci kolekce řádků.</param>
    Friend Sub StoreModifiedRowCollection(ByVal modificationRowHandler As IModificationRowHandler)
      If Me.HasRows Then
        ' Without stored rows there is nothing to remap; ActualRows reads the table's rows when
        ' asked.
        _rows = modificationRowHandler.GetModifiedRowCollection(_rows, Model)
      End If
    End Sub

    ''' <summary>
    ''' Vrací aktuální řádky.
    ''' Pokud nejsou řádky definovány, vrací všechny řádky tabulky.
    ''' </summary>
    Public ReadOnly Property ActualRows As RowCollection
      Get
        If Me.HasRows Then
          Return _rows
        Else
          ' A new collection is built on each call while no rows are stored.
          Return New RowCollection(_table.Rows)
        End If
      End Get
    End Property

    ''' <summary>
    ''' Uloží tabulku.
    ''' </summary>
    ''' <param name="table">Tabulka.</param>
    Friend Sub StoreTable(ByVal table As Table)
      ' Rows stored earlier are not filtered again against the new table.
      _table = table
    End Sub

    ''' <summary>
    ''' Vrací cílový sloupec.
    ''' </summary>
    Public ReadOnly Property ColumnTo As ColumnBase
      Get
        Dim column As ColumnBase = Nothing

        ' Looked up by key on each read; Nothing if the table has no such column.
        If Me.Table.Columns.TryGet(ColumnIdentityTo.Key, column) Then
          Return column
        End If

        Return Nothing
      End Get
    End Property

    ''' <summary>
    ''' Vrací cílovou identitu sloupce.
    ''' </summary>
    Public ReadOnly Property ColumnIdentityTo As IdentityBase
      Get
        Return _columnIdentityTo
      End Get
    End Property

    ''' <summary>
    ''' Vrací příznak, zdali je akce Undoable.
    ''' </summary>
    Public Overrides ReadOnly Property IsUndoable As Boolean
      Get
        Return True
      End Get
    End Property

    ''' <summary>
    ''' Vrací příkaz obsahující akci, která vrací zpět
    ''' </summary>
    Public Overrides ReadOnly Property Undo As CommandBase
      Get
        ' Nothing until CreateUndo has run.
        Return _undoGroup
      End Get
    End Property

    ''' <summary>
    ''' Vrací příznak, zdali se mají kopírovat i prázdné hodnoty.
    ''' </summary>
    ''' <remarks>Implicitně False.</remarks>
    Public ReadOnly Property CopyEmptyValues As Boolean
      Get
        Return _copyEmptyValues
      End Get
    End Property

    ''' <summary>
    ''' Vrací příznak, zdali se mají přepisovat neprázdné hodnoty.
    ''' </summary>
    ''' <remarks>Implicitně False.</remarks>
    Public ReadOnly Property OverwriteNonEmptyValues As Boolean
      Get
        Return _overwriteNonEmptyValues
      End Get
    End Property

    ''' <summary>
    ''' Vrací regulární výraz zadaný uživatelem.
    ''' </summary>
    Public ReadOnly Property RegularExpression As String
      Get
        Return _regularExpression
      End Get
    End Property

    ''' <summary>
    ''' Vraci priznak, zdali je definován regulární výraz.
    ''' </summary>
    Public ReadOnly Property HasRegularExpression As Boolean
      Get
        ' An expression of only whitespace counts as none.
        Return Not (String.IsNullOrWhiteSpace(Me.RegularExpression))
      End Get
    End Property

    ''' <summary>
    ''' Vytvoří UndoGroup.
    ''' </summary>
    Protected Sub CreateUndo()
      ' Je nutné vytvořit undo
      _undoGroup = New ModelCommandGroup(Me)
    End Sub

    ''' <summary>
    ''' Přidá Undo ke skupině.
    ''' </summary>
    ''' <param name="item">Item</param>
    Protected Sub AddUndoCommand(ByVal item As CommandBase)

      ' CreateUndo must run first, otherwise _undoGroup is Nothing. Each CreateUndo call starts a
      ' new group and drops the undo commands collected before.
      _undoGroup.Commands.Add(item)
    End Sub
  End Class
End Namespace
