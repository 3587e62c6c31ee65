' Hands a data-cube model to event handlers. The model is set once through the Friend constructor,
' so only this assembly can raise these events.
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core

Namespace Players

    Public Class ModelEventArgs
        Inherits EventArgs

        Private m_Model As Core.DataCube.DataModel.Model

        Friend Sub New(ByVal model As Core.DataCube.DataModel.Model)
            MyBase.New()
            m_Model = model
        End Sub

        Public ReadOnly Property Model() As Core.DataCube.DataModel.Model
            Get
                Return m_Model
            End Get
        End Property
    End Class
End Namespace
