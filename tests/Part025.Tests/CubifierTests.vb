Imports System.IO
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex
Imports Belritro.simplebim.Developer.Core.Runtime.Loader
Imports Xunit

' Cubifier.Prepare, the importer's first step: it opens the file through the IFC engine stand-in and,
' in the default import mode, asks for the object classes in ObjectClassImportForm.
Public Class CubifierTests

    Private Shared Function WriteIfc2x3File() As String
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ifc")
        File.WriteAllText(path, String.Join(vbLf,
            "ISO-10303-21;", "HEADER;", "FILE_DESCRIPTION(('ViewDefinition [CoordinationView]'),'2;1');",
            "FILE_NAME('test.ifc','2026-01-01T00:00:00',(''),(''),'','','');", "FILE_SCHEMA(('IFC2X3'));", "ENDSEC;", "DATA;",
            "#1=IFCPROJECT('0YvctVUKr0kugbFTf53O9L',$,'Project',$,$,$,$,$,$);",
            "#2=IFCBUILDINGSTOREY('2FCZDorxHDEhZYAXCCPqFo',$,'Level 1',$,$,$,$,$,.ELEMENT.,0.);",
            "#3=IFCWALLSTANDARDCASE('3vB2YO$MX4xv5uCqZZG05x',$,'Wall',$,$,$,$,$);", "ENDSEC;", "END-ISO-10303-21;"))
        Return path
    End Function

    <Fact>
    Public Sub LoaderFindsTheCubifier()
        Dim loader As New ModuleLoader()
        loader.Load(New List(Of String), New List(Of String))

        Assert.Single(loader.CubifierInfoCollection, Function(m) TypeOf loader.GetCubifier(m.Guid) Is Cubifier)
    End Sub

    <Fact>
    Public Sub PrepareOnAMissingFileFails()
        Dim cubifier As New Cubifier()
        cubifier.FileName = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ifc")

        Assert.Equal(OperationResult.Failed, cubifier.Prepare().Result)
    End Sub

    ' The dialog is modal: once it is open, press one of its buttons. Import with the default choice
    ' (all objects) prepares the import; Cancel cancels it. (The dialog's class and storey lists stay
    ' empty: Prepare asks the engine for classes and storeys by hidden names, GetObjectClassNames and
    ' GetBuildingStoreyDic; and Cubify then imports nothing, its import modes being hidden strings.)
    <Theory>
    <InlineData("ucmdImport", OperationResult.Success)>
    <InlineData("ucmdCancel", OperationResult.Cancelled)>
    Public Sub ObjectClassDialogAnswerEndsThePreparation(button As String, result As OperationResult)
        Dim path As String = WriteIfc2x3File()
        Dim press As New Timer With {.Interval = 100}
        AddHandler press.Tick,
            Sub()
                For Each form As Form In System.Windows.Forms.Application.OpenForms
                    If form.GetType().Name = "ObjectClassImportForm" Then
                        press.Stop()
                        DirectCast(form.Controls.Find(button, True)(0), Button).PerformClick()
                        Exit For
                    End If
                Next
            End Sub
        Try
            Dim cubifier As New Cubifier()
            cubifier.FileName = path
            press.Start()

            Assert.Equal(result, cubifier.Prepare().Result)
        Finally
            press.Dispose()
            File.Delete(path)
        End Try
    End Sub

    ' The data importer builds its tables of the table kind that Cubify passes it. (The rest of the
    ' import needs the engine and the hidden names, and stops after the tables.)
    <Fact>
    Public Sub DataImportBuildsTablesOfTheRequestedKind()
        Dim model As DataCube.DataModel.Model = New DataCube.Cube().Models.Add()
        Dim importerType As Type = GetType(Cubifier).Assembly.GetType("IfcDataImport.DataCubeImporter")
        Try
            importerType.GetMethod("ImportModel", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Activator.CreateInstance(importerType, True),
                New Object() {model, 0L, "", False, False, False, False, False, False, DataCube.DataModel.TableType.MemoryStream, New Dictionary(Of String, Boolean), New Dictionary(Of Long, Boolean), False})
        Catch ex As Reflection.TargetInvocationException
        End Try

        Assert.Equal(DataCube.DataModel.TableType.MemoryStream, model.Tables(Libraries.IFC2x3.EntityKeys.IfcWall).TableType)
    End Sub

End Class
