' Discovers plug-in classes in the DLLs of an opt subfolder beside the application, creates one
' instance per recognised module interface, and files each instance in a ModuleInfo collection for
' its kind. Load must run before any lookup, since it is the only code that fills the five
' collections; lookups then match a Guid's string form against them. Assembly files and class full
' names are filtered by optional allow lists and required block lists. Every load step is timed
' and written into nested report groups. Each failing assembly or class produces a warning rather
' than stopping the scan.
Imports System.Reflection

Namespace Loader
Public Class ModuleLoader

  ''' <summary>
  ''' These five collections start empty and are filled only by Load. Entries are never removed
  ''' here. Lookups index them by the Guid's default string form, and an entry's Enabled flag
  ''' decides whether the getters hand out its instance.
  ''' </summary>
  Private cubifierModules As New ModuleInfoCollection
  Private decubifierModules As New ModuleInfoCollection
  Private layerModules As New ModuleInfoCollection
  Private templateModules As New ModuleInfoCollection
  Private modelViewModules As New ModuleInfoCollection

  ''' <summary>
  ''' Types are matched through Type.GetInterface with these full names. A class is recognised by
  ''' the name of the interface it implements, and one class can match several of them.
  ''' </summary>
  Friend Const CubifierInterfaceName As String = "Belritro.simplebim.Developer.Core.Runtime.Exchange.ICubifierModule"
  Friend Const DecubifierInterfaceName As String = "Belritro.simplebim.Developer.Core.Runtime.Exchange.IDecubifierModule"
  Friend Const LayerInterfaceName As String = "Belritro.simplebim.Developer.Core.DataCube.Layers.ILayerModule"
  Friend Const TemplateInterfaceName As String = "Belritro.simplebim.Developer.Core.DataCube.Layers.ITemplateModule"
  Friend Const ModelViewInterfaceName As String = "Belritro.simplebim.Developer.Core.Runtime.IModelViewModule"

  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Passing Nothing for both allow lists switches allow filtering off, so only the block lists are
  ''' applied.
  ''' </summary>
  Public Sub Load(assemblyBlockList As List(Of String), moduleBlockList As List(Of String))
    Load(assemblyBlockList, moduleBlockList, Nothing, Nothing)
  End Sub

  ''' <summary>
  ''' Allow lists may be Nothing, meaning "accept all". Block lists are called with Contains without
  ''' a Nothing check, so they must be real lists; a Nothing block list ends the whole scan in the
  ''' outer Catch. Names are compared exactly: bare file names such as "X.dll" for assemblies and
  ''' Type.FullName for classes. Calling Load twice adds the modules again to the same collections.
  ''' </summary>
  Public Sub Load(assemblyBlockList As List(Of String), moduleBlockList As List(Of String), assemblyAllowList As List(Of String), moduleAllowList As List(Of String))
    Dim moduleFileInfo As System.IO.FileInfo
    Dim moduleAssemblyInfo As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
    Dim moduleLoadStopWatch As New Stopwatch
    Dim loadTotalStopWatch As New Stopwatch
    Dim assemblyLoadStopWatch As New Stopwatch
    Dim moduleAssembly As System.Reflection.Assembly = Nothing
    Dim type As Type = Nothing
    Dim firstCubifierLoaded As Boolean
    Dim info As ModuleInfo = Nothing
    Dim assemblyVersion As Version

    Dim directoryPath As String

    ' start time measuring
    loadTotalStopWatch.Start()

    ' The path always ends with a backslash. If the folder does not exist, nothing is loaded, but
    ' the total time is still reported and the group is closed.
    directoryPath = String.Format("{0}\opt\", My.Application.Info.DirectoryPath)

    ' start issue reporting group
    Application.StartReportGroup("RUNTIME_BEHAVIOR: Modules in opt directory: " + directoryPath)
    ' The report group opened above is closed in this Try's Finally, so the group stays balanced
    ' even when scanning the directory throws.
    Try
      Dim moduleDirectoryInfo As New System.IO.DirectoryInfo(directoryPath)

      If moduleDirectoryInfo.Exists Then

        ' GetFiles with this pattern searches only the top level of the opt folder, not its
        ' subfolders.
        For Each moduleFileInfo In moduleDirectoryInfo.GetFiles("*.dll")
          ' An allow-list miss is skipped silently. Only block-list skips are reported.
          If assemblyAllowList IsNot Nothing Then
            If Not assemblyAllowList.Contains(moduleFileInfo.Name) Then
              Continue For
            End If
          End If

          ' should module be added
          If assemblyBlockList.Contains(moduleFileInfo.Name) Then
            ' The allow list is checked first, so a file named in both lists still ends up here
            ' and is skipped with a report.
            Application.ReportInformation(String.Format("ModuleLoader: Assembly {0} is in the block list and was skipped", moduleFileInfo.Name))
          Else
            ' load module if is not in block list

            '   variables and types
            Dim versionLoaded As Boolean = False
            Dim classesWithinAssemblyFound As Boolean = False
            Dim moduleClassFound As Boolean = False

            '   code
            Try
              ' reset stopwatch and start measuring module load and init time
              assemblyLoadStopWatch.Reset()
              assemblyLoadStopWatch.Start()

              ' This per-assembly group and the assembly stopwatch are closed in the Finally
              ' below. That holds even if LoadFrom throws or the file is not a managed assembly.
              Application.StartReportGroup(String.Format("ModulLoader: Loading assembly {0}", moduleFileInfo.Name))  ' start issue reporting group

              '       load module assembly
              moduleAssembly = System.Reflection.Assembly.LoadFrom(moduleFileInfo.FullName)

              ' This is set once LoadFrom succeeds, which separates loading failures from failures
              ' that happen after loading.
              versionLoaded = True
              moduleAssemblyInfo = New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(moduleAssembly)
              ' The version is rebuilt from the AssemblyInfo version's text and stored with every
              ' module taken from this file.
              assemblyVersion = New Version(moduleAssemblyInfo.Version.ToString)

              '     iterate all classes within assembly
              For Each type In moduleAssembly.GetExportedTypes
                ' Each exported type has its own Try, so an exception in one class's constructor
                ' only produces a warning and the remaining types are still processed.
                Try
                  ' set module class booleans to false
                  moduleClassFound = False
                  ' The flag is reset for every type. It becomes True as soon as an instance of
                  ' any module kind is created for this type, and the Catch uses it to choose its
                  ' message.
                  firstCubifierLoaded = False


                  ' GetExportedTypes yields only public types. Interfaces, structures and enums
                  ' fail this test and are passed over without any filtering or report.
                  If type.IsClass Then
                    classesWithinAssemblyFound = True

                    ' only load module if readed module is in allow list
                    If moduleAllowList IsNot Nothing Then
                      ' The module allow and block lists are compared to the class's full name,
                      ' after the assembly lists have already been applied.
                      If Not moduleAllowList.Contains(type.FullName) Then
                        Continue For
                      End If
                    End If

                    ' only load module if readed module is not in block list
                    If moduleBlockList.Contains(type.FullName) Then
                      Application.ReportInformation(String.Format("ModuleLoader: Module {0} is in the block list and was skipped", type.FullName))
                      Continue For
                    End If


                    ' ****************************************************
                    ' *** Add module to appropriate module list if class is of one of interfaces
                    ' ****************************************************

                    ' #### Cubifyer
                    If Not (type.GetInterface(CubifierInterfaceName) Is Nothing) Then
                      ' reset load time stop watch
                      moduleLoadStopWatch.Reset()
                      moduleLoadStopWatch.Start()

                      ' Activator.CreateInstance calls the class's public parameterless
                      ' constructor. A class that implements two recognised interfaces gets two
                      ' separate instances, one in each collection.
                      info = New ModuleInfo(Activator.CreateInstance(type), moduleFileInfo.Name, assemblyVersion)
                      firstCubifierLoaded = True

                      Me.cubifierModules.Add(info)

                      ' measure load time of current module
                      moduleLoadStopWatch.Stop()
                      Application.ReportInformation(String.Format("{0} finished loading ({1})", info.Name, moduleLoadStopWatch.Elapsed.ToString))
                    End If

                    ' #### Decubifier
                    If Not (type.GetInterface(DecubifierInterfaceName) Is Nothing) Then
                      ' reset load time stop watch
                      moduleLoadStopWatch.Reset()
                      moduleLoadStopWatch.Start()

                      info = New ModuleInfo(Activator.CreateInstance(type), moduleFileInfo.Name, assemblyVersion)
                      firstCubifierLoaded = True

                      Me.decubifierModules.Add(info)

                      ' measure load time of current module
                      moduleLoadStopWatch.Stop()
                      Application.ReportInformation(String.Format("{0} finished loading ({1})", info.Name, moduleLoadStopWatch.Elapsed.ToString))
                    End If

                    ' #### Templates & Layers
                    If Not (type.GetInterface(LayerInterfaceName) Is Nothing) Then
                      ' reset load time stop watch
                      moduleLoadStopWatch.Reset()
                      moduleLoadStopWatch.Start()

                      info = New ModuleInfo(Activator.CreateInstance(type), moduleFileInfo.Name, assemblyVersion)
                      firstCubifierLoaded = True

                      Me.layerModules.Add(info)

                      ' measure load time of current module
                      moduleLoadStopWatch.Stop()
                      Application.ReportInformation(String.Format("{0} finished loading ({1})", info.Name, moduleLoadStopWatch.Elapsed.ToString))
                    End If

                    If Not (type.GetInterface(TemplateInterfaceName) Is Nothing) Then
                      ' reset load time stop watch
                      moduleLoadStopWatch.Reset()
                      moduleLoadStopWatch.Start()

                      info = New ModuleInfo(Activator.CreateInstance(type), moduleFileInfo.Name, assemblyVersion)
                      firstCubifierLoaded = True

                      Me.templateModules.Add(info)

                      ' measure load time of current module
                      moduleLoadStopWatch.Stop()
                      Application.ReportInformation(String.Format("{0} finished loading ({1})", info.Name, moduleLoadStopWatch.Elapsed.ToString))
                    End If

                    ' #### ModelView
                    If Not (type.GetInterface(ModelViewInterfaceName) Is Nothing) Then
                      ' reset load time stop watch
                      moduleLoadStopWatch.Reset()
                      moduleLoadStopWatch.Start()

                      ' The instance is created as IModelViewModule because its ModelView is
                      ' disposed right after registration. The ModuleInfo still holds the instance
                      ' itself.
                      Dim modelView As IModelViewModule = Activator.CreateInstance(type)
                      info = New ModuleInfo(modelView, moduleFileInfo.Name, assemblyVersion)
                      firstCubifierLoaded = True

                      Me.modelViewModules.Add(info)

                      ' The instance's ModelView is disposed immediately after it is added. An
                      ' exception here is caught below, while the entry is already in
                      ' modelViewModules.
                      modelView.ModelView.Dispose()

                      ' measure load time of current module
                      moduleLoadStopWatch.Stop()
                      Application.ReportInformation(String.Format("{0} finished loading ({1})", info.Name, moduleLoadStopWatch.Elapsed.ToString))
                    End If


                    ' load extensions
                    LoadExtensions(type, moduleLoadStopWatch, moduleFileInfo.Name, assemblyVersion, firstCubifierLoaded)
                  End If
                Catch ex As Exception
                  ' When at least one instance was created, info holds the most recently
                  ' registered module, so the warning names that module rather than the type.
                  ' LoadExtensions can also set the flag through its ByRef argument.
                  If firstCubifierLoaded Then
                    Application.ReportWarning("An error occured while initializing the modul instance of " + info.Name + " after loading this module issue message: " + ex.Message)
                  Else
                    Application.ReportWarning("An error occured while loading and initializing the modul instance of " + type.Name + " after loading this module issue message: " + ex.Message)
                  End If
                End Try
              Next type

            Catch exBadFormat As System.BadImageFormatException
              ' most probably this dll is not a dotnet assembly

            Catch fileLoadException As System.IO.FileLoadException
              ' BadImageFormatException, raised for files that are not .NET assemblies, is
              ' swallowed without a report. A FileLoadException gets a warning without the
              ' exception message. Either way the Finally still reports the time and closes the
              ' group.
              Application.ReportWarning("An error occurred while loading the assembly from " + moduleFileInfo.Name)

            Catch ex As Exception
              If versionLoaded = False Then
                Application.ReportWarning("An error occurred while loading the assembly from " + moduleFileInfo.Name + " after loading this assembly issue message: " + ex.Message)
              Else
                Application.ReportWarning("An error occurred while loading the assembly from " + moduleFileInfo.Name + " after loading this assembly issue message: " + ex.Message)
              End If

            Finally
              ' This runs for every non-blocked file, whether it loaded, failed or was rejected,
              ' and it balances the StartReportGroup call for that file.
              assemblyLoadStopWatch.Stop()

              Application.ReportInformation(String.Format("Total assembly load time: {0}", assemblyLoadStopWatch.Elapsed.ToString))  ' report total assembly load time
              Application.EndReportGroup()

            End Try
          End If
        Next moduleFileInfo

      End If

    Catch ex As Exception
      ' This is reached only by failures outside the per-assembly handlers, such as directory
      ' access or a Nothing block list. It ends the whole scan, but modules already added stay
      ' registered.
      Application.ReportError("An error occurred while loading the modules from path: " + ex.Message)
    Finally
      ' end total time measuring
      loadTotalStopWatch.Stop()
      ' The total covers the whole directory scan, including any files that were blocked or
      ' failed.
      Application.ReportInformation(String.Format("Total module load time: {0}", loadTotalStopWatch.Elapsed.ToString))
      Application.EndReportGroup()
    End Try

  End Sub

  'protected virtual methods

  ''' <summary>
  '''   Loads defined extension classes to module loader infrastructure
  ''' </summary>
  ''' <param name="type">Type to be loaded</param>
  ''' <param name="moduleLoadTimer">Stopwatch for counting the time needed for this type</param>
  ''' <remarks></remarks>
  Protected Overridable Sub LoadExtensions(type As System.Type, moduleLoadTimer As System.Diagnostics.Stopwatch,
                                        fileName As String, assemblyVersion As Version, ByRef moduleLoaded As Boolean)
  End Sub
  'public properties

#Region "Dravarex"

  ''' <summary>
  ''' CubifierInfoCollection(True) or CubifierInfoCollection() returns dravarex.
  ''' </summary>
  Public ReadOnly Property CubifierInfoCollection(Optional includeDisabled As Boolean = False) As System.Collections.ObjectModel.ReadOnlyCollection(Of ModuleInfo)
    Get
      ' By default only enabled modules are returned. Passing True returns every cubifier that was
      ' loaded.
      Return Me.GetReadOnlyCollection(Me.cubifierModules, includeDisabled)
    End Get
  End Property

  Public Function GetCubifierInfo(guid As System.Guid) As ModuleInfo
    ' CubifierExists also requires Enabled, so a disabled cubifier gives Nothing here. The
    ' decubifier, layer, template and model-view info getters differ: they return disabled
    ' entries.
    If Me.CubifierExists(guid) = False Then Return Nothing

    Return Me.cubifierModules(guid.ToString)
  End Function

  Public ReadOnly Property CubifierExists(guid As System.Guid) As Boolean
    Get
      If Me.cubifierModules.Contains(guid.ToString) = False Then Return False

      ' Unlike the other Exists properties, this one reports False for a registered but disabled
      ' cubifier.
      Return Me.cubifierModules(guid.ToString).Enabled
    End Get
  End Property

  Public Function GetCubifier(guid As System.Guid) As Exchange.ICubifierModule
    Dim info As ModuleInfo

    ' The result is Nothing when the Guid is unknown or the module is disabled. Otherwise the
    ' value from GetInstance is cast to the cubifier interface.
    If Me.cubifierModules.Contains(Me.GetGuidString(guid)) Then
      info = Me.cubifierModules(Me.GetGuidString(guid))

      If info.Enabled Then
        Return DirectCast(info.GetInstance, Exchange.ICubifierModule)
      Else
        Return Nothing
      End If
    Else
      Return Nothing
    End If
  End Function

#End Region

#Region "Dedravarex"

  Public ReadOnly Property DecubifierInfoCollection(Optional includeDisabled As Boolean = False) As System.Collections.ObjectModel.ReadOnlyCollection(Of ModuleInfo)
    Get
      Return Me.GetReadOnlyCollection(Me.decubifierModules, includeDisabled)
    End Get
  End Property

  Public Function GetDecubifierInfo(guid As System.Guid) As ModuleInfo
    ' DecubifierExists ignores Enabled, so this getter also returns disabled decubifiers.
    If Me.DecubifierExists(guid) = False Then Return Nothing
    Return Me.decubifierModules(guid.ToString)
  End Function

  Public ReadOnly Property DecubifierExists(guid As System.Guid) As Boolean
    Get
      ' This is True for any registered decubifier, enabled or not.
      Return Me.decubifierModules.Contains(guid.ToString)
    End Get
  End Property

  Public Function GetDecubifier(guid As System.Guid) As Exchange.IDecubifierModule
    Dim info As ModuleInfo
    If Me.decubifierModules.Contains(Me.GetGuidString(guid)) Then
      info = Me.decubifierModules(Me.GetGuidString(guid))

      ' A disabled entry falls through to the shared Return Nothing, the same as an unknown Guid.
      If info.Enabled Then
        Return DirectCast(info.GetInstance, Exchange.IDecubifierModule)
      End If
    End If
    Return Nothing
  End Function

#End Region

#Region "Layers and Templates"

  Public ReadOnly Property LayerInfoCollection(Optional includeDisabled As Boolean = False) As System.Collections.ObjectModel.ReadOnlyCollection(Of ModuleInfo)
    Get
      Return Me.GetReadOnlyCollection(Me.layerModules, includeDisabled)
    End Get
  End Property

  Public Function GetLayerInfo(guid As System.Guid) As ModuleInfo
    ' Existence here ignores Enabled, so disabled layers are returned as well.
    If Me.LayerExists(guid) = False Then Return Nothing
    Return Me.layerModules(guid.ToString)
  End Function

  Public ReadOnly Property LayerExists(guid As System.Guid) As Boolean
    Get
      Return Me.layerModules.Contains(guid.ToString)
    End Get
  End Property

  Public Function GetLayer(guid As System.Guid) As DataCube.Layers.ILayerModule
    Dim info As ModuleInfo
    ' The key is built with GetGuidString, which produces the same string form as the
    ' guid.ToString used by the info lookups.
    If Me.layerModules.Contains(Me.GetGuidString(guid)) Then
      info = Me.layerModules(Me.GetGuidString(guid))

      If info.Enabled Then
        Return DirectCast(info.GetInstance, DataCube.Layers.ILayerModule)
      End If
    End If
    Return Nothing
  End Function

#End Region

#Region "Templates"

  Public ReadOnly Property TemplateInfoCollection(Optional includeDisabled As Boolean = False) As System.Collections.ObjectModel.ReadOnlyCollection(Of ModuleInfo)
    Get
      Return Me.GetReadOnlyCollection(Me.templateModules, includeDisabled)
    End Get
  End Property

  Public Function GetTemplateInfo(guid As System.Guid) As ModuleInfo
    ' As with layers, a disabled template is still returned by this info lookup.
    If Me.TemplateExists(guid) = False Then Return Nothing
    Return Me.templateModules(guid.ToString)
  End Function

  Public ReadOnly Property TemplateExists(guid As System.Guid) As Boolean
    Get
      Return Me.templateModules.Contains(guid.ToString)
    End Get
  End Property

  Public Function GetTemplate(guid As System.Guid) As DataCube.Layers.ITemplateModule
    Dim info As ModuleInfo
    ' The result is Nothing for an unknown or disabled template; otherwise the instance is cast to
    ' the template interface.
    If Me.templateModules.Contains(Me.GetGuidString(guid)) Then
      info = Me.templateModules(Me.GetGuidString(guid))

      If info.Enabled Then
        Return DirectCast(info.GetInstance, DataCube.Layers.ITemplateModule)
      End If
    End If
    Return Nothing
  End Function

#End Region

#Region "ModelViews"

  Public ReadOnly Property ModelViewInfoCollection(Optional includeDisabled As Boolean = False) As System.Collections.ObjectModel.ReadOnlyCollection(Of ModuleInfo)
    Get
      Return Me.GetReadOnlyCollection(Me.modelViewModules, includeDisabled)
    End Get
  End Property

  Public Function GetModelViewInfo(guid As System.Guid) As ModuleInfo
    ' Disabled model views are returned here too, because ModelViewExists does not check Enabled.
    If Me.ModelViewExists(guid) = False Then Return Nothing
    Return Me.modelViewModules(guid.ToString)
  End Function

  Public ReadOnly Property ModelViewExists(guid As System.Guid) As Boolean
    Get
      Return Me.modelViewModules.Contains(guid.ToString)
    End Get
  End Property

  Public Function GetModelView(typeGuid As System.Guid) As IModelViewModule
    Dim info As ModuleInfo
    ' The entry is looked up by the Guid's string form and handed out only while its Enabled flag
    ' is set.
    If Me.modelViewModules.Contains(Me.GetGuidString(typeGuid)) Then
      info = Me.modelViewModules(Me.GetGuidString(typeGuid))

      If info.Enabled Then
        Return DirectCast(info.GetInstance, IModelViewModule)
      End If
    End If
    Return Nothing
  End Function

#End Region

  'protected methods

  ''' <summary>
  ''' Stores the modules as guid string
  ''' </summary>
  Protected Function GetGuidString(guid As System.Guid) As String
    ' Guid.ToString without a format gives the 36-character hyphenated "D" form, for example
    ' 00000000-0000-0000-0000-000000000000. The keys used in the info lookups share this form.
    Return guid.ToString
  End Function

  'private methods
  Private Function GetReadOnlyCollection(moduleInfoCollection As ModuleInfoCollection, includeDisabled As Boolean) As System.Collections.ObjectModel.ReadOnlyCollection(Of ModuleInfo)
    ' With includeDisabled the wrapper is built over the live collection, so later changes show
    ' through it.
    If includeDisabled Then
      Return New System.Collections.ObjectModel.ReadOnlyCollection(Of ModuleInfo)(moduleInfoCollection)
    Else
      ' Without includeDisabled the result is a snapshot of the enabled entries in collection
      ' order. For example, three loaded modules with the second one disabled give a two-item
      ' read-only list.
      Dim result As New List(Of ModuleInfo)
      Dim info As ModuleInfo

      For Each info In moduleInfoCollection
        If info.Enabled Then result.Add(info)
      Next
      Return result.AsReadOnly
    End If
  End Function

End Class
End Namespace
