Imports Belritro.Simplebim.Developer.Core.Application.Application
Imports Belritro.Simplebim.Developer.Core.DataCube.Collections
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Internal
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.Libraries.DC.Models.Classification
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Imports Belritro.Simplebim.Developer.Core.Math.Units
Imports Belritro.Simplebim.Developer.Core.Progress
Imports Ifc2x3 = Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Ifc4 = Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Imports Classifications = Belritro.Simplebim.Developer.Core.Libraries.IFC4.Classifications
Imports DC = Belritro.Simplebim.Developer.Core.Libraries.DC.Identities

' Members of IFCFlatLayer that nothing calls (no step of Process reaches them), built on names defined nowhere: kept out of the build (README).

Namespace Simplebim.Developer.Core.Modules.IFC4Layers
  Partial Public NotInheritable Class IFCFlatLayer

    ''' <summary>
    ''' Processes every table of the inheritance hierarchy that lacks the excluded identity.
    ''' </summary>
    ''' <param name="model">The DC model.</param>
    Private Sub ProcessInheritanceHierarchyTables(ByVal model As DataModel.Model)

      Dim hierarchyKey As String = Libraries.IFC4.Classifications.GetInheritanceHierarchyKey("HierarchyName")

      For Each table As DataModel.Table In model.Tables
        ' A table is processed only when it carries the hierarchy classification and lacks the
        ' excluded identity.
        If table.Classifications.Contains(hierarchyKey) AndAlso Not table.Identities.Contains("ExcludedIdentityKey") Then
          ProcessInheritanceHierarchyTable(table)
        End If
      Next

    End Sub

End Class
End Namespace
