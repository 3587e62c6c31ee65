' Keeps the cube a query targets, set once through a derived class's constructor and exposed
' read-only.
Namespace Query

  ''' <summary>
  ''' Base class for all queries.
  ''' </summary>
  <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1063:ImplementIDisposableCorrectly")>
  Public MustInherit Class QueryBase

#Region "Fields"

    ''' <summary>
    ''' Assigned only in the constructor, which does not reject Nothing.
    ''' </summary>
    Private _targetCube As Cube

#End Region

#Region "Constructor"

    Protected Sub New(targetCube As Cube)
      MyBase.New()
      _targetCube = targetCube
    End Sub

#End Region

#Region "Methods"

#Region "Properties"

    Public ReadOnly Property TargetCube As Cube
      Get
        Return _targetCube
      End Get
    End Property

#End Region


#End Region

  End Class

End Namespace
