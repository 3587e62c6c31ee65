Imports Belritro.Simplebim.Developer.Core.Math.[Double]
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataTypes
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Runtime

' Members of Bucket3D.3 from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public Class Bucket3D

        ''' <summary>
        ''' Retrieves the grid rows (mother rows) for any selected or highlighted objects
        ''' </summary>
        ''' <param name="motherRows">Collection of mother rows that include any selected or highlighted objects. This reference variable is always set (if it was passed), even if the return was false. Empty if there are no selected or highlighted mother rows</param>
        ''' <returns>True if data grid rows are found for any selected or highlighted objects. False otherwise</returns>
        Public Function TryGetMotherRowsForSelectedAndHighlighted(ByRef motherRows As RowViewCollection) As Boolean

            ' Highlighted objects are used only when nothing is selected, so a selection always
            ' takes precedence.
            If HasSelectedObjects() Then

                Dim selectedRows = CollectionsUtils.FilterCollection(Me.m_Selected, Me.m_Located)
                motherRows = selectedRows

            Else 'in the case where nothing is selected, let's grab the data for the highlighted objects

                motherRows = CollectionsUtils.FilterCollection(Me.m_Highlighted, Me.m_Located)

            End If

            ' motherRows is assigned before this check, so the caller gets the collection even
            ' when the result is False; a Nothing result and an empty one both count as no data.
            If motherRows Is Nothing Then

                'No data in the located collections, so nothing exists for the selected or highlighted objects
                Return False

            ElseIf motherRows.Count > 0 Then

                'There is data for the selected or highlighted objects
                Return True

            Else

                'empty collection, so nothing exists for the selected or highlighted objects
                Return False

            End If


        End Function

End Class
End Namespace
