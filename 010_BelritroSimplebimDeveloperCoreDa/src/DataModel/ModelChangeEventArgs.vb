Imports System.Collections.ObjectModel


Namespace DataModel
    ''' <summary>
    ''' A class for capturing information about converted <seealso cref="DataModel.Columns.ColumnType"/>.
    ''' </summary>
    Public Class ColumnConvertedEventArgs
        Inherits EventArgs

#Region "Private Fields"

        ''' <summary>
        ''' The <seealso cref="ColumnBase"/> which type is
        ''' <seealso cref="DataModel.Columns.ColumnType"/>.
        ''' </summary>
        Private ReadOnly _column As ColumnBase

        ''' <summary>
        ''' The <seealso cref="DataModel.Columns.ColumnType"/> of converted <seealso cref="ColumnBase"/>.
        ''' </summary>
        Private ReadOnly _convertedFrom As Columns.ColumnType

        ''' <summary>
        ''' The <seealso cref="DataModel.Columns.ColumnType"/> to which the
        ''' <seealso cref="ColumnBase"/> is converted.
        ''' </summary>
        Private ReadOnly _convertedTo As Columns.ColumnType

#End Region ' Private Fields

#Region "Public Properties"

        ''' <summary>
        ''' Gets the <seealso cref="ColumnBase"/> which <seealso cref="DataModel.Columns.ColumnType"/> was changed.
        ''' </summary>
        Public ReadOnly Property Column() As ColumnBase
            Get
                Return _column
            End Get
        End Property

        ''' <summary>
        ''' Gets the <seealso cref="DataModel.Columns.ColumnType"/> of converted <seealso cref="ColumnBase"/>.
        ''' </summary>
        Public ReadOnly Property ConvertedFrom() As Columns.ColumnType
            Get
                Return _convertedFrom
            End Get
        End Property

        ''' <summary>
        ''' Gets the <seealso cref="DataModel.Columns.ColumnType"/> to which the
        ''' <seealso cref="ColumnBase"/> is converted.
        ''' </summary>
        Public ReadOnly Property ConvertedTo() As Columns.ColumnType
            Get
                Return _convertedTo
            End Get
        End Property

#End Region ' Public Properties

#Region "Internal Methods"

        ''' <summary>
        ''' The values are stored as given, without validation. A column of Nothing, or equal from
        ''' and to types, are not rejected.
        ''' </summary>
        Friend Sub New(ByVal column As ColumnBase, _
                       ByVal convertedFrom As Columns.ColumnType, _
                       ByVal convertedTo As Columns.ColumnType)
            _column = column
            _convertedFrom = convertedFrom
            _convertedTo = convertedTo
        End Sub

#End Region ' Internal Methods

    End Class

    ''' <summary>
    ''' A class for capturing all model changes which occur since last 'EndChange'
    ''' method call.
    ''' </summary>
    Public Class ModelChangeEventArgs
        Inherits EventArgs

#Region "Private Fields"

        ''' <summary>
        ''' Collection of all changes in the Model.
        ''' </summary>
        Private ReadOnly _changeList As List(Of EventArgs)

#End Region ' Private Fields

#Region "Public Properties"

        ''' <summary>
        ''' List of model change events.
        ''' </summary>
        Public ReadOnly Property ModelChangeEvents() As _
            ReadOnlyCollection(Of EventArgs)
            Get
                ' AsReadOnly wraps the live list rather than copying it. Callers cannot modify it,
                ' but later Add calls show through any wrapper already handed out.
                Return _changeList.AsReadOnly()
            End Get
        End Property

#End Region ' Public Properties

#Region "Internal Methods"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="ModelChangeEventArgs"/> class.
        ''' </summary>
        Friend Sub New()
            ' This starts with no changes, so ModelChangeEvents is empty, not Nothing.
            _changeList = New List(Of EventArgs)()
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="ModelChangeEventArgs"/> class.
        ''' </summary>
        ''' <param name="seed">
        ''' Initial <see cref="ModelChangeEventArgs"/> object; its
        ''' <seealso cref="ModelChangeEvents"/> list will be copied into returned
        ''' instance.
        ''' </param>
        Friend Sub New(ByVal seed As ModelChangeEventArgs)
            ' The list is copied, so later Add calls on this instance or on the seed do not affect
            ' each other. The EventArgs items themselves are shared. A seed of Nothing throws
            ' NullReferenceException.
            _changeList = New List(Of EventArgs)(seed._changeList)
        End Sub

        ''' <summary>
        ''' Add <paramref name="args"/> to this.ModelChangeEvents list.
        ''' </summary>
        ''' <param name="args">
        ''' <see cref="EventArgs"/> to be added.
        ''' </param>
        Friend Sub Add(ByVal args As EventArgs)
            ' Events are kept in the order added. Nothing and duplicates are accepted without
            ' checks.
            _changeList.Add(args)
        End Sub

#End Region ' Internal Methods

    End Class

End Namespace ' End Namespace DataModel
