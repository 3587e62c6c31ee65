Imports System.Drawing
Imports System.Runtime.Serialization.Formatters
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.simplebim.Developer.Core.Math

Namespace DataModel
Partial Public NotInheritable Class Model
    Implements IDisposable, IWithAppearance3D, IComparable(Of Model)
    ' Contains all tables of the model
    ' Contains & manages all model views
    ' Contains the cube for which this model is an instance

#Region " Disposing "

    ''' <summary>
    ''' Call first in members that must refuse use after disposal; because the class is
    ''' NotInheritable, the exception always names Model's full type name.
    ''' </summary>
    Private Sub ThrowIfDisposed()
        If (Me.IsDisposed) Then Throw New ObjectDisposedException(Me.GetType().FullName)
    End Sub

#End Region

End Class
End Namespace
