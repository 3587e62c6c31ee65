Imports Belritro.Simplebim.Developer
Imports System.Management
Imports Infragistics.Win
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinDataSource
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinTabControl
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Reflection


Namespace Belritro.Simplebim.Developer.Desktop.Frame
Partial Public Class AboutDialog
    Inherits System.Windows.Forms.Form

#Region "Fields"

    Dim m_ModuleLoader As Loader.ModuleLoader
    ''' <summary>
    ''' Cleared only at the very end of the load handler, after every grid and label has been
    ''' filled.
    ''' </summary>
    Dim m_PreventClosing As Boolean
    Dim m_NativeWindow As PlatformExtension
#End Region


    Private Sub AboutDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim lGuid As Guid

        ' A developer license shows the product name. Any other license collapses row 7 of the
        ' license table to zero height and hides the label, so no empty gap remains.
        If Core.Application.ApplicationLicense.LicenseType = Core.Licensing.LicenseType.Developer Then
            Me.ulblLicenseType.Text = Core.Application.ApplicationLicense.ProductName
        Else
            Me.tlpLicense.RowStyles(7).Height = 0
            Me.ulblLicenseType.Visible = False
        End If

        ' The third-party block is shown only when the extension has a non-blank name. Its version
        ' and logo are then set only if present. Otherwise the panel is hidden and its height is
        ' added to PanelTop, e.g. 120 + 60 gives 180, so the top panel takes over that space.
        If Not String.IsNullOrWhiteSpace(Me._extension.Name) Then
            Me.ulbl3rdPatryName.Text = Me._extension.Name
            If Not String.IsNullOrWhiteSpace(Me._extension.Version) Then
                Me.ulbl3rdPartyVersion.Text = Me._extension.Version
            End If
            If Me._extension.Image IsNot Nothing Then
                Me.pb3rdPartyLogo.Image = Me._extension.Image
            End If
        Else
            Me.PanelTop.Height = Me.PanelTop.Height + Me.panel3rdParty.Height
            Me.panel3rdParty.Visible = False
        End If

        ' Filled below with one entry per listed assembly and later read by both module-filling
        ' methods. A capacity of 1 is only the starting size; the dictionary grows as entries are
        ' added.
        Dim strCodeBase As New Dictionary(Of String, String)(1)

        Try
            Me.UltraDataSource6.Rows.Clear()
            For Each lAssembly As Assembly In My.Application.Info.LoadedAssemblies


                Dim asmInfo As New AssemblyInfo(lAssembly)

                'Setup assembly string
                If asmInfo.CompanyName <> SIMPLEBIM_TLP_EXCLUDED_COMPANY AndAlso Not Core.Application.TryGetGuid(asmInfo.AssemblyName, lGuid) Then
                    ' Reached only when the company is not the excluded one and TryGetGuid finds
                    ' no Guid for the name. Two fixed names get an empty description, and so does
                    ' a failure reading it. Either way the blank check below then skips the
                    ' assembly.
                    Dim lAsmString As String
                    Try
                        If asmInfo.AssemblyName = "DJDesigner" OrElse asmInfo.AssemblyName = "Copyright © 2018 Belritro Kft." Then
                            lAsmString = String.Empty
                        Else
                            lAsmString = asmInfo.Description
                        End If
                    Catch ex As Exception
                        lAsmString = String.Empty
                    End Try
                    If Not String.IsNullOrWhiteSpace(lAsmString) Then

                        Dim lDataRow As UltraDataRow = Me.UltraDataSource6.Rows.Add()
                        lDataRow.Item(SIMPLEBIM_TLP_NAME_KEY) = asmInfo.AssemblyName
                        lDataRow.Item(SIMPLEBIM_TLP_DESCRIPTION_KEY) = asmInfo.Description
                        lDataRow.Item(SIMPLEBIM_TLP_COPYRIGHT_KEY) = asmInfo.CompanyName

                        ' A second assembly with the same name still gets its own row, but only
                        ' the first one's company stays in the dictionary. The repeat is reported
                        ' and the loop continues.
                        If strCodeBase.ContainsKey(asmInfo.AssemblyName) Then
                            AboutDialog_ExceptionOccured(SIMPLEBIM_TLP_DUPLICATE_KEY_STAGE, String.Format("Duplicate key inserted: {0}", asmInfo.AssemblyName))
                        Else
                            strCodeBase.Add(asmInfo.AssemblyName, asmInfo.CompanyName)
                        End If

                        ' Assemblies whose company equals CodeBase.SM4 show the raw version from
                        ' Core.Version. Their attributes are also scanned, and one
                        ' DebuggableAttribute with the JIT optimizer disabled paints the grid row
                        ' red. Errors in that scan are ignored. Other assemblies show
                        ' Version.ToString(), e.g. 1.2.3.4.
                        If asmInfo.CompanyName = CodeBase.SM4 Then
                            lDataRow.Item(SIMPLEBIM_TLP_VERSION_KEY) = New Core.Version(asmInfo.Version).RawVersion
                            Try
                                Dim lCustomAttributes() As Object = lAssembly.GetCustomAttributes(False)
                                Dim lServiceContractDebuggableAttribute As Object

                                For i As Integer = 0 To lCustomAttributes.Length - 1
                                    lServiceContractDebuggableAttribute = lCustomAttributes(i)
                                    If TypeOf lServiceContractDebuggableAttribute Is DebuggableAttribute AndAlso CType(lServiceContractDebuggableAttribute, DebuggableAttribute).IsJITOptimizerDisabled Then
                                        ' The grid row is looked up by the data row's index, so
                                        ' this relies on grid rows following the data source
                                        ' order.
                                        Me.ugAssemblies.Rows(lDataRow.Index).Appearance.ForeColor = Color.Red
                                        Exit For
                                    End If
                                Next
                            Catch ex As Exception
                            End Try
                        Else
                            lDataRow.Item(SIMPLEBIM_TLP_VERSION_KEY) = asmInfo.Version.ToString()
                        End If

                    End If

                End If

            Next

        Catch lException As Exception
            ' An exception here ends the whole assembly loop, but rows added before it stay in the
            ' grid.
            AboutDialog_ExceptionOccured(SIMPLEBIM_TLP_EXCEPTION_LOAD_STAGE, String.Format(SIMPLEBIM_TLP_EXCEPTION_MESSAGE_FORMAT, lException.Message))
        End Try

        'Load Datasources
        Try
            Me.UltraDataSource7.Rows.Clear()
            ' All seven platform collections go into the same table in this order. Because they
            ' share one Try block, a failure in one skips every collection after it.
            UpdateFromModuleInfoCollection(Me._loader.CubifierInfoCollection(False), strCodeBase, Me.UltraDataSource7)
            UpdateFromModuleInfoCollection(Me._loader.DecubifierInfoCollection(False), strCodeBase, Me.UltraDataSource7)
            UpdateFromModuleInfoCollection(Me._loader.LayerInfoCollection(False), strCodeBase, Me.UltraDataSource7)
            UpdateFromModuleInfoCollection(Me._loader.TemplateInfoCollection(False), strCodeBase, Me.UltraDataSource7)
            UpdateFromModuleInfoCollection(Me._loader.PaletteInfoCollection(False), strCodeBase, Me.UltraDataSource7)
            UpdateFromModuleInfoCollection(Me._loader.ModelViewInfoCollection(False), strCodeBase, Me.UltraDataSource7)
            UpdateFromModuleInfoCollection(Me._loader.WorkspaceInfoCollection(False), strCodeBase, Me.UltraDataSource7)
        Catch lException As Exception
            AboutDialog_ExceptionOccured(SIMPLEBIM_TLP_EXCEPTION_PLATFORM_STAGE, String.Format(SIMPLEBIM_TLP_EXCEPTION_PLATFORM_FORMAT, lException.Message))
        End Try

        Try
            Me.UltraDataSource8.Rows.Clear()
            ' Add-ons get their own table, where each add-on row can carry child rows for the
            ' modules it lists.
            UpdateModuleFromModuleInfoCollection(Me._loader.DesktopAddonInfoCollection(False), strCodeBase, Me.UltraDataSource8)
        Catch lException As Exception
            AboutDialog_ExceptionOccured(SIMPLEBIM_TLP_EXCEPTION_MODULE_STAGE, String.Format(SIMPLEBIM_TLP_EXCEPTION_MODULE_FORMAT, lException.Message))
        End Try


        ' The modules tab appears only when at least one add-on row exists, so a failure before
        ' any row is added hides it.
        Me.utcInfo.Tabs(SIMPLEBIM_TLP_MODULES_TAB_KEY).Visible = (Me.UltraDataSource8.Rows.Count > 0)

        ' The text is the name, separator and raw version, then separator and edition only when an
        ' edition is set. Last comes an x64 or x86 suffix chosen by the process bitness, not the
        ' operating system's.
        Me.ulblApplicationVersion.Text = Core.Application.Name & SIMPLEBIM_TLP_VERSION_SEPARATOR & Core.Application.Version.RawVersion
        If Not String.IsNullOrEmpty(Core.Application.Edition) Then
            Me.ulblApplicationVersion.Text = Me.ulblApplicationVersion.Text & SIMPLEBIM_TLP_VERSION_SEPARATOR & Core.Application.Edition
        End If
        If Environment.Is64BitProcess Then
            Me.ulblApplicationVersion.Text = Me.ulblApplicationVersion.Text & SIMPLEBIM_TLP_X64_SUFFIX
        Else
            Me.ulblApplicationVersion.Text = Me.ulblApplicationVersion.Text & SIMPLEBIM_TLP_X86_SUFFIX
        End If

        ' Total physical memory is converted to Long and formatted by
        ' Core.Application.MemoryToString.
        Me.ulblMemory.Text = Core.Application.MemoryToString(CLng(My.Computer.Info.TotalPhysicalMemory))
        Me.LabelProcessor.Text = GetWMIProperty()
        Me.m_PreventClosing = False
        Me.PanelLoading.Visible = False
        Me.LabelLoading.Visible = False
        Me.ulblOS.Text = My.Computer.Info.OSFullName
    End Sub

    ''' <summary>
    ''' Runs the processor WMI query and joins the "name" property of every result with new lines,
    ''' e.g. two processors give two lines. The Using blocks dispose the searcher and the result
    ''' collection even when returning from inside them.
    ''' </summary>
    Private Function GetWMIProperty() As String

        Dim WMIProperty As String = String.Empty
        Try
            Using mos As New ManagementObjectSearcher(SIMPLEBIM_TLP_WMI_PROCESSOR_QUERY)
            Using moc As ManagementObjectCollection = mos.Get
            For Each moWmiProcessor As ManagementObject In moc
                If Not String.IsNullOrEmpty(WMIProperty) Then
                    WMIProperty &= Environment.NewLine
                End If
                WMIProperty &= moWmiProcessor.GetPropertyValue("name").ToString
            Next
            Return WMIProperty
            End Using
            End Using
        Catch ex As Exception
            ' Any failure, including a missing name property, returns this fixed text, so the load
            ' handler never sees the exception.
            Return "Not available"
        End Try

    End Function

    ''' <summary>
    ''' Adds one row per module with its Guid, name, assembly file path and type. The dictionary is
    ''' looked up with the value GetAssemblyFilePath returns.
    ''' </summary>
    Private Sub UpdateFromModuleInfoCollection(ByVal mod_Info_Coll As IEnumerable(Of Core.Runtime.Loader.ModuleInfo), ByVal strCodeBase As Dictionary(Of String, String), ByVal moduleData As UltraDataSource)


        Dim reg_FilePath As String = Nothing

        For Each mod_Info As Belritro.Simplebim.Developer.Core.Runtime.Loader.ModuleInfo In mod_Info_Coll

            Dim assemblyName As String = GetAssemblyFilePath(mod_Info.Assembly)
            Dim lModuleData As UltraDataRow = moduleData.Rows.Add()
            lModuleData(SIMPLEBIM_TLP_GUID_KEY) = Belritro.Simplebim.Developer.Desktop.Frame.AboutDialog.GetGUID(mod_Info)
            lModuleData(SIMPLEBIM_TLP_NAME_KEY) = mod_Info.Name
            lModuleData(SIMPLEBIM_TLP_LOCALCODEBASE_KEY) = assemblyName
            lModuleData(SIMPLEBIM_TLP_CODEBASE_KEY) = mod_Info.Type.ToString
            If strCodeBase.TryGetValue(assemblyName, reg_FilePath) Then
                lModuleData(SIMPLEBIM_TLP_COPYRIGHT_KEY) = reg_FilePath
                If reg_FilePath = CodeBase.SM4 Then
                    lModuleData(SIMPLEBIM_TLP_VERSION_KEY) = mod_Info.Version.ToString()
                Else
                    lModuleData(SIMPLEBIM_TLP_VERSION_KEY) = mod_Info.Version.RawVersion
                End If
            Else
                lModuleData(SIMPLEBIM_TLP_VERSION_KEY) = mod_Info.Version.RawVersion
            End If

        Next

    End Sub

    Private Sub UpdateModuleFromModuleInfoCollection(ByVal mod_Info_Coll As IEnumerable(Of Core.Runtime.Loader.ModuleInfo), ByVal strCodeBase As Dictionary(Of String, String), ByVal moduleData As Infragistics.Win.UltraWinDataSource.UltraDataSource)

        Dim assemblyName As String = Nothing

        For Each mod_Info As Belritro.Simplebim.Developer.Core.Runtime.Loader.ModuleInfo In mod_Info_Coll


            Dim assembly_Path As String = GetAssemblyFilePath(mod_Info.Assembly)
            Dim moduleData_ParentDataRow As UltraDataRow = moduleData.Rows.Add()
            moduleData_ParentDataRow(SIMPLEBIM_TLP_NAME_KEY) = mod_Info.Name
            moduleData_ParentDataRow(SIMPLEBIM_TLP_LOCALCODEBASE_KEY) = assembly_Path
            moduleData_ParentDataRow(SIMPLEBIM_TLP_VERSION_KEY) = mod_Info.Version.ToString()

            If strCodeBase.TryGetValue(assembly_Path, assemblyName) Then
                moduleData_ParentDataRow(SIMPLEBIM_TLP_COPYRIGHT_KEY) = assemblyName
            End If

            ' The child collection is taken from the parent row here, before the loop below reuses
            ' the row variable, so every child attaches to this parent.
            Dim moduleData_ChildDataRowCollection As UltraDataRowsCollection = moduleData_ParentDataRow.GetChildRows(SIMPLEBIM_TLP_MODULE_RELATIONSHIP)

            ' The add-on is fetched by the module's Guid, and its Modules list, when present,
            ' names child modules by Guid.
            Dim module_Info As IDesktopAddonModule = Me._loader.GetDesktopAddon(mod_Info.Guid)
            If module_Info.Modules IsNot Nothing Then
                For Each lChildModuleGuid As Guid In module_Info.Modules
                    Dim lChildModule As Belritro.Simplebim.Developer.Core.Runtime.Loader.ModuleInfo = Me._loader.GetModuleInfo(lChildModuleGuid)
                    ' A Guid that GetModuleInfo cannot resolve produces no child row.
                    If (lChildModule IsNot Nothing) Then


                        assembly_Path = GetAssemblyFilePath(lChildModule.Assembly)
                        moduleData_ParentDataRow = moduleData_ChildDataRowCollection.Add()
                        moduleData_ParentDataRow(SIMPLEBIM_TLP_GUID_KEY) = Belritro.Simplebim.Developer.Desktop.Frame.AboutDialog.GetGUID(lChildModule)
                        moduleData_ParentDataRow(SIMPLEBIM_TLP_NAME_KEY) = lChildModule.Name
                        moduleData_ParentDataRow(SIMPLEBIM_TLP_LOCALCODEBASE_KEY) = assembly_Path
                        moduleData_ParentDataRow(SIMPLEBIM_TLP_VERSION_KEY) = lChildModule.Version.ToString()

                        If strCodeBase.ContainsKey(assembly_Path) Then
                            moduleData_ParentDataRow(SIMPLEBIM_TLP_COPYRIGHT_KEY) = strCodeBase(assembly_Path)
                        End If


                    End If
                Next
            End If

        Next

    End Sub

End Class
End Namespace
