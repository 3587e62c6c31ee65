' What the load handler in AboutDialog.Load names and no file declares, written from its uses: the column keys of its
' three tables (plain names), the texts of its version line and error reports, the processor query, the
' company of the product's own assemblies, the error report, a module's GUID cell and a module file's path.
Imports Belritro.Simplebim.Developer.Core.Runtime.Loader

Namespace Belritro.Simplebim.Developer.Desktop.Frame
Partial Public Class AboutDialog

    Private Const SIMPLEBIM_TLP_NAME_KEY As String = "Name"
    Private Const SIMPLEBIM_TLP_DESCRIPTION_KEY As String = "Description"
    Private Const SIMPLEBIM_TLP_COPYRIGHT_KEY As String = "Copyright"
    Private Const SIMPLEBIM_TLP_VERSION_KEY As String = "Version"
    Private Const SIMPLEBIM_TLP_GUID_KEY As String = "Guid"
    Private Const SIMPLEBIM_TLP_LOCALCODEBASE_KEY As String = "LocalCodeBase"
    Private Const SIMPLEBIM_TLP_CODEBASE_KEY As String = "CodeBase"
    Private Const SIMPLEBIM_TLP_MODULE_RELATIONSHIP As String = "Modules"
    Private Const SIMPLEBIM_TLP_MODULES_TAB_KEY As String = "Addons"
    Private Const SIMPLEBIM_TLP_EXCLUDED_COMPANY As String = "Microsoft Corporation"
    Private Const SIMPLEBIM_TLP_VERSION_SEPARATOR As String = " "
    Private Const SIMPLEBIM_TLP_X64_SUFFIX As String = " (64-bit)"
    Private Const SIMPLEBIM_TLP_X86_SUFFIX As String = " (32-bit)"
    Private Const SIMPLEBIM_TLP_WMI_PROCESSOR_QUERY As String = "SELECT Name FROM Win32_Processor"
    Private Const SIMPLEBIM_TLP_DUPLICATE_KEY_STAGE As String = "Assemblies"
    Private Const SIMPLEBIM_TLP_EXCEPTION_LOAD_STAGE As String = "Assemblies"
    Private Const SIMPLEBIM_TLP_EXCEPTION_PLATFORM_STAGE As String = "Platform modules"
    Private Const SIMPLEBIM_TLP_EXCEPTION_MODULE_STAGE As String = "Add-on modules"
    Private Const SIMPLEBIM_TLP_EXCEPTION_MESSAGE_FORMAT As String = "Loading the assemblies failed: {0}"
    Private Const SIMPLEBIM_TLP_EXCEPTION_PLATFORM_FORMAT As String = "Loading the platform modules failed: {0}"
    Private Const SIMPLEBIM_TLP_EXCEPTION_MODULE_FORMAT As String = "Loading the add-on modules failed: {0}"

    Private Class CodeBase
        Friend Const SM4 As String = "SM4"
    End Class

    Private Sub AboutDialog_ExceptionOccured(stage As String, message As String)
        Core.Application.ReportError(stage & ": " & message)
    End Sub

    Friend Shared Function GetGUID(info As ModuleInfo) As String
        Return info.Guid.ToString()
    End Function

    ''' <summary>The full path of a module's file, or an empty text when no such file exists.</summary>
    Private Shared Function GetAssemblyFilePath(fileName As String) As String
        If Not String.IsNullOrEmpty(fileName) AndAlso IO.File.Exists(fileName) Then Return IO.Path.GetFullPath(fileName)
        Return String.Empty
    End Function

End Class
End Namespace
