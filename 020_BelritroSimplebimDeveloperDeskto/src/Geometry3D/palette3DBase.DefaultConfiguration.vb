' Provides shared helpers for the 3D palette control. One set adds default entries to the module
' configuration. The other maps a pixel coordinate to a numbered region of a screen split into two
' to six parts. The configuration helpers write through ConfigurationObject.Configuration and
' leave any entry already there untouched, so calling them again is harmless. The screen-part
' functions take a point plus the full width and height, return a zero-based region index, share
' no state, and can be called in any order.
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Desktop.Geometry2D
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Geometry3D
    Partial Public MustInherit Class palette3DBase
        Inherits UserControl
        Implements IWithRibbonTab

#Region "Neduležité methody"
        Implements IWithModuleConfiguration

#End Region

        Private m_Bucket As BucketManager

#Region "Načítanie farieb a transparencie"




#End Region

#Region "Common methods"


        ''' <summary>
        ''' A key is added only when it is missing, so a value already present wins over the
        ''' default. Two calls with the same key but different values keep the first value.
        ''' </summary>
        Protected Sub AddDefaultConfiguration(ByVal key As String, ByVal value As String)
            If Not Me.ConfigurationObject.Configuration.Contains(key) Then
                Me.ConfigurationObject.Configuration.Add(key, value)
            End If
        End Sub

        ''' <summary>
        ''' This overload follows the same missing-key rule but adds the key without a value
        ''' argument.
        ''' </summary>
        Protected Sub AddDefaultConfiguration(ByVal key As String)
            If Not Me.ConfigurationObject.Configuration.Contains(key) Then
                Me.ConfigurationObject.Configuration.Add(key)
            End If
        End Sub

#End Region

#Region "Faster rendering"

        Friend Function renderPoint() As Integer

            Return 0

        End Function

        ''' <summary>
        ''' Returns the part of the screen (0 left, 1 right) that contains the point.
        ''' </summary>
        Friend Function getScreenPartOf2(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer) As Integer
            ' In VB the / operator divides in floating point, so an odd width splits cleanly:
            ' width 5 puts the boundary at 2.5, so x 2 returns 0 and x 3 returns 1. The y and
            ' height arguments play no part in this two-part layout.
            If x < width / 2 Then
                Return 0
            Else
                Return 1
            End If
        End Function

        ''' <summary>
        ''' Returns the part of the screen (0 left two thirds, 1 right top, 2 right bottom) that contains the point.
        ''' </summary>
        Friend Function getScreenPartOf3(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer) As Integer
            ' The left region takes two thirds of the width. For width 300 the boundary is 200, so
            ' x 199 returns 0 and x 200 goes to the right column, where y is compared with height
            ' / 2 to choose top (1) or bottom (2).
            If x < 2 * (width / 3) Then
                Return 0
            ElseIf y < height / 2 Then
                Return 1
            Else
                Return 2
            End If
        End Function

        ''' <summary>
        ''' Returns the quarter of the screen (0 and 1 top, 2 and 3 bottom) that contains the point.
        ''' </summary>
        Friend Function getScreenPartOf4(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer) As Integer
            ' Regions are numbered row by row. For width 400 and height 300, the point (250, 200)
            ' has x at least 200 and y at least 150, so it returns 3.
            If x < width / 2 Then
                If y < height / 2 Then
                    Return 0
                Else
                    Return 2
                End If
            Else
                If y < height / 2 Then
                    Return 1
                Else
                    Return 3
                End If
            End If
        End Function

        ''' <summary>
        ''' Returns the part of the screen (0 left half, 1 and 2 right top, 3 and 4 right bottom) that contains the point.
        ''' </summary>
        Friend Function getScreenPartOf5(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer) As Integer
            ' The left half is the single region 0. The right half is cut at three quarters of the
            ' width into two columns, each split at mid-height and numbered 1, 2 on top and 3, 4
            ' below. For width 800, x 500 falls in 1 or 3 and x 700 in 2 or 4.
            If x < width / 2 Then
                Return 0
            ElseIf x < 3 * (width / 4) Then
                If y < height / 2 Then
                    Return 1
                Else
                    Return 3
                End If
            Else
                If y < height / 2 Then
                    Return 2
                Else
                    Return 4
                End If
            End If
        End Function

        ''' <summary>
        ''' Returns the part of the screen (0 to 2 top, 3 to 5 bottom) that contains the point.
        ''' </summary>
        Friend Function getScreenPartOf6(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer) As Integer
            ' Three equal columns over two rows, so index Mod 3 gives the column and index \ 3
            ' gives the row. For width 900 and height 600, the point (650, 400) is past 600 and
            ' 300, so it returns 5.
            If x < width / 3 Then
                If y < height / 2 Then
                    Return 0
                Else
                    Return 3
                End If
            ElseIf x < 2 * (width / 3) Then
                If y < height / 2 Then
                    Return 1
                Else
                    Return 4
                End If
            Else
                If y < height / 2 Then
                    Return 2
                Else
                    Return 5
                End If
            End If
        End Function

#End Region

    End Class


End Namespace
