Imports System.IO

Namespace Settings

  ''' <summary>
  ''' Kolekcija postavki s indeksiranjem po nazivu ključa.
  ''' </summary>
  Public Class SettingsNodeCollection
    Implements IEnumerable(Of SettingsNode)

#Region "Privatni atributi."

    ''' <summary>
    '''   Korijenski čvor kolekcije postavki.
    ''' </summary>
    Private ReadOnly _parent As SettingsNode

    ''' <summary>
    '''   Kolekcija postavki.
    ''' </summary>
    Private _collection As Dictionary(Of String, SettingsNode)

#End Region

#Region "Konstruktori."

    ''' <summary>
    '''   Stvara novu kolekciju postavki.
    ''' </summary>
    ''' <param name="parent">Korijenski čvor nove kolekcije postavki.</param>
    Friend Sub New(parent As SettingsNode)

      Me._parent = parent
      ' Keys are compared ordinally, ignoring case, so "Wall" and "wall" address one node. The
      ' node keeps the casing of the key that created it.
      Me._collection = New Dictionary(Of String, SettingsNode)(StringComparer.OrdinalIgnoreCase)

    End Sub

#End Region

#Region "Funkcije."

    ''' <summary>
    '''   Dohvaća vrijednost čvora postavke prema pripadnom ključu. Ako čvor ne postoji, stvara ga.
    ''' </summary>
    ''' <param name="key">Ključ postavke čiji se čvor dohvaća.</param>
    ''' <returns>Čvor postavki s ključem.</returns>
    ''' <exception cref="ArgumentNullException">Ključ čvora postavki je prazan.</exception>
    Public Function GetOrAdd(key As String) As SettingsNode

      ' Null, empty and whitespace-only keys are all rejected here, while Remove returns False for
      ' them instead of throwing.
      If String.IsNullOrWhiteSpace(key) Then Throw New ArgumentNullException(NameOf(key), $"Ključ čvora postavki je prazan.")

      Dim node As SettingsNode = Nothing ' Čvor u kolekciji.

      ' Ako čvor za ključ postoji.
      If Not Me._collection.TryGetValue(key, node) Then

        ' Čvor ne postoji.
        node = New SettingsNode(key, Me._parent)
        ' Lookups with a different casing of this key find this same entry.
        Me._collection.Add(key, node)

      End If

      Return node

    End Function

    ''' <summary>
    '''   Učitava podatke kolekcije postavki iz ulaznog toka podatka.
    ''' </summary>
    ''' <param name="reader">Ulazni tok podataka.</param>
    ''' <exception cref="ArgumentNullException">Ulazni tok podataka je prazan.</exception>
    ''' <exception cref="ArgumentException">Ulazni tok podataka ne podržava čitanje.</exception>
    ''' <exception cref="EndOfStreamException">Došlo je do kraja ulaznog toka podatka.</exception>
    ''' <exception cref="Exception">Ostale iznimke.</exception>
    Friend Sub AddNodeFromStream(reader As BinaryReader)

      Dim key As String = reader.ReadString()
      ' Dictionary.Add throws ArgumentException if the stream repeats a key already present in any
      ' letter case. The node reads its own data before Add runs, so a failed read leaves the
      ' collection unchanged. The key comes first in the stream, before that node's data.
      Me._collection.Add(key, New SettingsNode(key, Me._parent, reader))

    End Sub

    ''' <summary>
    '''   Kopira sve čvorove postavki ove kolekcije u podređene čvorove ciljnog čvora postavki.
    ''' </summary>
    ''' <param name="target">Ciljni čvor postavki u čije se podređene čvorove kopiraju čvorovi.</param>
    ''' <param name="keepName">Zastavica koja se prosljeđuje kopiranju svakog čvora.</param>
    Friend Sub MergeTo(target As SettingsNode, keepName As Boolean)

      Dim targetNode As SettingsNode

      For Each node As SettingsNode In Me
        ' A target child with the same key, in any case, is reused and merged into. Target
        ' children with no matching source node are left in place.
        targetNode = target.Nodes.GetOrAdd(node.Key)
        node.MergeContentTo(targetNode, keepName)
      Next

    End Sub

    ''' <summary>
    '''   Dohvaća čvor postavki iz kolekcije prema pripadnom ključu.
    ''' </summary>
    ''' <param name="key">Ključ postavke čiji se čvor dohvaća.</param>
    ''' <param name="node">
    '''   [out] Varijabla u kojoj se sprema referenca na tražni čvor postavki; ako čvor s ključem
    '''   ne postoji, čuva se pretpostavljena vrijednost.
    ''' </param>
    ''' <returns>True - čvor postoji; inače False.</returns>
    ''' <exception cref="ArgumentNullException">Ključ čvora postavki je prazan.</exception>
    Public Function TryGetValue(key As String, ByRef node As SettingsNode) As Boolean

      If String.IsNullOrWhiteSpace(key) Then Throw New ArgumentNullException(NameOf(key), $"Ključ čvora postavki je prazan.")
      Return Me._collection.TryGetValue(key, node)

    End Function

#End Region

#Region "Svojstva."

    ''' <summary>
    '''   Dohvaća broj čvorova postavki u kolekciji.
    ''' </summary>
    Public ReadOnly Property Count As Integer
      Get
        Return Me._collection.Count
      End Get
    End Property

#End Region

#Region "Metode."

    ''' <summary>
    '''   <para>Uklanja sve čvorove postavki iz kolekcije.</para>
    '''   <para>Ova metoda čvora ne uklanja čvor s korijenskog čvora!</para>
    ''' </summary>
    Public Sub Clear()

      ' This swaps in a new dictionary instead of emptying the old one. An enumeration already
      ' running keeps going over the previous nodes.
      Me._collection = New Dictionary(Of String, SettingsNode)(StringComparer.OrdinalIgnoreCase)

    End Sub

    ''' <summary>
    '''   Uklanja čvor postavki iz kolekcije. 
    '''   <para>Ova metoda čvora ne uklanja čvor s korijenskog čvora!</para>
    ''' </summary>
    ''' <param name="key">Ključ čvora postavke koji se uklanja.</param>
    ''' <returns>Vrijednost: True - čvor je uklonjen; inače, False.</returns>
    Public Function Remove(key As String) As Boolean

      Dim result As Boolean

      ' Ako je ključ čvora prazan.
      If String.IsNullOrWhiteSpace(key) Then
        result = False

      Else

        ' Vraća, je li čvor uklonjen.
        result = Me._collection.Remove(key)

      End If

      Return result

    End Function

    ''' <summary>
    '''   Dohvaća uzlaznik elemenata kolekcije.
    ''' </summary>
    ''' <returns>Uzlaznik elemenata kolekcije.</returns>
    Public Function GetEnumerator() As IEnumerator(Of SettingsNode) Implements IEnumerable(Of SettingsNode).GetEnumerator

      ' Nodes come in the dictionary's value order, which is not guaranteed to match the order
      ' they were added.
      Return Me._collection.Values.GetEnumerator()

    End Function

    ''' <summary>
    '''   Dohvaća uzlaznik elemenata kolekcije.
    ''' </summary>
    ''' <returns>Uzlaznik elemenata kolekcije.</returns>
    Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator

      Return Me.GetEnumerator()

    End Function

#End Region

  End Class

End Namespace
