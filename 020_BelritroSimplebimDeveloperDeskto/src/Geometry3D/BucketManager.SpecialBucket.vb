' Adds lookups to the bucket manager over its shared _buckets dictionary and viewport count. It
' finds the special bucket either by scanning all buckets or by scanning viewport indices, checks
' whether a culling value is already taken, and reports whether the view is expanded. Found items
' come back through ByRef parameters alongside a Boolean result.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports Infragistics.Win.FormattedLinkLabel
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Parsing
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D.palette3DBase

Namespace Geometry3D

    ''' <summary>
    ''' Handles the buckets (separate classes created based on a variable).
    '''   
    ''' </summary>
    Partial Public Class BucketManager

#Region "Class fields and properties"

        Private DisplayOnlySpecialBucket As Boolean

        Private DisplayMode As Boolean

        Private AllowEdit As Boolean

#End Region



        ''' <summary>
        ''' Returns True when the row's table name equals any of the names compared here, and False
        ''' otherwise.
        ''' </summary>
        Private Function IsExcludedTable(rowView As RowView) As Boolean
            Dim tableView As TableView = Nothing

            tableView = rowView.Table

            If String.Equals(tableView.Name, "") OrElse String.Equals(tableView.Name, "") OrElse String.Equals(tableView.Name, "") OrElse String.Equals(tableView.Name, "") Then
                Return True
            End If

            Return False
        End Function


        Public Function IsExpanded() As Boolean
            ' Expanded means exactly one viewport, so zero or several viewports both give False.
            If _NumberOfViewports = 1 Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Function IsUniqueCullingValue(value As String) As Boolean
            ' Buckets without a culling identity are skipped, so their CullingValue never makes a
            ' value non-unique.
            For Each bucket As Bucket3D In _buckets.Values
                If bucket.HasCullingIdentityAndValue() AndAlso bucket.CullingValue = value Then
                    Return False
                End If
            Next

            Return True
        End Function



#Region "buckets access"

        Public Function TryFindSpecialBucket(ByRef specialBucket As Bucket3D) As Boolean
            ' Returns the first special bucket in dictionary enumeration order; on failure
            ' specialBucket keeps the caller's value.
            For Each bucket As Bucket3D In _buckets.Values
                If bucket.IsSpecialBucket Then
                    specialBucket = bucket
                    Return True
                End If
            Next

            Return False
        End Function

        Public Function TryGetSpecialBucketViewport(ByRef viewport As Integer) As Boolean
            Dim bucket As Bucket3D
            Dim upperBound As Integer

            bucket = Nothing

            ' With two viewports, indices 0 and 1 are tried; with zero, the bound is -1 and the
            ' loop never runs.
            upperBound = _NumberOfViewports - 1

            Dim i As Integer = 0

            While i <= upperBound
                ' The lowest viewport index holding a special bucket wins; viewport stays
                ' unchanged when none is found.
                If Me.TryGetBucket(i, bucket) AndAlso bucket.IsSpecialBucket Then
                    viewport = i
                    Return True
                End If

                i += 1
            End While

            Return False
        End Function

#End Region

    End Class

End Namespace
