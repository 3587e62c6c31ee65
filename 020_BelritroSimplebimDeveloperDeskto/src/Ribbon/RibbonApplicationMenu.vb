Option Explicit On
Option Strict On

Imports System.Drawing

Namespace Ribbon

#Region " Class Ribbon "

   ''' <summary>
   ''' Defines mainapplication menu button This is the acces to main window functions. 
   ''' </summary>
   Public Class RibbonApplicationMenu

      ''' <summary>
      ''' Defines a ToolAreaLeft Collection
      ''' </summary>
      Private _toolAreaLeft As RibbonToolCollection

      ''' <summary>
      ''' Defines ToolAreaRight Collection
      ''' </summary>
      Private _toolAreaRight As RibbonToolCollection

      ''' <summary>
      ''' Defines a foot bar collection. This is the lowest bar in the application menu.
      ''' </summary>
      Private _footerToolbar As RibbonToolCollection

      ''' <summary>
      ''' Nothing until a caller sets Image.
      ''' </summary>
      Private _image As Image

      ''' <summary>
      ''' The three collections are created once and never replaced, so callers fill them in place.
      ''' </summary>
      Public Sub New()
         _toolAreaLeft = New RibbonToolCollection
         _toolAreaRight = New RibbonToolCollection
         _footerToolbar = New RibbonToolCollection
      End Sub

      ''' <summary>
      ''' Read-only means the collection instance is fixed, while its contents stay changeable.
      ''' </summary>
      Public ReadOnly Property ToolAreaLeft() As RibbonToolCollection
         Get
            Return _toolAreaLeft
         End Get
      End Property

      Public ReadOnly Property ToolAreaRight() As RibbonToolCollection
         Get
            Return _toolAreaRight
         End Get
      End Property

      Public ReadOnly Property FooterToolbar() As RibbonToolCollection
         Get
            Return _footerToolbar
         End Get
      End Property

      ''' <summary>
      ''' Stored as given; Nothing is allowed and is also the starting value.
      ''' </summary>
      Public Property Image() As Image
         Get
            Return _image
         End Get
         Set(ByVal value As Image)
            _image = value
         End Set
      End Property

   End Class

#End Region

End Namespace
