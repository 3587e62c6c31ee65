' Validation template item that marks a table's column as required or not. It turns the table
' reference into a ValidationTarget when the object is built. The nullable require flag is kept
' unchanged, so Nothing stays distinct from False for whatever reads RequireResolved.
Imports Belritro.Simplebim.Editor.Core.Common

Namespace TemplateItem

    '-- Sets required value for column given by Column view.
    Partial Public Class RequireColumnView

        Inherits ValidationItemBase

        Private _tableKeyOrName As String
        Private _columnKeyOrName As String
        Private _require As Boolean?
        Private _target As ValidationTarget

        Public Sub New(ByVal tableKeyOrName As String, ByVal columnKeyOrName As String, ByVal require As Boolean?)

            ' _tableKeyOrName is not assigned anywhere else in this class, so TableKeyOrName and
            ' IsValid depend on what GetTarget writes to its second argument.
            _target = GetTarget(tableKeyOrName, _tableKeyOrName)
            _columnKeyOrName = columnKeyOrName
            _require = require

        End Sub

        Public ReadOnly Property TableKeyOrName As String
            Get
                Return _tableKeyOrName
            End Get
        End Property

        Public ReadOnly Property ColumnKeyOrName As String
            Get
                Return _columnKeyOrName
            End Get
        End Property

        Public ReadOnly Property Target As ValidationTarget
            Get
                Return _target
            End Get
        End Property

        Public ReadOnly Property RequireResolved As Boolean?
            Get
                Return _require
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                ' Only the two names are checked; a Nothing require flag or the resolved Target
                ' does not affect validity.
                Return (Not String.IsNullOrEmpty(Me.TableKeyOrName)) _
                        AndAlso (Not String.IsNullOrEmpty(Me.ColumnKeyOrName))
            End Get
        End Property

    End Class

End Namespace
