' Plain stand-in for the interop assembly "AxWebStep4DirectX": the Windows Forms wrapper of the
' WebStep 4 DirectX ActiveX viewer. It is a plain control (no ActiveX, no renderer) that owns the
' stand-in viewer object (WebStep.WebStepCtl) and hands left clicks on to it as notifications.
Imports System.ComponentModel

Namespace AxWebStep4DirectX

    Public Class AxWebStepCtlX
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly _ocx As WebStep.WebStepCtl

        Public Sub New()
            _ocx = New WebStep.WebStepCtl(Me)
            SetStyle(ControlStyles.Selectable, True)
        End Sub

        ''' <summary>The viewer object behind the control.</summary>
        Public Function getThis() As WebStep.IWebStepCtl
            Return _ocx
        End Function

        Public Function getDocument() As WebStep.ICF_3dDocument
            Return _ocx.getDocument()
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If e.Button = MouseButtons.Left Then _ocx.OnLeftButton(True)
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If e.Button = MouseButtons.Left Then _ocx.OnLeftButton(False)
        End Sub

    End Class

End Namespace
