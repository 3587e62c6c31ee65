Imports Belritro.Simplebim.Developer.Core.DataCube.CoreHelper

Namespace Results.Controls.SpreadSheet

    ''' <summary>
    ''' Specifies extra options for customizing UI output from the <see cref="Control" />.
    ''' </summary>
    Public Class Options

#Region " Constructors "

        ''' <summary>
        ''' Initializes a new instance of type <see cref="Options" /> providing default UI output configuration.
        ''' </summary>
        ''' <remarks>By default, all columns and rows of the related <see cref="Control" /> and <see cref="Control.Results" /> will be dislplayed.</remarks>
        Public Sub New()
            ' Nothing means no column filter, so every column not hidden by ColumnsToHide is
            ' shown.
            Me.m_columnsToDisplay = Nothing
            ' Identities is 1 and Headers is 2, so the default flag value is 1 Or 2 = 3 and both
            ' kinds of generated column are hidden.
            Me.m_columnsToHide = HiddenColumns.Headers Or HiddenColumns.Identities
            ' Nothing means no row filter, so all rows are shown.
            Me.m_rowsToDisplay = Nothing
        End Sub

#End Region

#Region " Public properties "

        Private m_columnsToDisplay As Int32List
        ''' <summary>
        ''' Gets or sets the unique identifiers of the columns to be included in control output.
        ''' </summary>
        ''' <value>In order columns to be hidden from output, please set <see cref="ColumnsToHide" /> propeprty.</value>
        ''' <remarks>If value of this property is <c>Nothing</c>,
        ''' and <see cref="ColumnsToHide" /> property is also set to <c>Nothing</c>, all columns will be included in the output.</remarks>
        Public Property ColumnsToDisplay As Int32List
            Get
                Return (Me.m_columnsToDisplay)
            End Get
            Set(value As Int32List)
                ' The list is kept as given, and Nothing here removes the column filter.
                Me.m_columnsToDisplay = value
            End Set
        End Property

        Private m_columnsToHide As HiddenColumns
        ''' <summary>
        ''' Gets or sets the columns of the specified table to be excluded from output.
        ''' </summary>
        ''' <value>One or more values of <see cref="HiddenColumns" /> enumeration.</value>
        ''' <remarks>The default value of this property is <see cref="HiddenColumns.Headers" /> and <see cref="HiddenColumns.Identities" /></remarks>
        Public Property ColumnsToHide As HiddenColumns
            Get
                Return (Me.m_columnsToHide)
            End Get
            Set(value As HiddenColumns)
                ' Any combination of HiddenColumns flags is accepted, and 0 hides neither
                ' identities nor headers.
                Me.m_columnsToHide = value
            End Set
        End Property

        Private m_rowsToDisplay As Int32List
        ''' <summary>
        ''' Gets or sets the unique identifiers of the rows to be included in control output.
        ''' </summary>
        ''' <value>It is applicable for <see cref="Control.Results" />
        ''' that return data, where rows have unique identifiers.
        ''' Cell value results or requirement check results can return data and be configured to display only a subset of rows.</value>
        ''' <remarks>If value of this property is <c>Nothing</c>, all rows will be included in the output.</remarks>
        Public Property RowsToDisplay As Int32List
            Get
                Return (Me.m_rowsToDisplay)
            End Get
            Set(value As Int32List)
                ' The list is kept as given, and Nothing here removes the row filter.
                Me.m_rowsToDisplay = value
            End Set
        End Property

#End Region

    End Class

End Namespace
