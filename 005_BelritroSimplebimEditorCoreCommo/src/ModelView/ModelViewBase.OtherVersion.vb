' Sets the initial row and table classifications of each in-scope table once its tables exist,
' then creates the include/exclude engine, sets default columns, and adds or removes the
' no-geometry classification according to the IFC export options, before HandleAfterCreateTables
' runs and the startup flag is cleared.
Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

' Members of ModelViewBase that nothing calls (no class inherits ModelViewBase): AfterCreateTables hands on to
' ModelviewHelper.UpdateNoGeometry, which reads row/table owner keys defined nowhere. Kept out of the build (README).

Namespace ModelView
Public MustInherit Class ModelViewBase

    Protected Overrides Sub AfterCreateTables(ByVal inScopeTables As ModelViewInscopeTableCollection)
      Dim Not_decided_yet_classification = IncludeExcludeEngine.NotDecidedYetClassification(Cube)

      For Each t In inScopeTables
        If t.Classifications.Contains(_spaceBoundaryClassificationKey) Then
          t.Classifications.Add(_excludeActorsClassification)
        End If
        ' Initial classifications 

        For Each rv In t.InScopeRows
          ' 3D geometry is tested first, so a row with actors in both only gets its 3D appearance
          ' enabled; a row whose geometry has no actors gets no classification here.
          If rv.HasReferenceGeometry3D AndAlso rv.ModelRow.ReferenceGeometry3D.ActorCount > 0 Then
            t.RowClassifications.Add(Not_decided_yet_classification, rv)
            rv.Appearance3DEnabled = True
          ElseIf rv.HasReferenceGeometry2D AndAlso rv.ModelRow.ReferenceGeometry2D.ActorCount > 0 Then
            t.RowClassifications.Add(Not_decided_yet_classification, rv)
            rv.Appearance2DEnabled = True
          End If

        Next
        'Add type classifications
        If t.Classifications.Contains(_typeClassification.Key) Then
          t.RowClassifications.Add(_typeClassification)
        End If

      Next
      ' The engine is created only after every table's initial classifications are set.
      _includeExcludeEngine = IncludeExcludeEngine.CreateEngine(Me)
      '' Set default column for all tables.
      For Each t In inScopeTables


        SetDefaultColumnsForTables(t)

      Next
      ' The no-geometry classification is added when the export options hold
      ' "ReferenceGeometry2D", and removed otherwise.
      If Not Common.Settings.IncludedIfcExportOptions.Contains("ReferenceGeometry2D") Then
        ModelviewHelper.UpdateNoGeometry(False, Me)
      Else
        ModelviewHelper.UpdateNoGeometry(True, Me)
      End If
      HandleAfterCreateTables()

      _startup = False
    End Sub

End Class
End Namespace
