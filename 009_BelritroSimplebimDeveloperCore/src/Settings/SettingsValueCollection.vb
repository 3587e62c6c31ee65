Namespace Settings

  ''' <summary>
  '''   Kolekcija podataka postavki s indeksiranjem po nazivu postavke.
  ''' </summary>
  Public Class SettingsValueCollection
    Implements IEnumerable(Of SettingsValueBase)

#Region "Privatni atributi."

    ''' <summary>
    '''   Čvor podatka postavke koji sadrži ovu kolekciju.
    ''' </summary>
    Private ReadOnly _parent As SettingsNode

    ''' <summary>
    '''   Kolekcija podataka postavki.
    ''' </summary>
    Private _collection As Dictionary(Of String, SettingsValueBase)

#End Region

#Region "Konstruktori."

    ''' <summary>
    '''   Stvara novu kolekciju postavki.
    ''' </summary>
    ''' <param name="parent">Korijenski čvor nove kolekcije postavki.</param>
    Friend Sub New(parent As SettingsNode)

      Me._parent = parent
      ' Names are compared ignoring case, so "Height" and "height" refer to one value.
      Me._collection = New Dictionary(Of String, SettingsValueBase)(StringComparer.OrdinalIgnoreCase)

    End Sub

#End Region

#Region "Svojstva."

    ''' <summary>
    '''   Dohvaća čvor u kojem se nalazi ova kolekcija podataka postavki.
    ''' </summary>
    Public ReadOnly Property Parent As SettingsNode
      Get
        Return Me._parent
      End Get
    End Property

    ''' <summary>
    '''   Dohvaća kolekciju podataka postavki ovog čvora.
    ''' </summary>
    ''' <returns>Kolekcija podataka postavki ovog čvora.</returns>
    Friend ReadOnly Property BaseDictionary As Dictionary(Of String, SettingsValueBase)
      Get
        ' This returns the live dictionary, so changes made through it skip the blank-name check
        ' in Remove. The reference stays current only until Clear swaps in a new dictionary.
        Return Me._collection
      End Get
    End Property

    ''' <summary>
    '''   Dohvaća broj članova kolekcije postavki.
    ''' </summary>
    Public ReadOnly Property Count As Integer
      Get
        Return Me._collection.Count
      End Get
    End Property

#End Region

#Region "Metode."

    ''' <summary>
    '''   Broji podatke postavki u kolekciji koji imaju zadanu vrijednost
    '''   (vidi: <seealso cref="SettingsValueBase.HasValue"/>).
    ''' </summary>
    ''' <returns>Broj podataka postavki sa zadanom vrijednošću u kolekciji.</returns>
    Friend ReadOnly Property AssignedCount As Integer
      Get
        Dim assigned As Integer = 0 ' Broj podataka postavki u kolekciji.

        ' Values whose HasValue is False are skipped. For example, with texts "", " " and "x" the
        ' count is 1.
        For Each record As SettingsValueBase In Me

          ' Ako podatak postavke ima zadanu vrijednost.
          If record.HasValue Then assigned = assigned + 1

        Next

        Return assigned
      End Get
    End Property

#End Region

#Region "Metode."

    ''' <summary>
    '''   Uklanja podatak postavke s ovog čvora.
    ''' </summary>
    ''' <param name="name">Naziv zapisa postavke koja se uklanja s ovog čvora.</param>
    ''' <returns>Vrijednost: True - podatak je uklonjen; inače, False.</returns>
    Public Function Remove(name As String) As Boolean

      Dim result As Boolean

      ' Ako je naziv podatka prazan.
      If String.IsNullOrWhiteSpace(name) Then
        ' Null, empty and whitespace-only names return False without touching the dictionary.
        result = False

      Else

        ' Vraća, je li podatak uklonjen.
        result = Me._collection.Remove(name)

      End If

      Return result

    End Function

    ''' <summary>
    '''   Uklanja sve podatke postavki iz kolekcije.
    ''' </summary>
    ''' <remarks>Ova funkcija ne uklanja čvor s korijenskog čvora!</remarks>
    Public Sub Clear()

      ' This replaces the dictionary rather than emptying it. A reference taken earlier from
      ' BaseDictionary keeps the old values and no longer reflects this collection.
      Me._collection = New Dictionary(Of String, SettingsValueBase)(StringComparer.OrdinalIgnoreCase)

    End Sub

    ''' <summary>
    '''   Vraća uzlaznik podataka postavki.
    ''' </summary>
    ''' <returns>Uzlaznik zapisa postavki.</returns>
    Public Function GetEnumerator() As IEnumerator(Of SettingsValueBase) Implements IEnumerable(Of SettingsValueBase).GetEnumerator

      ' Adding or removing values during this enumeration throws InvalidOperationException, as
      ' with any Dictionary enumeration.
      Return Me._collection.Values.GetEnumerator()

    End Function

    ''' <summary>
    '''   Vraća uzlaznik podataka postavki.
    ''' </summary>
    ''' <returns>Uzlaznik zapisa postavki.</returns>
    Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator

      Return Me.GetEnumerator()

    End Function

#End Region

  End Class

End Namespace
