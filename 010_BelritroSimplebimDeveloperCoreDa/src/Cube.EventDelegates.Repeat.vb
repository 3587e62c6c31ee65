Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Partial Public NotInheritable Class Cube
	Implements IWithAppearance3D, IDisposable



#Region "Events"

	''' <summary>
	''' Handles the notification that a model has been added to the cube.
	''' </summary>
	Public Delegate Sub ModelAddedEventHandler(sender As Cube, e As ModelEventArgs)

	''' <summary>
	''' Handles the notification right before a model will be closed.
	''' </summary>
	Public Delegate Sub BeforeModelCloseEventHandler(sender As Cube, e As ModelEventArgs)

	''' <summary>
	''' Handles the notification that a model has been closed.
	''' </summary>
	Public Delegate Sub ModelClosedEventHandler(sender As Cube, e As ModelEventArgs)


	''' <summary>
	''' Handles the notification that the default 3D appearance changes.
	''' </summary>
	Public Delegate Sub Appearance3DChangedEventHandler(sender As Cube, e As Appearance3DChangedEventArgs)


	''' <summary>
	''' Handles the notification before a data stream is merged into the cube.
	''' </summary>
	Public Delegate Sub BeforeMergeStreamEventHandler(sender As Cube, e As System.EventArgs)

	''' <summary>
	''' Handles the notification after a data stream was merged into the cube.
	''' </summary>
	Public Delegate Sub StreamMergedEventHandler(sender As Cube, e As OperationResultEventArgs)

	''' <summary>
	''' Handles the notification that the cube has been disposed. The sender is typed as Cube
	''' rather than Object, so handlers need no cast. The EventArgs argument carries no data, so
	''' nothing about the disposal itself is passed to the handler.
	''' </summary>
	Public Delegate Sub DisposedEventHandler(sender As Cube, e As EventArgs)

#End Region


End Class
