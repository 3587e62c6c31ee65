' Defines an internal cell contract exposing its key, value, status, owning row, column and table,
' a type name, a disposed flag, and equality against any object or a Cell.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace Internals


	Friend Interface InternalCell

		ReadOnly Property Key As CellKey

		ReadOnly Property Value As CellValueBase

		ReadOnly Property Status As CellStatus

		ReadOnly Property Row As Row

		ReadOnly Property Column As ColumnBase

		ReadOnly Property Table As Table

		ReadOnly Property TypeName As String

		Function Equals(obj As Object) As Boolean

		Function Equals(other As Cell) As Boolean

		ReadOnly Property IsDisposed As Boolean

	End Interface

End Namespace
