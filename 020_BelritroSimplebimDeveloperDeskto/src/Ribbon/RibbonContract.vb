' Defines the plain data objects that describe a ribbon. Groups carry a fixed key, a caption and
' their own tool collection, and they are stored in a collection that looks them up by that key.
' List items hold a data value with display text, and their equality and ordering both come from
' the data value alone. The event args hand a single list item to event handlers.
Imports System.Collections.ObjectModel

Namespace Ribbon
#Region "Ribbon objects"


''' <summary>
''' Defines a groups on the ribbon
''' </summary>
''' <remarks></remarks>
Public Class RibbonGroup

    Public Sub New(ByVal key As String, ByVal caption As String)

        _Key = key
        _Caption = caption
        _Tools = New RibbonToolCollection
        ' New groups default to near alignment and vertical layout, and every group starts with
        ' its own empty tool collection.
        _LayoutAlignment = RibbonGroupLayoutAlignment.Near
        _LayoutDirection = RibbonGroupLayoutDirection.Vertical

    End Sub

    Public ReadOnly Property Key As String

    Public Property Caption As String

    Public ReadOnly Property Tools As RibbonToolCollection

    Public Property LayoutDirection As RibbonGroupLayoutDirection

    Public Property LayoutAlignment As RibbonGroupLayoutAlignment

End Class


''' <summary>
''' Collection containing RibbonGroup objects, strongly typed KeyedCollection
''' </summary>
''' <remarks></remarks>
Public Class RibbonGroupCollection
    Inherits KeyedCollection(Of String, RibbonGroup)

    Public Sub New()
        ' Passing Nothing makes the collection use the default string comparer, so keys are
        ' case-sensitive, and adding a second group with the same key throws.
        MyBase.New(Nothing)
    End Sub

    Protected Overrides Function GetKeyForItem(item As RibbonGroup) As String
        ' Key is read-only, so the key stored at insert time always matches the group.
        Return item.Key
    End Function

End Class

''' <summary>
''' Sets properties for all objects in the ribbon: RibbonGroup, RibbonButton, RibbonComboBox, etc
''' </summary>
''' <remarks></remarks>
Public MustInherit Class RibbonItemBase

    Protected Sub New(ByVal key As String)

        _Key = key

    End Sub

    Public ReadOnly Property Key As String

    Public Property Tag As Object

End Class


#End Region

#Region "Ribbon lists"

''' <summary>
''' List item
''' </summary>
''' <remarks></remarks>
Public Class RibbonListItem
    Implements IComparable(Of RibbonListItem),
                IEquatable(Of RibbonListItem)

    Public Sub New(ByVal dataValue As Object, ByVal displayText As String)

        Me._DataValue = dataValue
        Me._DisplayText = displayText

    End Sub

    Public ReadOnly Property DataValue As Object

    Public ReadOnly Property DisplayText As String

    Private _tooltipText As String

    Public Property TooltipText As String
        Get
            ' A null or empty tooltip falls back to the data value's text: a DataValue of 42 with
            ' no tooltip returns "42".
            If String.IsNullOrEmpty(_tooltipText) Then
                Return Me.DataValue.ToString
            Else
                Return _tooltipText
            End If
        End Get
        Set(ByVal value As String)
            _tooltipText = value
        End Set
    End Property

    Public Overloads Function Equals(other As RibbonListItem) As Boolean Implements IEquatable(Of RibbonListItem).Equals

        If other Is Nothing Then Return False

        ' Equality ignores DisplayText, so items (5, "Five") and (5, "5") count as equal.
        Return Me._DataValue.Equals(other._DataValue)

    End Function

    ''' <summary>
    ''' Compares list items
    ''' </summary>
    ''' <param name="other"></param>
    ''' <returns></returns>
    Public Function CompareTo(other As RibbonListItem) As Integer Implements IComparable(Of RibbonListItem).CompareTo

        If Not TypeOf Me._DataValue Is IComparable Or
            Not TypeOf other._DataValue Is IComparable Then Throw New ArgumentException("Objects must be IComparable")

        ' Sorting follows the data values' own comparison, not the display text; the check above
        ' throws if either value cannot compare.
        Return DirectCast(_DataValue, IComparable).CompareTo(other._DataValue)

    End Function

End Class


''' <summary>
''' Ribbon list event
''' </summary>
''' <remarks></remarks>
Public Class RibbonListEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' The constructor is Friend, so only code in this assembly can create these args.
    ''' </summary>
    Friend Sub New(item As RibbonListItem)
        Me.Item = item
    End Sub

    Public ReadOnly Property Item As RibbonListItem

End Class

#End Region

End Namespace
