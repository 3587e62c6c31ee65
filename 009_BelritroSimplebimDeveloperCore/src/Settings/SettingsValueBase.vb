Imports System.IO

Namespace Settings

  ''' <summary>
  '''   Temeljna klasa podatka postavke.
  ''' </summary>
  Public MustInherit Class SettingsValueBase

    ''' <summary>
    '''   Type byte that WriteToStream writes before the payload and AddValuesFromStream reads back.
    ''' </summary>
    Friend Enum ValueKind As Byte
      Argb = 1
      [Boolean] = 2
      [Double] = 3
      Guid = 4
      Image = 5
      IntegerList = 6
      [Integer] = 7
      StringList = 8
      [String] = 9
      Text = 10
      Uri = 11
    End Enum

#Region "Privatni atributi."

    ''' <summary>
    '''   Naziv ovog podatka.
    ''' </summary>
    Private ReadOnly _name As String

#End Region

#Region "Konstruktori."

    ''' <summary>
    '''   Stvara novi objekt podatka postavke.
    ''' </summary>
    ''' <param name="name">Naziv novog objekta podatka postavke.</param>
    Friend Sub New(name As String)

      ' The name is fixed here and has no setter, so a rename needs a new value object. Subclasses
      ' must set it through this constructor.
      Me._name = name

    End Sub

#End Region

#Region "Metode."

    ''' <summary>
    '''   Stvara novu kopiju ovog podatka.
    ''' </summary>
    ''' <returns>Nova objekt kopija ovog podatka.</returns>
    Friend MustOverride Function CreateCopy() As SettingsValueBase

    ''' <summary>
    '''   Piše podatak postavke.
    ''' </summary>
    ''' <param name="writer">Izlazni tok podataka objekta.</param>
    Friend MustOverride Sub WriteToStream(writer As BinaryWriter)

#End Region

#Region "Svojstva."

    ''' <summary>
    '''   Dohvaća naziv ovog podatka.
    ''' </summary>
    Public ReadOnly Property Name As String
      Get
        Return Me._name
      End Get
    End Property

    ''' <summary>
    '''   Dohvaća vrijednost ovog podatka.
    ''' </summary>
    ''' <value>Vrijednost podatka.</value>
    Public MustOverride ReadOnly Property ValueAsObject As Object

    ''' <summary>
    '''   Dohvaća vrijednost: True - podatak postavke ima zadanu vrijednost; inače, False.
    ''' </summary>
    Friend MustOverride ReadOnly Property HasValue As Boolean

#End Region

  End Class

End Namespace
