Imports Belritro.Simplebim.Editor.Core.Template
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace Global.StringFilterRules
    ''' <summary>
    ''' Row filter rule for string comparisons that carries an operator, a comparison value and a
    ''' case-sensitivity flag; its metadata output records only a type tag and the value.
    ''' </summary>
    Friend NotInheritable Class StringRowFilterRule
        Inherits RowFilterRules.RowFilterRuleBase

        Private _operator As StringOperator
        Private _value As String
        Private _caseSensitive As Boolean

        ''' <summary>
        ''' The name is bracketed because Operator is a Visual Basic keyword.
        ''' </summary>
        Friend ReadOnly Property [Operator] As StringOperator
            Get
                Return _operator
            End Get
        End Property

        Friend ReadOnly Property CaseSensitive As Boolean
            Get
                Return _caseSensitive
            End Get
        End Property

        Friend ReadOnly Property Value As String
            Get
                Return _value
            End Get
        End Property

        ''' <summary>
        ''' For index 2 this writes ROWFILTER2_TYPE = "STRING" and ROWFILTER2_VALUE = Value. Reusing
        ''' an index on the same collection replaces those two entries.
        ''' </summary>
        Friend Overrides Sub WriteMetadata(ByVal metadata As MetadataCollection, ByVal index As Integer)
            ' The index is inserted unpadded, so index 10 produces ROWFILTER10_TYPE, giving each
            ' rule its own key pair.
            metadata.SetItem(String.Format("ROWFILTER{0}_TYPE", index), "STRING")
            ' Value is stored as-is under the same index as its type tag.
            metadata.SetItem(String.Format("ROWFILTER{0}_VALUE", index), Value)
        End Sub

    End Class
End Namespace
