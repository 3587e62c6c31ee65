' Column type for incoming references: for each row it exposes the referring cells through the
' row's ReferencedBy list instead of holding values of its own. One of three constructors fixes
' how the referring source is described (by table classification plus column, by table identity
' plus column, or by table identity alone for any column) and records that choice in
' ReferencedByType. Value presence and counts are computed by walking the owning table's rows and
' asking each row for its ReferencedBy list against this column.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel.Columns
    ''' <summary>
    ''' A column that contains incomming references for the rows
    ''' </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class ReferencedByColumn
        Inherits ColumnBase

        ''' <summary>
        ''' Set only by the two table-identity constructors; it stays Nothing when the
        ''' classification constructor is used.
        ''' </summary>
        Private _referencedByTableIdVal As IdentityBase
        ''' <summary>
        ''' Set only by the classification constructor; it is Nothing in the other two modes.
        ''' </summary>
        Private _referencedByTableClsVal As ClassificationBase
        ''' <summary>
        ''' Nothing in TableIdentityAnyColumn mode, where no single referring column is named.
        ''' </summary>
        Private _referencedByColumnIdVal As IdentityBase

        Public Overrides ReadOnly Property AggregationType As AggregationType
            Get
                Return Belritro.Simplebim.Developer.Core.DataCube.AggregationType.List
            End Get
        End Property

        Public Overrides ReadOnly Property ColumnType As ColumnType
            Get
                Return Columns.ColumnType.ReferencedBy
            End Get
        End Property

        Private _referenceColumnType As ReferencedByColumnType

        ''' <summary>
        ''' Classification mode: the referring table is described by its classification, so
        ''' ReferencedByTableIdentity stays Nothing.
        ''' </summary>
        Friend Sub New(ByVal identity As Identification.IdentityBase, ByVal tableClassification As ClassificationBase, ByVal columnIdentity As Identification.IdentityBase, ByVal parent As TableColumnCollection, ByVal keyValue As Integer)
            MyBase.New(identity, parent, keyValue)
            _referenceColumnType = ReferencedByColumnType.TableClassificationColumnIdentity
            _referencedByTableClsVal = tableClassification
            _referencedByColumnIdVal = columnIdentity
        End Sub

        Friend Sub New(ByVal identity As Identification.IdentityBase, ByVal tableIdentity As IdentityBase, ByVal columnIdentity As Identification.IdentityBase, ByVal parent As TableColumnCollection, ByVal keyValue As Integer)
            MyBase.New(identity, parent, keyValue)
            _referenceColumnType = ReferencedByColumnType.TableIdentityColumnIdentity
            _referencedByTableIdVal = tableIdentity
            _referencedByColumnIdVal = columnIdentity
        End Sub

        ''' <summary>
        ''' Any-column mode: only the table is fixed, so ReferencedByColumnIdentity stays Nothing.
        ''' </summary>
        Friend Sub New(ByVal identity As Identification.IdentityBase, ByVal tableIdentity As IdentityBase, ByVal parent As TableColumnCollection, ByVal keyValue As Integer)
            MyBase.New(identity, parent, keyValue)
            _referenceColumnType = ReferencedByColumnType.TableIdentityAnyColumn
            _referencedByTableIdVal = tableIdentity
        End Sub

        ''' <summary>
        ''' Callers should check this before reading the three source properties, since which of
        ''' them are populated depends on the mode.
        ''' </summary>
        Public ReadOnly Property ReferencedByType As ReferencedByColumnType
            Get
                Return _referenceColumnType
            End Get
        End Property

        ''' <summary>
        ''' The hashidentity of the table containing the cells to which the reference points to
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ReferencedByTableIdentity As IdentityBase
            Get
                Return _referencedByTableIdVal
            End Get
        End Property

        ''' <summary>
        ''' The classification of the table holding the cells being reference the current row
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ReferencedByTableClassification As ClassificationBase
            Get
                Return _referencedByTableClsVal
            End Get
        End Property

        ''' <summary>
        ''' The identity of the column holding the cells being reference the current row
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ReferencedByColumnIdentity As IdentityBase
            Get
                Return _referencedByColumnIdVal
            End Get
        End Property


        Friend Overrides ReadOnly Property ColumnTypeAsString As String
            Get
                Return "ReferencedBy"
            End Get
        End Property

        ''' <summary>
        ''' This short-circuits on the first row whose ReferencedBy list is non-empty, so on a table
        ''' with no rows it returns False.
        ''' </summary>
        Protected Overrides Function HasValuesOverride() As Boolean
            For Each row As Row In Table.Rows
                If row.ReferencedBy(Me).Count > 0 Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' This counts rows, not references: rows with 2, 0 and 5 incoming references give 2, and
        ''' zero rows give 0.
        ''' </summary>
        Protected Overrides Function ValueCountOverride() As Integer
            Dim count As Integer
            For Each row As Row In Table.Rows
                If row.ReferencedBy(Me).Count > 0 Then count += 1
            Next
            Return count
        End Function

        Public Overrides ReadOnly Property IsNumericColumn As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property IsReferenceColumn As Boolean
            Get
                Return True
            End Get
        End Property
    End Class
End Namespace
