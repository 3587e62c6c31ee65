' Marks each wall row in an IFC2x3 model with a boolean WallAssembly cell. The cell is True when
' the wall's MaterialLayers column references at least one row, and the run ends by reporting how
' many walls were marked.
Option Explicit On
Imports Belritro.simplebim.Developer.Core.Application
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.Libraries
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Public Class WallAssembliesTemplate
    Dim identWallsAreAssembly As Identification.SemanticClassification

    Public Sub Apply(ByVal modelView As DataCube.DataModelView.ModelView)
        Call ApplyToModel(modelView.Model)
    End Sub
    Friend Sub Apply(o As DataCube.DataModel.Model)
        Call ApplyToModel(o)
    End Sub
    Private Sub ApplyToModel(o As DataCube.DataModel.Model)
        Dim colAssembly As ColumnBase = Nothing
        Dim colAssembliesAre As ColumnBase = Nothing
        ' Set only when the WallAssembly column is created here, and it alone decides whether the
        ' final "Walls identified" message is reported.
        Dim addColumn = False
        Dim identWallsAreAssembly As Identification.SemanticIdentity

        Dim jumpPaths As Query.RowCollection = Nothing

        Dim cnt As Integer

        Dim tblWalls As Table
        ' When the wall table is missing or empty, cnt stays at zero, so the run still ends with
        ' the no-elements message.
        If o.Tables.Contains(IFC2x3.Identities.GetEntityIdentityKey("IfcWallStandardCase")) = True Then
            tblWalls = o.Tables.Item(IFC2x3.Identities.GetEntityIdentityKey("IfcWallStandardCase"))
            If tblWalls.Rows.Count > 0 Then
                colAssembly = tblWalls.Columns.Item("MaterialLayers")
                identWallsAreAssembly = DC.Identities.GetIdentity("WallAssembly", o)
                identWallsAreAssembly.Metadata.SetItem("IfcLayer")
                If Not tblWalls.TryGetColumn(identWallsAreAssembly, colAssembliesAre) Then
                    colAssembliesAre = tblWalls.Columns.Add(identWallsAreAssembly, Columns.ColumnType.Boolean)
                    addColumn = True
                End If

                For Each row As DataModel.Row In tblWalls.Rows

                    Dim isAssembly As Boolean = False

                    ' A failed lookup and an empty result both leave isAssembly False. For
                    ' example, a wall referencing two layer rows gives True and adds one to cnt.
                    If row.Helper.TryGetReferencedRows(colAssembly, jumpPaths) Then
                        isAssembly = jumpPaths.Count > 0
                    End If

                    ' Every wall row gets a cell, False ones included, whether or not the column
                    ' existed before.
                    row.Cells.Add(colAssembliesAre.Key, isAssembly)
                    If isAssembly Then
                        cnt += 1
                    End If

                Next row
            End If
        End If

        If cnt = 0 Then
            Call Core.Application.ReportInformation("No elements were found for assembly.")
        Else
            Call Core.Application.ReportInformation(String.Format("Identified {0} elements as assembly.", cnt))
        End If
        If addColumn Then
            Call Core.Application.ReportInformation("Walls identified")
        End If

    End Sub
End Class
