' Attaches a manually built ModelView to a Model, moving it between the models' view collections
' and raising before and after events only when the target model's file path differs from the
' current one's.
Imports System.Collections.ObjectModel
Imports Belritro.simplebim.Developer.Core.Application.Attributes
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.IDM
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.Math
Imports Belritro.simplebim.native
Imports Belritro.simplebim.interop
Imports System.Runtime.CompilerServices
Imports Belritro.simplebim.Developer.Core.DataCube.Collections.ManageObjects

Namespace DataModelView
    Partial Public MustInherit Class ModelView : Implements IDisposable, IWithAppearance3D, IComparable(Of ModelView)

#Region "Events"

#End Region

        ''' <summary>
        ''' Connecting to model with own code - creating manually ModelView (e.g. from API dropline generator)
        ''' </summary>
        ''' <param name="model">Model to which ModelView should be connected to</param>
        Public Sub ConnectToModel(model As Model)
            CheckDisposed()
            If model.IsDisposed Then
                ' A disposed target is rejected before any state or collection changes.
                Throw New ArgumentException("The model cannot be connected.", "model")
            End If

            Dim changeModel As Boolean
            If Me.Model IsNot Nothing Then
                ' String.Equals compares paths ordinally and case-sensitively, so a different
                ' Model instance with the same path counts as no change.
                changeModel = Not String.Equals(Me.Model.FilePath, model.FilePath)
            Else
                ' Without a current model, no events fire and the view is not added to the
                ' target's ModelViews here.
                changeModel = False
            End If

            If changeModel Then
                ' Handlers still see the old Model here.
                RaiseEvent BeforeConnectToDifferentModel(Me, New System.EventArgs)

                If Me.Model IsNot Nothing Then
                    Me.Model.ModelViews.Remove(Me)
                End If

                ' The cast throws InvalidCastException unless ModelViews is a
                ' ChainedKeyedCollection keyed by Guid.
                DirectCast(model.ModelViews, ChainedKeyedCollection(Of Guid, ModelView)).Add(Me)
            End If

            ' Runs on every call, even when the path is unchanged.
            ConnectedToModel(Me, model)

            If changeModel Then
                RaiseEvent ConnectedToDifferentModel(Me, New System.EventArgs)
            End If

        End Sub


    End Class


End Namespace
