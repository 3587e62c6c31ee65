Imports System.IO
Imports sbn = Belritro.Simplebim.Developer.Core.Settings.Xml

Namespace Settings

  ''' <summary>
  '''   Sadrži podatak postavke tipa tekst.
  ''' </summary>
  <System.Diagnostics.DebuggerDisplay("{DebuggerDisplayValue}")>
  Partial Public Class SettingsStringValue
    Inherits SettingsValueBase

#Region "Privatni atributi."

    ''' <summary>
    '''   Vrijednosti podatka čvora postavki.
    ''' </summary>
    Private _value As String

    ''' <summary>
    '''   Tip enkripcije podatka čvora postavki.
    ''' </summary>
    Private _encryption As EncryptionType

    Friend Sub New(name As String, value As String, encryption As EncryptionType)
      MyBase.New(name)
      Me._value = value
      Me._encryption = encryption
    End Sub

    Friend Sub New(name As String, reader As BinaryReader)
      MyBase.New(name)
      Me._encryption = CType(reader.ReadByte(), EncryptionType)
      Me._value = reader.ReadString()
    End Sub

#End Region

#Region "Funkcije."

    ''' <summary>
    '''   Stvara novu tekstualnu vrijednost ovog podatka.
    ''' </summary>
    ''' <returns>Nova objekt tekstualne vrijednosti ovog podatka.</returns>
    Friend Overrides Function CreateCopy() As SettingsValueBase

      ' Strings are immutable, so the copy can share the text with this value.
      Return New SettingsStringValue(Me.Name, Me.Value, Me.Encryption)

    End Function

    ''' <summary>
    '''   Piše podatak postavke.
    ''' </summary>
    ''' <param name="writer">Izlazni tok podataka objekta.</param>
    Friend Overrides Sub WriteToStream(writer As BinaryWriter)

      writer.Write(CByte(9))
      Dim str As New sbn.StringValue(Me)
      ' The marker byte goes first, then the encryption type as one byte, then the text, and a
      ' reader must take them in this order. CByte throws OverflowException for an encryption
      ' value outside 0 to 255.
      writer.Write(CByte(Me.Encryption))
      writer.Write(str.Value)

    End Sub

#End Region

#Region "Svojstva."

    ''' <summary>
    '''   Dohvaća vrijednost: True - podatak postavke ima zadanu vrijednost; inače, False.
    ''' </summary>
    Friend Overrides ReadOnly Property HasValue As Boolean
      Get
        ' Text that is only whitespace counts as having no value, so such a value is not counted
        ' as assigned.
        Return Not String.IsNullOrWhiteSpace(Me._value)
      End Get
    End Property

    ''' <summary>
    '''   Dohvaća ili postavlja vrijednost podatka postavke.
    ''' </summary>
    Public Property Value As String
      Get
        Return Me._value
      End Get
      Set(value As String)
        Me._value = value
      End Set
    End Property

    ''' <summary>
    '''   Dohvaća vrijednost podatka postavke.
    ''' </summary>
    Public Overrides ReadOnly Property ValueAsObject As Object
      Get
        Return Me._value
      End Get
    End Property

    ''' <summary>
    '''   Dohvaća ili postavlja tip šifriranja podatka postavke.
    ''' </summary>
    Public Property Encryption As EncryptionType
      Get
        Return Me._encryption
      End Get
      Set(value As EncryptionType)
        Me._encryption = value
      End Set
    End Property

    ''' <summary>
    '''   Dohvaća niz s oblikovanim podatkom za prikaz u programskom alatu Visual Studio.
    ''' </summary>
    Public ReadOnly Property DebuggerDisplayValue As String
      Get
        Dim value As String

        value = String.Format("TEXT: {0} = {1}", Me.Name, Me.Value)

        ' Both encrypted kinds show the same tag, and any other type adds none.
        Select Case Me.Encryption

          Case EncryptionType.Encrypted
            value = value & " [Šifriran]"

          Case EncryptionType.UserEncrypted
            value = value & " [Šifriran]"

        End Select

        Return value
      End Get
    End Property

#End Region

  End Class

End Namespace
