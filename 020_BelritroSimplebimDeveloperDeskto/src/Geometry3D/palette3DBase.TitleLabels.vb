' Builds ten sub-title link labels for the 3D palette and lets a title label be dragged out of it.
' CreateSubTitleLabels adds each label both to the control and to a dictionary keyed by its bucket
' number, 0 to 9. The mouse handlers share one flag: a move sets it, a release clears it, and a
' press while it is set starts a link drag of the pressed label.
Option Explicit On
Option Infer Off
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Infragistics.Win
Imports Infragistics.Win.FormattedLinkLabel
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinToolTip

Namespace Geometry3D

    Partial Public MustInherit Class palette3DBase
        Inherits UserControl

        Private _symbolLabels As Dictionary(Of Integer, UltraFormattedLinkLabel)

        ''' <summary>
        ''' Only TitleLabel_MouseDown reads this flag, to decide whether a press should start a
        ''' drag.
        ''' </summary>
        Private _titleLabelMouseMoved As Boolean

        Private _messageToolTipInfo As UltraToolTipInfo

#Region "reset priority"


#End Region

#Region "assign states of items and buckets before execute"




        Private Sub CreateSubTitleLabels()

            Dim hh1 As Integer
            Dim ic As UltraFormattedLinkLabel

            ' Each call builds a new dictionary and adds ten more labels to Controls.
            Me._subTitleLabels = New Dictionary(Of Integer, UltraFormattedLinkLabel)

            For hh1 = 0 To 9

                ic = New UltraFormattedLinkLabel()

                With ic
                    ' All ten labels get the same point and size, so they overlap until something
                    ' moves them.
                    .Location = New Point(379, 249)
                    .Name = "SubTitleLabel" & hh1.ToString()

                    'bucket number
                    .Tag = hh1

                    .Size = New Size(100, 20)
                    .TabIndex = 11
                    .Appearance.TextHAlign = HAlign.Left
                    .Appearance.TextTrimming = TextTrimming.Word
                    .Anchor = AnchorStyles.Top Or AnchorStyles.Left
                End With

                Me.Controls.Add(ic)
                Me._subTitleLabels.Add(hh1, ic)
            Next

        End Sub

#End Region


#Region "drag drop states"

        Private Sub TitleLabel_MouseDown( _
                               ByVal sender As Object, _
                               ByVal e As MouseEventArgs)

            Dim formattedLinkLabel As UltraFormattedLinkLabel

            If Me._titleLabelMouseMoved Then
                If TypeOf sender Is UltraFormattedLinkLabel Then
                    formattedLinkLabel = CType(sender, UltraFormattedLinkLabel)
                    ' DoDragDrop runs modally, so the line after it only runs once the drop has
                    ' finished or been cancelled.
                    formattedLinkLabel.DoDragDrop(formattedLinkLabel, DragDropEffects.Link)

                    'clear dragging after the drag has started
                    Me._titleLabelMouseMoved = False
                End If
            End If

        End Sub

        Private Sub TitleLabel_MouseMove( _
                              ByVal sender As Object, _
                              ByVal e As MouseEventArgs)
            Me._titleLabelMouseMoved = True
        End Sub

        Private Sub TitleLabel_MouseUp( _
                              ByVal sender As Object, _
                              ByVal e As MouseEventArgs)
            Me._titleLabelMouseMoved = False
        End Sub

        Private Sub TitleLabel_DragOver(ByVal sender As Object, ByVal e As DragEventArgs)
            ' Only data offered in the format registered under this number gets the Link effect.
            ' For any other data the effect is left as it was.
            If e.Data.GetDataPresent(DataFormats.GetFormat(16777435).Name) Then
                e.Effect = DragDropEffects.Link
            End If
        End Sub


#End Region

#Region "drop"



#End Region

    End Class

End Namespace
