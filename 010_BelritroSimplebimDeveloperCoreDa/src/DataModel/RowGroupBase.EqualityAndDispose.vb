' Gives row groups equality, a hash from a stored integer and Name as their text, keeps the
' group's row collection in step with model row removals, and handles teardown. Destroy marks the
' group disposed before dropping its references to rows, parents, child groups and properties, so
' later Equals calls throw through CheckDisposed.
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube.Annotation
Imports Belritro.Simplebim.Developer.Core.Application.Util
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification.Restriction
Imports System.Drawing

Namespace DataModel

Partial Public MustInherit Class RowGroupBase
	Implements IDisposable

#Region "Fields (private/friend)"

	''' <summary>
	''' GetHashCode returns the hash of this integer, so groups with equal values hash alike.
	''' </summary>
	Private _hashCode As Integer
	Private _rowGroupRows As RowCollection
	Private _properties As RowGroupPropertyCollection

#End Region

#Region "Events (public)"

	Public Event RowGroupParentChanged As RowGroupParentChangedEventHandler

#End Region

#Region "Events (private)"

	Private Sub Model_RowRemoved(sender As Model, e As RowRemovedEventArgs)
		
		' Removes the row by its key value so the group stops listing rows the model has removed.
		_rowGroupRows.Remove(e.RowReference.RowKeyValue)

	End Sub

#End Region

#Region "Operators (public)"


	''' <summary>Object inequality of this component</summary>
	Public Shared Operator <>(left As RowGroupBase, right As RowGroupBase) As Boolean

		' This is the negation of the = operator, so the two operators always give opposite
		' results.
		Return Not left = right

	End Operator

#End Region

#Region "Methods (public)"

	''' <summary>Hash code for this component based on object unique identification</summary>
	''' <returns>This component hash code</returns>
	Public Overrides Function GetHashCode() As Integer

		Return _hashCode.GetHashCode

	End Function

	''' <summary>Object equality of this component</summary>
	''' <param name="obj">The object the compare to</param>
	Public Overrides Function Equals(obj As Object) As Boolean

		' Comparing a disposed group throws ObjectDisposedException, but GetHashCode has no such
		' check.
		Me.CheckDisposed()

		' Nothing and any object that is not a RowGroupBase compare unequal.
		If Not TypeOf (obj) Is RowGroupBase Then Return False

		Return Equals(DirectCast(obj, RowGroupBase))

	End Function


	''' <summary>Returns the text representation of this component</summary>
	Public Overrides Function ToString() As String

		Return Name

	End Function

	<EditorBrowsable(EditorBrowsableState.Never)>
	Protected Friend ReadOnly Property DebuggerDisplayValueBase(groupType As String) As String
		Get
			' An exception from building the text fails the debug assertion and becomes the
			' display text, so the debugger display does not throw.
			Try
				Return String.Format("{0} group {1}", groupType, Name)
			Catch ex As Exception
				Debug.Fail(ex.ToString)
				Return ex.ToString
			End Try
		End Get
	End Property


	''' <summary>Destroys this component without notifying the model</summary>
	Friend Sub Destroy()

		' Repeated calls return here, so teardown runs only once.
		If IsDisposed Then Return

		' The flag is set before references are cleared, so CheckDisposed already rejects calls
		' during teardown.
		_isDisposed = True

		_rowGroupRows = Nothing
		' The property setter runs before its backing field is cleared directly.
		Me.ParentGroup = Nothing
		_modelRowGroups = Nothing
		_parentGroup = Nothing
		_childGroups = Nothing
		_properties = Nothing

	End Sub

	''' <summary>Disposes and releases this component</summary>
	Public Overloads Sub Dispose() Implements IDisposable.Dispose

		Me.Dispose(True)

	End Sub


#End Region

#Region "Methods (private)"

	Private Sub CheckDisposed()

		If IsDisposed Then Throw New ObjectDisposedException(Me.GetType().FullName)

	End Sub

#End Region

End Class

End Namespace
