Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Query

Partial Public NotInheritable Class Engine
End Class

#Region " Query "

''' <summary>
''' Base class for queries
''' </summary>
Public MustInherit Class QueryBase

    ' private fields
    Private ReadOnly _targetCube As Cube

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Protected Sub New(targetCube As Cube)
        ' The cube is fixed for the query's lifetime and is not checked for Nothing.
        _targetCube = targetCube
    End Sub

    ''' <summary>
    ''' Gets the <see cref="Cube" /> that is the subject of this <see cref="QueryBase" />
    ''' </summary>
    Public ReadOnly Property TargetCube As Cube
        Get
            Return _targetCube
        End Get
    End Property

End Class

''' <summary>
''' Base class for queries targeting a specific <see cref="Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model" />.
''' </summary>
Public MustInherit Class ModelQueryBase
    Inherits QueryBase

    ' private fields
    Private ReadOnly _targetModel As Model

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Protected Sub New(targetModel As Model)
        ' The cube is read from the model only here. TargetCube never re-reads targetModel.Cube,
        ' and a Nothing model throws before either field is set.
        MyBase.New(targetModel.Cube)
        _targetModel = targetModel
    End Sub

    ''' <summary>
    ''' Gets the <see cref="Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model" /> that is subject of this <see cref="ModelQueryBase" />.
    ''' </summary>
    Public ReadOnly Property TargetModel As Model
        Get
            Return _targetModel
        End Get
    End Property

End Class

#End Region

End Namespace
