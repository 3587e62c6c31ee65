#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

#End Region

Namespace Geometry3D

    Partial Public MustInherit Class palette3DBase
        Inherits System.Windows.Forms.UserControl

#Region "Fields"

        Private dispositionTitles As Dictionary(Of Integer, Infragistics.Win.FormattedLinkLabel.UltraFormattedLinkLabel)
        Private dispositionTitlesDragAndDrop As Dictionary(Of Integer, Infragistics.Win.FormattedLinkLabel.UltraFormattedLinkLabel)
        Private dispositionLabels As Dictionary(Of Integer, Infragistics.Win.FormattedLinkLabel.UltraFormattedLinkLabel)

        Private bucketManager As BucketManager

        ''' <summary>
        ''' While set, drag enter and drop are ignored; finishModelLoading clears it as its last
        ''' step.
        ''' </summary>
        Private bLoading As Boolean

        Private currentDragStepDelay As Integer
        Private currentDragStep As Integer

#End Region

#Region "Methods"

        Private Sub raiseModelLoaded()
            RaiseEvent ModelLoaded()
        End Sub






        Private Sub refreshView()
            Engine3D.Refresh()
        End Sub






#End Region

#Region "Event handlers"





        ''' <summary>
        ''' The engine has the model in its viewer and is ready for use: the palette builds its buckets
        ''' on it (GetBasicSetting, one per viewport) and reports the model loaded.
        ''' </summary>
        Private Sub Engine3D_readyForUse() Handles _engine3D.readyForUse
            ModelReady = True
            GetBasicSetting()
            raiseModelLoaded()
        End Sub
#End Region


#Region "Model change processing"





#End Region

    End Class
End Namespace
