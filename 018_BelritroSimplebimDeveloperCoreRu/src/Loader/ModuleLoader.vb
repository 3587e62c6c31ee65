Imports System.IO
Imports System.Reflection
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices

Namespace Loader
    ''' <summary>
    ''' Holds the loaded modules of each kind in separate collections keyed by the module Guid
    ''' string, and answers lookups by Guid.
    ''' </summary>
    Public Class ModuleLoader
        Private _Dravarex As ModuleInfoCollection
        Private _Dedravarex As ModuleInfoCollection
        Private _Layers As ModuleInfoCollection
        Private _Templates As ModuleInfoCollection
        Private _ModelViews As ModuleInfoCollection
        ''' <summary>
        ''' Creates a new instance of the ModuleLoader class.
        ''' </summary>
        ''' <remarks></remarks>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Sub New()
            ' The collections stay empty until Load runs. Load never clears them, so modules from
            ' an earlier call remain.
            _Dravarex = New ModuleInfoCollection()
            _Dedravarex = New ModuleInfoCollection()
            _Layers = New ModuleInfoCollection()
            _Templates = New ModuleInfoCollection()
            _ModelViews = New ModuleInfoCollection()
        End Sub

        ''' <summary>
        ''' Loads the modules found in the module directory.
        ''' </summary>
        ''' <param name="assemblyBlockList">List of items to exclude from the loading process.</param>
        ''' <param name="moduleBlockList">List of items to exclude from the loading process.</param>
        ''' <remarks></remarks>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Sub Load(assemblyBlockList As List(Of String), moduleBlockList As List(Of String))

            ' Nothing for both allow lists means no allow filtering, so only the block lists
            ' apply.
            Load(assemblyBlockList, moduleBlockList, Nothing, Nothing)

        End Sub
        ''' <summary>
        ''' Loads the modules found in the module directory.
        ''' </summary>
        ''' <param name="assemblyBlockList">List of items to exclude from the loading process.</param>
        ''' <param name="moduleBlockList">List of items to exclude from the loading process.</param>
        ''' <param name="assemblyAllowList">List of items to include in the loading process, or nothing to include all.</param>
        ''' <param name="moduleAllowList">List of items to include in the loading process, or nothing to include all.</param>
        ''' <remarks></remarks>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Sub Load(assemblyBlockList As List(Of String), moduleBlockList As List(Of String), assemblyAllowList As List(Of String), moduleAllowList As List(Of String))

            '*** TIMER
            Dim timerAssemblyLoad As Stopwatch
            Dim timerTypeLoad As Stopwatch
            Dim timerGeneric As Stopwatch
            timerAssemblyLoad = New Stopwatch()
            timerTypeLoad = New Stopwatch
            timerGeneric = New Stopwatch()
            timerAssemblyLoad.Start()

            '*** INITIALIZE
            Dim AssemblySearchPath As String
            Dim fileAssembly As System.IO.FileInfo
            Dim loadedAssembly As [Assembly] = Nothing
            Dim typeInAssembly As Type = Nothing
            Dim currentModule As ModuleInfo = Nothing
            Dim assemblyLoaded As Boolean
            Dim moduleLoaded As Boolean

            ' The module folder path comes from a resource format filled with the application
            ' directory.
            AssemblySearchPath = String.Format(ModuleLoaderResources.ModuleDirectoryPathFormat, My.Application.Info.DirectoryPath)
            Application.StartReportGroup(String.Format(ModuleLoaderResources.LoadAssembliesAndModulesFormat, AssemblySearchPath))
            Try
                Dim directory As New DirectoryInfo(AssemblySearchPath)

                ' If the directory is missing, nothing is loaded and no warning is written.
                If directory.Exists Then
                    ' GetFiles does not guarantee any order, so the order of modules in each
                    ' collection follows the file system.
                    For Each fileAssembly In directory.GetFiles("*.dll")

                        ' Assembly lists match the file name including its extension, for example
                        ' "Importer.dll". If the allow list is Nothing, every file passes.
                        If assemblyAllowList Is Nothing OrElse Stringify(assemblyAllowList, fileAssembly.Name) Then
                            ' The block list is checked after the allow list, so a name on both
                            ' lists is skipped. Block lists must not be Nothing, because Stringify
                            ' enumerates them. An exception thrown here escapes to the outer Catch
                            ' and stops loading of all remaining files.
                            If Stringify(assemblyBlockList, fileAssembly.Name) Then
                                Application.ReportInformation(String.Format(ModuleLoaderResources.SkipAssemblyBlockListFormat, fileAssembly.Name))
                            Else
                                ' Both flags are reset for each assembly so the Catch blocks below
                                ' report about the current file only.
                                assemblyLoaded = False
                                moduleLoaded = False
                                Try
                                    Try
                                        timerGeneric.Reset()
                                        timerGeneric.Start()
                                        Application.StartReportGroup(String.Format(ModuleLoaderResources.LoadModulesFromAssemblyFormat, fileAssembly.Name))
                                        ' The assembly is loaded from the file just scanned.
                                        loadedAssembly = [Assembly].LoadFrom(fileAssembly.FullName)
                                        assemblyLoaded = True
                                        Dim loadedAssemblyInfo As New ApplicationServices.AssemblyInfo(loadedAssembly)
                                        ' The version is rebuilt from its string form and stored
                                        ' with every module from this assembly.
                                        Dim assemblyVersion As New Version(loadedAssemblyInfo.Version.ToString())
                                        ' Only public types are examined. Each one gets its own
                                        ' Try, so one faulty type does not stop the others in the
                                        ' same assembly.
                                        For Each typeInAssembly In loadedAssembly.GetExportedTypes()
                                            Try
                                                ' This is reset for each type so a failure is
                                                ' reported under the type name unless a module
                                                ' object was already built.
                                                moduleLoaded = False
                                                ' Interfaces and structures are skipped. The module
                                                ' allow and block lists match the type's FullName,
                                                ' for example "Ns.Importer", compared ordinally and
                                                ' ignoring case.
                                                If typeInAssembly.IsClass AndAlso (moduleAllowList Is Nothing OrElse Stringify(moduleAllowList, typeInAssembly.FullName)) Then
                                                    If Stringify(moduleBlockList, typeInAssembly.FullName) Then
                                                        Application.ReportInformation(String.Format(ModuleLoaderResources.SkipModuleBlockListFormat, typeInAssembly.FullName))
                                                    Else
                                                        ' The interface is matched by its full name, not by
                                                        ' type identity. The checks are separate Ifs, so a
                                                        ' class implementing several module interfaces is
                                                        ' instantiated once per interface and registered in
                                                        ' each matching collection, each time with its own
                                                        ' instance.
                                                        If typeInAssembly.GetInterface("Belritro.Simplebim.Developer.Core.Runtime.Exchange.ICubifierModule") IsNot Nothing Then
                                                            timerTypeLoad.Reset()
                                                            timerTypeLoad.Start()
                                                            ' Activator.CreateInstance needs a public
                                                            ' parameterless constructor. Otherwise it throws,
                                                            ' and the per-type Catch reports the failure while
                                                            ' the remaining types carry on.
                                                            currentModule = New ModuleInfo(CType(Activator.CreateInstance(typeInAssembly), IModule), fileAssembly.Name, assemblyVersion)
                                                            ' This is set before Add, so if Add or the report
                                                            ' throws, the Catch names the module rather than the
                                                            ' bare type.
                                                            moduleLoaded = True
                                                            _Dravarex.Add(currentModule)
                                                            timerTypeLoad.Stop()
                                                            Application.ReportInformation(String.Format(ModuleLoaderResources.LoadCubifierFormat, currentModule.Name, timerTypeLoad.ToString()))
                                                        End If
                                                        If typeInAssembly.GetInterface("Belritro.Simplebim.Developer.Core.Runtime.Exchange.IDecubifierModule") IsNot Nothing Then
                                                            timerTypeLoad.Reset()
                                                            timerTypeLoad.Start()
                                                            currentModule = New ModuleInfo(CType(Activator.CreateInstance(typeInAssembly), IModule), fileAssembly.Name, assemblyVersion)
                                                            moduleLoaded = True
                                                            _Dedravarex.Add(currentModule)
                                                            timerTypeLoad.Stop()
                                                            Application.ReportInformation(String.Format(ModuleLoaderResources.LoadDecubifierFormat, currentModule.Name, timerTypeLoad.ToString()))
                                                        End If
                                                        If typeInAssembly.GetInterface(KnownModules.ILayerModule) IsNot Nothing Then
                                                            timerTypeLoad.Reset()
                                                            timerTypeLoad.Start()
                                                            currentModule = New ModuleInfo(CType(Activator.CreateInstance(typeInAssembly), IModule), fileAssembly.Name, assemblyVersion)
                                                            moduleLoaded = True
                                                            _Layers.Add(currentModule)
                                                            timerTypeLoad.Stop()
                                                            Application.ReportInformation(String.Format(ModuleLoaderResources.LoadLayerFormat, currentModule.Name, timerTypeLoad.ToString()))
                                                        End If
                                                        If typeInAssembly.GetInterface(KnownModules.ITemplateModule) IsNot Nothing Then
                                                            timerTypeLoad.Reset()
                                                            timerTypeLoad.Start()
                                                            currentModule = New ModuleInfo(CType(Activator.CreateInstance(typeInAssembly), IModule), fileAssembly.Name, assemblyVersion)
                                                            moduleLoaded = True
                                                            _Templates.Add(currentModule)
                                                            timerTypeLoad.Stop()
                                                            Application.ReportInformation(String.Format(ModuleLoaderResources.LoadTemplateFormat, currentModule.Name, timerTypeLoad.ToString()))
                                                        End If
                                                        If typeInAssembly.GetInterface("Belritro.Simplebim.Developer.Core.Runtime.IModelViewModule") IsNot Nothing Then
                                                            timerTypeLoad.Reset()
                                                            timerTypeLoad.Start()
                                                            Dim mv As IModelViewModule = CType(Activator.CreateInstance(typeInAssembly), IModelViewModule)
                                                            currentModule = New ModuleInfo(mv, fileAssembly.Name, assemblyVersion)
                                                            moduleLoaded = True
                                                            _ModelViews.Add(currentModule)
                                                            ' The ModelView of this instance is disposed once it
                                                            ' has been registered. If Dispose throws, the module
                                                            ' stays in _ModelViews and the Catch reports it by
                                                            ' module name.
                                                            mv.ModelView.Dispose()
                                                            timerTypeLoad.Stop()
                                                            Application.ReportInformation(String.Format(ModuleLoaderResources.LoadModelViewFormat, currentModule.Name, timerTypeLoad.ToString()))
                                                        End If
                                                        ' This runs for every class that passes the allow
                                                        ' and block lists, whether or not a built-in kind
                                                        ' matched. moduleLoaded is passed ByRef, so an
                                                        ' override can set it and change which warning the
                                                        ' Catch writes.
                                                        LoadExtensions(typeInAssembly, timerTypeLoad, fileAssembly.Name, assemblyVersion, moduleLoaded)
                                                    End If
                                                End If
                                            Catch ex As Exception
                                                ' The message names the built module when one
                                                ' exists, and otherwise the type that failed.
                                                If moduleLoaded Then
                                                    Application.ReportWarning(String.Format(ModuleLoaderResources.FailedToLoadModuleFormat, currentModule.Name), ex)
                                                Else
                                                    Application.ReportWarning(String.Format(ModuleLoaderResources.FailedToLoadTypeFormat, typeInAssembly.Name), ex)
                                                End If
                                            End Try

                                        Next

                                    Catch ex As BadImageFormatException
                                    Catch ex As FileLoadException
                                        Application.ReportWarning(ModuleLoaderResources.AssemblyLoadFailurePrefix & fileAssembly.Name)
                                    Catch ex As Exception
                                        ' assemblyLoaded separates a failed Assembly.Load from a
                                        ' failure after loading, such as in GetExportedTypes or
                                        ' while reading the version.
                                        If Not assemblyLoaded Then
                                            Application.ReportWarning(String.Format(ModuleLoaderResources.UnrecognizedAssemblyFormat, fileAssembly.Name), ex)
                                        Else
                                            Application.ReportWarning(String.Format(ModuleLoaderResources.AssemblyLoadUnexpectedErrorFormat, fileAssembly.Name), ex)
                                        End If
                                    End Try
                                Finally
                                    ' Runs for every assembly that was not skipped. It stops the
                                    ' per-assembly timer and closes the report group opened inside
                                    ' the inner Try.
                                    timerGeneric.Stop()
                                    Application.ReportInformation(String.Format(ModuleLoaderResources.LoadTimeFormat, timerGeneric.ToString()))
                                    Application.EndReportGroup()
                                End Try
                            End If
                        End If
                    Next

                End If
            Catch ex As Exception
                ' Any exception that reaches here ends the scan. Modules added before it stay
                ' registered.
                Application.ReportError(ModuleLoaderResources.ModuleLoaderError, ex)
            Finally
                ' The total time and the closing of the outer report group happen even when the
                ' directory is missing or the scan failed.
                timerAssemblyLoad.Stop()
                Application.ReportInformation(String.Format(ModuleLoaderResources.LoadAssembliesAndModulesTotalTimeFormat, timerAssemblyLoad.ToString()))
                Application.EndReportGroup()
            End Try
        End Sub

        'change this in class/ heredable only
        <MethodImpl(MethodImplOptions.NoInlining)>
        Protected Overridable Sub LoadExtensions(type As Type, moduleLoadTimer As Stopwatch, fileName As String, assemblyVersion As Version, ByRef moduleLoaded As Boolean)
        End Sub

        '*** CUBIFIER_INFO
        ''' <summary>
        ''' a readonly collection of all installed cubifierinfo modules
        ''' </summary>
        ''' <param name="includeDisabled">if true, disabled modules will be contained in the returned collection as well; if not, disabled modules will be excluded</param>
        ''' <value>a collection of available modules</value>
        ''' <remarks>use this for enumeration purposes. for a single item, see GetCubifierInfo() or CubifierExists()</remarks>
        Public ReadOnly Property CubifierInfoCollection(Optional includeDisabled As Boolean = False) As ReadOnlyCollection(Of ModuleInfo)
            Get
                Return FetchSelection(_Dravarex, includeDisabled)
            End Get
        End Property
        ''' <summary>
        ''' fetch the specified cubifier module
        ''' </summary>
        ''' <param name="guid">the cubifier modules uniqueid as specified in the implementation</param>
        ''' <returns>moduleinfo for the specified cubifier or nothing if it doesn-t exist</returns>
        ''' <remarks></remarks>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetCubifierInfo(guid As Guid) As ModuleInfo
            If CubifierExists(guid) Then
                ' The key is the Guid's default string form, 36 lowercase characters in 8-4-4-4-12
                ' groups. This is the same value GetGuidString returns.
                Return _Dravarex(guid.ToString)
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' check if a cubifier exists
        ''' </summary>
        ''' <param name="guid">the cubifier modules uniqueid as specified in the implementation</param>
        ''' <value>true if an enabled cubifier exists</value>
        ''' <remarks></remarks>
        Public ReadOnly Property CubifierExists(guid As Guid) As Boolean
            <MethodImpl(MethodImplOptions.NoInlining)> Get
                ' Unlike the other Exists properties, this returns True only for an enabled
                ' cubifier. As a result, GetCubifierInfo and GetCubifier return Nothing for a
                ' disabled one.
                If _Dravarex.Contains(guid.ToString) Then
                    Return _Dravarex(guid.ToString).Enabled
                Else
                    Return False
                End If
            End Get
        End Property
        ''' <summary>
        ''' fetch an instance of the specified cubifier module
        ''' </summary>
        ''' <param name="guid">the cubifier modules uniqueid as specified in the implementation</param>
        ''' <returns>the cubifier module or nothing if no enabled cubifier exists</returns>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetCubifier(guid As Guid) As ICubifierModule
            Dim cubifierInfo As ModuleInfo
            If CubifierExists(guid) Then
                cubifierInfo = _Dravarex(GetGuidString(guid))
                Return CType(cubifierInfo.GetInstance, ICubifierModule)
            Else
                Return Nothing
            End If
        End Function

        '*** DECUBIFIER_INFO
        ''' <summary>
        ''' a readonly collection of all installed decubifierinfo modules
        ''' </summary>
        ''' <param name="includeDisabled">if true, disabled modules will be contained in the returned collection as well; if not, disabled modules will be excluded</param>
        ''' <value>a collection of available modules</value>
        ''' <remarks>use this for enumeration purposes. for a single item, see GetDecubifierInfo() or DecubifierExists()</remarks>
        Public ReadOnly Property DecubifierInfoCollection(Optional includeDisabled As Boolean = False) As ReadOnlyCollection(Of ModuleInfo)
            Get
                Return FetchSelection(_Dedravarex, includeDisabled)
            End Get
        End Property
        ''' <summary>
        ''' fetch the specified decubifierinfo module
        ''' </summary>
        ''' <param name="guid">the decubifierinfo modules uniqueid as specified in the implementation</param>
        ''' <returns>moduleinfo for the specified decubifierinfo or nothing if it doesn-t exist</returns>
        ''' <remarks></remarks>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetDecubifierInfo(guid As Guid) As ModuleInfo
            If DecubifierExists(guid) Then
                Return _Dedravarex(guid.ToString)
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' check if a decubifierinfo exists
        ''' </summary>
        ''' <param name="guid">the decubifierinfo modules uniqueid as specified in the implementation</param>
        ''' <value>true if the decubifierinfo exists</value>
        ''' <remarks></remarks>
        Public ReadOnly Property DecubifierExists(guid As Guid) As Boolean
            <MethodImpl(MethodImplOptions.NoInlining)> Get
                ' This tests presence only, so disabled dedravarex count as existing and are
                ' returned by GetDecubifierInfo and GetDecubifier.
                Return _Dedravarex.Contains(guid.ToString)
            End Get
        End Property
        ''' <summary>
        ''' fetch an instance of the specified decubifier module
        ''' </summary>
        ''' <param name="guid">the decubifier modules uniqueid as specified in the implementation</param>
        ''' <returns>the decubifier module or nothing if it doesn-t exist</returns>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetDecubifier(guid As Guid) As IDecubifierModule
            If DecubifierExists(guid) Then
                Return CType(_Dedravarex(GetGuidString(guid)).GetInstance, IDecubifierModule)
            Else
                Return Nothing
            End If
        End Function


        '*** LAYER_INFO
        ''' <summary>
        ''' a readonly collection of all installed layerinfo modules
        ''' </summary>
        ''' <param name="includeDisabled">if true, disabled modules will be contained in the returned collection as well; if not, disabled modules will be excluded</param>
        ''' <value>a collection of available modules</value>
        ''' <remarks>use this for enumeration purposes. for a single item, see GetLayerInfo() or LayerExists()</remarks>
        Public ReadOnly Property LayerInfoCollection(Optional includeDisabled As Boolean = False) As ReadOnlyCollection(Of ModuleInfo)
            Get
                Return FetchSelection(_Layers, includeDisabled)
            End Get
        End Property
        ''' <summary>
        ''' fetch the specified layerinfo module
        ''' </summary>
        ''' <param name="guid">the layerinfo modules uniqueid as specified in the implementation</param>
        ''' <returns>moduleinfo for the specified layerinfo or nothing if it doesn-t exist</returns>
        ''' <remarks></remarks>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetLayerInfo(guid As Guid) As ModuleInfo
            If LayerExists(guid) Then
                Return _Layers(guid.ToString)
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' check if a layerinfo exists
        ''' </summary>
        ''' <param name="guid">the layerinfo modules uniqueid as specified in the implementation</param>
        ''' <value>true if the layerinfo exists</value>
        ''' <remarks></remarks>
        Public ReadOnly Property LayerExists(guid As Guid) As Boolean
            <MethodImpl(MethodImplOptions.NoInlining)> Get
                ' This tests presence only, so disabled layers are also returned by GetLayerInfo
                ' and GetLayer.
                Return _Layers.Contains(guid.ToString)
            End Get
        End Property
        ''' <summary>
        ''' fetch an instance of the specified layer module
        ''' </summary>
        ''' <param name="guid">the layer modules uniqueid as specified in the implementation</param>
        ''' <returns>the layer module or nothing if it doesn-t exist</returns>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetLayer(guid As Guid) As ILayerModule
            If LayerExists(guid) Then
                Return CType(_Layers(GetGuidString(guid)).GetInstance, ILayerModule)
            Else
                Return Nothing
            End If
        End Function


        '*** TEMPLATE_INFO
        ''' <summary>
        ''' a readonly collection of all installed templateinfo modules
        ''' </summary>
        ''' <param name="includeDisabled">if true, disabled modules will be contained in the returned collection as well; if not, disabled modules will be excluded</param>
        ''' <value>a collection of available modules</value>
        ''' <remarks>use this for enumeration purposes. for a single item, see GetTemplateInfo() or TemplateExists()</remarks>
        Public ReadOnly Property TemplateInfoCollection(Optional includeDisabled As Boolean = False) As ReadOnlyCollection(Of ModuleInfo)
            Get
                Return FetchSelection(_Templates, includeDisabled)
            End Get
        End Property
        ''' <summary>
        ''' fetch the specified templateinfo module
        ''' </summary>
        ''' <param name="guid">the templateinfo modules uniqueid as specified in the implementation</param>
        ''' <returns>moduleinfo for the specified templateinfo or nothing if it doesn-t exist</returns>
        ''' <remarks></remarks>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetTemplateInfo(guid As Guid) As ModuleInfo
            If TemplateExists(guid) Then
                Return _Templates(guid.ToString)
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' check if a templateinfo exists
        ''' </summary>
        ''' <param name="guid">the templateinfo modules uniqueid as specified in the implementation</param>
        ''' <value>true if the templateinfo exists</value>
        ''' <remarks></remarks>
        Public ReadOnly Property TemplateExists(guid As Guid) As Boolean
            <MethodImpl(MethodImplOptions.NoInlining)> Get
                ' This tests presence only, so disabled templates are also returned by
                ' GetTemplateInfo and GetTemplate.
                Return _Templates.Contains(guid.ToString)
            End Get
        End Property
        ''' <summary>
        ''' fetch an instance of the specified template module
        ''' </summary>
        ''' <param name="guid">the template modules uniqueid as specified in the implementation</param>
        ''' <returns>the template module or nothing if it doesn-t exist</returns>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetTemplate(guid As Guid) As ITemplateModule
            If TemplateExists(guid) Then
                Dim cc As ModuleInfo = _Templates(GetGuidString(guid))
                Return CType(cc.GetInstance, ITemplateModule)
            Else
                Return Nothing
            End If
        End Function


        '*** MODELVIEW_INFO
        ''' <summary>
        ''' a readonly collection of all installed modelviewinfo modules
        ''' </summary>
        ''' <param name="includeDisabled">if true, disabled modules will be contained in the returned collection as well; if not, disabled modules will be excluded</param>
        ''' <value>a collection of available modules</value>
        ''' <remarks>use this for enumeration purposes. for a single item, see GetModelViewInfo() or ModelViewExists()</remarks>
        Public ReadOnly Property ModelViewInfoCollection(Optional includeDisabled As Boolean = False) As ReadOnlyCollection(Of ModuleInfo)
            Get
                Return FetchSelection(_ModelViews, includeDisabled)
            End Get
        End Property
        ''' <summary>
        ''' fetch the specified modelview module
        ''' </summary>
        ''' <param name="guid">the modelview modules uniqueid as specified in the implementation</param>
        ''' <returns>moduleinfo for the specified modelview or nothing if it doesn-t exist</returns>
        ''' <remarks></remarks>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetModelViewInfo(guid As Guid) As ModuleInfo
            If ModelViewExists(guid) Then
                Return _ModelViews(guid.ToString)
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' check if a modelview exists
        ''' </summary>
        ''' <param name="guid">the modelview modules uniqueid as specified in the implementation</param>
        ''' <value>true if the modelview exists</value>
        ''' <remarks></remarks>
        Public ReadOnly Property ModelViewExists(guid As Guid) As Boolean
            <MethodImpl(MethodImplOptions.NoInlining)> Get
                ' This tests presence only, so disabled model views are also returned by
                ' GetModelViewInfo and GetModelView.
                Return _ModelViews.Contains(guid.ToString)
            End Get
        End Property


        ''' <summary>
        ''' fetch an instance of the specified modelview module
        ''' </summary>
        ''' <param name="typeGuid">the modelview modules uniqueid as specified in the implementation</param>
        ''' <returns>the modelview module or nothing if it doesn-t exist</returns>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetModelView(typeGuid As Guid) As IModelViewModule
            If ModelViewExists(typeGuid) Then
                Return CType(_ModelViews(GetGuidString(typeGuid)).GetInstance, IModelViewModule)
            Else
                Return Nothing
            End If
        End Function

        '*** Support Functions
        <MethodImpl(MethodImplOptions.NoInlining)>
        Protected Function GetGuidString(guid As Guid) As String
            ' Returns the same default Guid format used by the direct guid.ToString lookups, so
            ' both ways of looking up find the same entries.
            Return guid.ToString()
        End Function

        ''' <summary>
        ''' Returns every module of a kind, or only the enabled ones. An empty collection gives an
        ''' empty result.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Shared Function FetchSelection(col As ModuleInfoCollection, includeDisabled As Boolean) As ReadOnlyCollection(Of ModuleInfo)
            If includeDisabled Then
                ' ReadOnlyCollection wraps the live collection, so a later Load shows through it.
                ' The filtered branch below returns a snapshot instead. The cast requires
                ' ModuleInfoCollection to implement IList(Of ModuleInfo).
                Return New ReadOnlyCollection(Of ModuleInfo)(CType(col, IList(Of ModuleInfo)))
            Else
                Dim aListt As New List(Of ModuleInfo)
                For Each oModule As ModuleInfo In col
                    If oModule.Enabled Then aListt.Add(oModule)
                Next
                Return aListt.AsReadOnly()
            End If
        End Function

        ''' <summary>
        ''' Returns True if any item equals search ordinally, ignoring case; "IMPORTER.DLL" matches
        ''' "importer.dll". An empty list gives False. A Nothing list or a Nothing item throws.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Shared Function Stringify(aList As IEnumerable(Of String), search As String) As Boolean
            For Each item As String In aList
                If item.Equals(search, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
            Return False
        End Function
    End Class
End Namespace
