' Describes a list column whose cells hold ReferenceValueList values and whose type is
' ReferencedBy. It also exposes the identity and classification of a referencing table, the
' identity of a referencing column and a ReferencedByColumnType. Its overrides decide whether the
' column has values, and how many, by the length of each row's list rather than by whether a cell
' is set.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel.Columns
    Public NotInheritable Class ReferencedByColumn
        Inherits ColumnBase

#Region " Fields "

        ''' <summary>
        ''' These values are exposed unchanged through the read-only properties below, which add no
        ''' checks or defaults.
        ''' </summary>
        Private _referencedByTableIdentity As IdentityBase
        Private _referencedByTableClassification As ClassificationBase
        Private _referencedByColumnIdentity As IdentityBase
        Private _referencedByType As ReferencedByColumnType

#End Region

#Region " Properties "

        Public Overrides ReadOnly Property AggregationType As AggregationType
            Get
                Return DataCube.AggregationType.List
            End Get
        End Property

        Public Overrides ReadOnly Property ColumnType As ColumnType
            Get
                Return DataModel.Columns.ColumnType.ReferencedBy
            End Get
        End Property

        Public ReadOnly Property ReferencedByType As ReferencedByColumnType
            Get
                Return Me._referencedByType
            End Get
        End Property

        Public ReadOnly Property ReferencedByTableIdentity As IdentityBase
            Get
                Return Me._referencedByTableIdentity
            End Get
        End Property

        Public ReadOnly Property ReferencedByTableClassification As ClassificationBase
            Get
                Return Me._referencedByTableClassification
            End Get
        End Property

        Public ReadOnly Property ReferencedByColumnIdentity As IdentityBase
            Get
                Return Me._referencedByColumnIdentity
            End Get
        End Property

        Friend Overrides ReadOnly Property ColumnTypeAsString As String
            Get
                Return "ReferencedBy"
            End Get
        End Property

        ''' <summary>
        ''' Returns True at the first row whose list has at least one item, so an empty table or one
        ''' where every list is empty gives False; every row must yield a ReferenceValueList for
        ''' this column, since DirectCast throws for any other type.
        ''' </summary>
        Protected Overrides Function HasValuesOverride() As Boolean

            For Each r As Row In Me.Table.Rows

                Dim value = DirectCast(r(Me), ReferenceValueList)
                If value.Count > 0 Then
                    Return True
                End If
            Next
            Return False

        End Function

        ''' <summary>
        ''' Counts rows, not references: lists of 2, 0 and 5 items in three rows give 2.
        ''' </summary>
        Protected Overrides Function ValueCountOverride() As Integer

            Dim count As Integer = 0
            For Each r As Row In Me.Table.Rows

                Dim value = DirectCast(r(Me), ReferenceValueList)
                If value.Count > 0 Then
                    count += 1
                End If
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

#End Region

    End Class
End Namespace
