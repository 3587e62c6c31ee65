Imports System.Runtime.InteropServices
Imports System.Security

Partial Public Module GeometryKernel

#Region "IFCEngine API Declaration"

    '''' <summary>
    '''' Creates a SdaiModel object in-memory
    '''' </summary>
    '''' <param name="repository">Discarded argument</param>
    '''' <param name="fileName">Character array containing the file path</param>
    '''' <param name="schemaName">Character array containing discarded arguments</param>
    '''' <returns>Returns index of created SdaiModel</returns>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Friend Function sdaiCreateModelBNUnicode(ByVal repository As Long, ByVal fileName As Long, ByVal schemaName As Long) As Long

    End Function

    '''' <summary>
    '''' Closes a SdaiModel object, releasing the memory
    '''' </summary>
    '''' <param name="model">SdaiModel pointer</param>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Friend Sub sdaiCloseModel(ByVal model As Long)

    End Sub

    ''' <summary>
    ''' Closes a model, releasing the memory
    ''' </summary>
    ''' <param name="model">SdaiModel pointer</param>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function CloseModel(ByVal model As Long) As Long

    End Function

    '''' <summary>
    '''' Opens IFC model (SdaiModel object) and returns created repository (SdaiRepository object).
    '''' </summary>
    '''' <param name="fileName">File name of IFC exchange file.</param>
    '''' <returns>Returns SdaiRepository pointer</returns>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Friend Function OpenModel(ByVal fileName As Long) As Long

    End Function

    '''' <summary>
    '''' Opens IFC model (SdaiModel object) and returns created repository (SdaiRepository object).
    '''' </summary>
    '''' <param name="fileName">File name of IFC exchange file.</param>
    '''' <returns>Returns SdaiRepository pointer</returns>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Friend Function OpenModel(ByVal fileName As IntPtr) As Long

    End Function

    '''' <summary>
    '''' Exports IFC model to Ifc*.ifc or Ifc*.xml file.
    '''' </summary>
    '''' <param name="fileName">
    '''' Security level is zero.
    '''' NULL is for Ifc*.ifc
    '''' Empty string is for Ifc*.xml
    '''' </param>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function SaveModel(ByVal model As Long, ByVal fileName As Long) As Long

    End Function

    '''' <summary>
    '''' Saves only one repository (SdaiRepository object) that is a sub-tree from root to owl-instance given as the second option (other than IFC model).
    '''' A repository rooted at owl-instance is xml-serialized and saved to save.xml file.
    '''' </summary>
    '''' <param name="owlInstance">owl-instance that roots repository to save</param>
    '''' <param name="fileName">Security level is zero.</param>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function SaveInstanceTree(ByVal owlInstance As Long, ByVal fileName As Long) As Long

    End Function

    '''' <summary>
    '''' Sets the cur_format and store_format variables of the SdaiModel instance.
    '''' </summary>
    '''' <param name="model">SdaiModel index</param>
    '''' <param name="currentFormat">cur_format SdaiModel variable (Cf***)</param>
    '''' <param name="storeFormat">Store_format SdaiModel variable (Sf***)</param>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Friend Function SetFormat(ByVal model As Long, ByVal currentFormat As Long, ByVal storeFormat As Long) As Long

    End Function

    ''' <summary>
    ''' Gets the cur_format and store_format variables of the SdaiModel instance.
    ''' </summary>
    ''' <param name="model">SdaiModel index</param>
    ''' <param name="mask">Mask of the format variables to get.</param>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function GetFormat(ByVal model As Long, ByVal mask As Long) As Long

    End Function

    '''' <summary>
    '''' Returns the owner model (SdaiModel) of the owl-instance.
    '''' </summary>
    '''' <param name="owlInstance">owl-instance</param>
    '''' <param name="model">out param, SdaiModel object</param>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Friend Sub owlGetModel(ByVal owlInstance As Long, ByRef model As Long)

    End Sub

    '''' <summary>
    '''' Returns the owl-instance given with the SDAI-model and non-negative instance number.
    '''' </summary>
    '''' <param name="model">SdaiModel object</param>
    '''' <param name="instanceNumber">Instance Number</param>
    '''' <param name="owlInstance">out param, owl-instance</param>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Friend Sub owlGetInstance(ByVal model As Long, ByVal instanceNumber As Long, ByRef owlInstance As Long)

    End Sub

    '''' <summary>
    '''' Removes specified instance (RDF resource) of inheritance hierarchy.
    '''' </summary>
    '''' <param name="owlInstance">owl-instance (RDF resource in inheritance hierarchy, see "IFCtoOWL-Mapping-Rules.doc" document)</param>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Friend Function RemoveInstance(ByVal owlInstance As Long) As Long

    End Function

    '''' <summary>
    '''' Removes specified instance (RDF resource) of inheritance hierarchy with all it's sub-trees.
    '''' </summary>
    '''' <param name="owlInstance">owl-instance (RDF resource in inheritance hierarchy, see "IFCtoOWL-Mapping-Rules.doc" document)</param>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function RemoveInstanceRecursively(ByVal owlInstance As Long) As Long

    End Function

    '''' <summary>
    '''' Removes all the instances of the inheritance hierarchy of given model.
    '''' </summary>
    '''' <param name="model">SdaiModel object</param>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Friend Function RemoveInstances(ByVal model As Long) As Long

    End Function

    '''' <summary>
    '''' Extends RDF resource state, which is passed as the second option, with the instances of inheritance hierarchy.
    '''' A state here means the set containing RDF resource and sub-tree that roots at this resource as its sub-set.
    '''' </summary>
    '''' <param name="rootState">in-condition: root of the state before extending with classes of inheritance hierarchy
    '''' out-condition: root of the extended state</param>
    '''' <param name="rdfResource">RDF resource</param>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Friend Sub AddState(ByVal rootState As Long, ByVal rdfResource As Long)

    End Sub


    '''' <summary>
    '''' Gets RDF class by its name defined in inheritance hierarchy.
    '''' </summary>
    '''' <param name="model">SdaiModel object</param>
    '''' <param name="owlClassName">Name of RDF Class</param>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function GetClassByName(ByVal model As Long, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef owlClassName As String) As Long

    End Function

    '''' <summary>
    '''' Gets RDF property by its name defined in inheritance hierarchy.
    '''' </summary>
    '''' <param name="model">SdaiModel object</param>
    '''' <param name="rdfPropertyName">Name of RDF Property</param>
    '''' <returns>Returns the index of the owl-instance, if successful; otherwise, it returns 0 (zero).</returns>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function GetPropertyByName(ByVal model As Long, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef rdfPropertyName As String) As Long

    End Function

    '''' <summary>
    '''' Gets RDF property by its name defined in inheritance hierarchy.
    '''' </summary>
    '''' <param name="model">SdaiModel object</param>
    '''' <param name="rdfPropertyName">Name of RDF Property</param>
    '''' <returns>Returns the index of the owl-instance, if successful; otherwise, it returns 0 (zero).</returns>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function GetPropertyByName(ByVal model As Long, ByVal rdfPropertyName As Long) As Long

    End Function

    '''' <summary>
    '''' Gets RDF class by its name defined in inheritance hierarchy.
    '''' </summary>
    '''' <param name="model">SdaiModel object</param>
    '''' <param name="owlClassName">Name of RDF Class</param>
    '''' <returns>Returns the index of the owl-instance, if successful; otherwise, it returns 0 (zero).</returns>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function GetClassByName(ByVal model As Long, ByVal owlClassName As Long) As Long

    End Function

    ''' <summary>
    ''' Returns value(s) of specified instance property of ObjectProperty type.
    ''' </summary>
    ''' <param name="owlInstance">Index of RDF resource</param>
    ''' <param name="rdfProperty">Index of RDF property</param>
    ''' <param name="value">multi-value buffer containing the instance value(s) of the specified RDF property</param>
    ''' <param name="card">cardinality of the value buffer</param>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function GetObjectProperty(ByVal owlInstance As Long, ByVal rdfProperty As Long, ByRef value As IntPtr, ByRef card As Long) As Long
    End Function

    ''' <summary>
    ''' Returns value(s) of specified instance property of Datatype Property.
    ''' </summary>
    ''' <param name="owlInstance">Index of RDF resource</param>
    ''' <param name="rdfProperty">Index of RDF property</param>
    ''' <param name="value">multi-value buffer containing the instance value(s) of the specified RDF property</param>
    ''' <param name="card">cardinality of the value buffer</param>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function GetDatatypeProperty(ByVal owlInstance As Long, ByVal rdfProperty As Long, ByRef value As IntPtr, ByRef card As Long) As Long
    End Function

    '''' <summary>
    '''' Creates owl-instance in the given cursor with the RDF class.
    '''' </summary>
    '''' <param name="owlClass">RDF class</param>
    '''' <param name="owlInstanceName">name of owl-instance</param>
    '''' <returns>Returns the index of the owl-instance, if successful; otherwise, it returns 0 (zero).</returns>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function CreateInstance(ByVal owlClass As Long, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef owlInstanceName As String) As Long
    End Function

    '''' <summary>
    '''' Returns the RDF Class of the owl-instance.
    '''' </summary>
    '''' <param name="owlInstance">owl-instance</param>
    '''' <returns>Returns the index of the owl-instance, if successful; otherwise, it returns 0 (zero).</returns>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function GetInstanceClass(ByVal owlInstance As Long) As Long

    End Function

    '''' <summary>
    '''' Sets the data-type property value (examples: string, double, boolean,..) of owl-instance with the given array of property values and their cardinality. 
    '''' </summary>
    '''' <param name="owlInstance">owl-instance</param>
    '''' <param name="rdfProperty">index of RDF property</param>
    '''' <param name="value">array of data-type property values</param>
    '''' <returns>Returns non-zero value if successful; otherwise, it returns 0 (zero).</returns>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function SetDataTypeProperty(ByVal owlInstance As Long, ByVal rdfProperty As Long, <MarshalAs(UnmanagedType.LPArray, sizeparamindex:=1)> ByVal value() As Double, ByVal card As Long) As Long

    End Function

    '''' <summary>
    '''' Sets the data-type property value (examples: string, double, boolean,..) of owl-instance with the given array of property values and their cardinality. 
    '''' </summary>
    '''' <param name="owlInstance">owl-instance</param>
    '''' <param name="rdfProperty">index of RDF property</param>
    '''' <param name="value">array of data-type property values</param>
    '''' <returns>Returns non-zero value if successful; otherwise, it returns 0 (zero).</returns>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function SetDataTypeProperty(ByVal owlInstance As Long, ByVal rdfProperty As Long, <MarshalAs(UnmanagedType.LPArray, sizeparamindex:=1)> ByVal value() As Long, ByVal card As Long) As Long
    End Function

    '''' <summary>
    '''' Sets the data-type property value (examples: string, double, boolean,..) of owl-instance with the given array of property values and their cardinality. 
    '''' </summary>
    '''' <param name="owlInstance">owl-instance</param>
    '''' <param name="rdfProperty">index of RDF property</param>
    '''' <param name="value">array of data-type property values</param>
    '''' <returns>Returns non-zero value if successful; otherwise, it returns 0 (zero).</returns>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function SetDataTypeProperty(ByVal owlInstance As Long, ByVal rdfProperty As Long, ByVal value As Double, ByVal card As Long) As Long

    End Function

    '''' <summary>
    '''' Sets the data-type property value (examples: string, double, boolean,..) of owl-instance with the given array of property values and their cardinality. 
    '''' </summary>
    '''' <param name="owlInstance">owl-instance</param>
    '''' <param name="rdfProperty">index of RDF property</param>
    '''' <param name="value">array of data-type property values</param>
    '''' <returns>Returns non-zero value if successful; otherwise, it returns 0 (zero).</returns>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function SetDataTypeProperty(ByVal owlInstance As Long, ByVal rdfProperty As Long, ByVal value As Long, ByVal card As Long) As Long

    End Function

    ''' <summary>
    ''' StdCall fixes how the engine must invoke this delegate; a mismatched convention corrupts the
    ''' stack on x86. The marshaler turns the delegate into a function pointer that is valid only
    ''' while the delegate object is alive. A delegate created inline for OpenModelS or ImportModelS
    ''' is kept alive only for that call, so if the engine can call back after returning, hold the
    ''' delegate in a field until it no longer can. SuppressUnmanagedCodeSecurity skips the security
    ''' stack walk on each transition through it.
    ''' </summary>
    <SuppressUnmanagedCodeSecurity()>
    <UnmanagedFunctionPointer(CallingConvention.StdCall)>
    Friend Delegate Function ReadCallback(ByVal value As IntPtr) As Long

    ''' <summary>
    ''' The same lifetime rule applies when this delegate is handed to SaveModelS or
    ''' SaveInstanceTreeS. value is a native address and not a managed buffer, so read it through
    ''' Marshal methods, using size as the length the engine passes.
    ''' </summary>
    <SuppressUnmanagedCodeSecurity()>
    <UnmanagedFunctionPointer(CallingConvention.StdCall)>
    Friend Delegate Sub WriteCallback(ByVal value As IntPtr, ByVal size As Long)
#End Region

    ''' <summary>
    ''' card is a separate argument and nothing here checks it against value.Length. Keep card no
    ''' larger than the array, because the pinned array is all the engine is given to read.
    ''' </summary>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function SetObjectTypeProperty(ByVal owlInstance As Long, ByVal rdfProperty As Long, <MarshalAs(UnmanagedType.LPArray, sizeparamindex:=1)> ByVal value() As Long, ByVal card As Long) As Long

    End Function

    ''' <summary>
    ''' Double and Long elements are both 8 bytes, so picking the wrong overload reinterprets the
    ''' bits instead of converting the values: 1.0 sent as a Double is not the integer 1.
    ''' </summary>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function SetObjectTypeProperty(ByVal owlInstance As Long, ByVal rdfProperty As Long, <MarshalAs(UnmanagedType.LPArray, sizeparamindex:=1)> ByVal value() As Double, ByVal card As Long) As Long

    End Function

    '' <summary>
    '' Redirects data operation to user defined functions.
    '' </summary>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Friend Function OpenModelS(<MarshalAs(UnmanagedType.FunctionPtr)> ByVal callback As ReadCallback) As Long

    End Function

    '' <summary>
    '' Redirects data operation to user defined functions.
    '' </summary>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Friend Function ImportModelS(ByVal model As Long, <MarshalAs(UnmanagedType.FunctionPtr)> ByVal callback As ReadCallback) As Long

    End Function

    '' <summary>
    '' Redirects data operation to user defined functions.
    '' </summary>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Friend Function SaveModelS(ByVal model As Long, <MarshalAs(UnmanagedType.FunctionPtr)> ByVal callback As WriteCallback, ByVal size As Long) As Long

    End Function

    '' <summary>
    '' Redirects data operation to user defined functions.
    '' </summary>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Friend Function SaveInstanceTreeS(ByVal owlInstance As Long, <MarshalAs(UnmanagedType.FunctionPtr)> ByVal callback As WriteCallback, ByVal size As Long) As Long

    End Function

    '''' <summary>
    '''' Makes derived owl-instances of given owl-instance.
    '''' </summary>
    '''' <param name="owlInstance">The method makes derived owl-instances of this owl-instance.</param>
    '''' <returns>Index of created SdaiIterator instance</returns>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function GetInstancesByIterator(ByVal model As Long, ByVal owlInstance As Long) As Long

    End Function


    ''' <summary>
    ''' Declared Friend, unlike the Public GetInstancesByIterator, so code outside this assembly
    ''' cannot call it.
    ''' </summary>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Friend Function GetInstanceInverseReferencesByIterator(ByVal model As Long, ByVal owlInstance As Long) As Long

    End Function

    '''' <summary>
    '''' Reads IFC model in STEP format converting it to SdaiModel instance.
    '''' </summary>
    '''' <param name="fileName">File name of IFC exchange file</param>
    '''' <returns>Returns SdaiModel index</returns>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Unicode, ExactSpelling:=True, SetLastError:=True)> Friend Function OpenModelW(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef fileName As String) As Long

    End Function

    '''' <summary>
    '''' Returns the SdaiMappingItem wrapped in SdaiItemType object.
    '''' </summary>
    '''' <param name="itemType">SdaiItemType instance.</param>
    '''' <param name="transformationOperator">The index of Cartesian Transformation Operator</param>
    '''' <param name="mappedItem">out param, SdaiMappingItem</param>
    '''' <param name="transformationMatrix">The transformation matrix</param>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Friend Sub owlGetMappedItem(ByVal itemType As Long, ByVal transformationOperator As Long, ByRef mappedItem As Long, <MarshalAs(UnmanagedType.LPArray, sizeparamindex:=1)> ByVal transformationMatrix() As Double)

    End Sub

    '''' <summary>
    '''' Calculates geometry of given owl-instance and sets the values (IfcVolumeMeasure in square meter) to ifcQuantity buffer.
    '''' </summary>
    '''' <param name="owlInstance">owl-instance</param>
    '''' <param name=" ifcQuantity"> Cubic length of the object</param>
    '''' <param name="unitDefinitions">Unit Definitions  </param>
    <DllImportAttribute("IFCEngine.dll", EntryPoint:="GetVolume", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Friend Function GetVolume(ByVal owlInstance As Long, <MarshalAs(UnmanagedType.LPArray, sizeparamindex:=1)> ByVal ifcQuantity() As Double, <MarshalAs(UnmanagedType.LPArray, sizeparamindex:=1)> ByVal unitDefinitions() As Long) As Double

    End Function

    '''' <summary>
    '''' Calculates geometry of given owl-instance and sets the values (IfcAreaMeasure in square meter) to ifcQuantity buffer.
    '''' </summary>
    '''' <param name=" owlInstance"> owl-instance.</param>
    '''' <param name=" ifcQuantity"> Area of the object</param>
    '''' <param name="unitDefinitions">Unit Definitions  </param>
    <DllImportAttribute("IFCEngine.dll", EntryPoint:="GetArea", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Friend Function GetArea(ByVal owlInstance As Long, <MarshalAs(UnmanagedType.LPArray, sizeparamindex:=1)> ByVal ifcQuantity() As Double, <MarshalAs(UnmanagedType.LPArray, sizeparamindex:=1)> ByVal unitDefinitions() As Long) As Double

    End Function

    '''' <summary>
    '''' Calculates geometry of given owl-instance and sets the values (IfcVolumeMeasure in square meter) to ifcQuantity buffer.
    '''' </summary>
    '''' <param name="owlInstance">owl-instance</param>
    '''' <param name=" ifcQuantity"> Cubic length of the object</param>
    '''' <param name="unitDefinitions">Unit Definitions  </param>
    <DllImportAttribute("IFCEngine.dll", EntryPoint:="GetVolume", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Friend Function GetVolume(ByVal owlInstance As Long, ByVal ifcQuantity As IntPtr, ByVal unitDefinitions As IntPtr) As Double

    End Function

    '''' <summary>
    '''' Calculates geometry of given owl-instance and sets the values (IfcAreaMeasure in square meter) to ifcQuantity buffer.
    '''' </summary>
    '''' <param name=" owlInstance"> owl-instance.</param>
    '''' <param name=" ifcQuantity"> Area of the object</param>
    '''' <param name="unitDefinitions">Unit Definitions   </param>
    <DllImportAttribute("IFCEngine.dll", EntryPoint:="GetArea", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Friend Function GetArea(ByVal owlInstance As Long, ByVal ifcQuantity As IntPtr, ByVal unitDefinitions As IntPtr) As Double

    End Function


    '''' <summary>
    '''' Calculates geometry of given owl-instance (owl-instance that carries geometry) as triangles.
    '''' If the geometry is already calculated (after first calling), it just returns calculated geometry. Use Update function 
    '''' to perform re-calculation. This is done because of performance considerations.
    '''' </summary>
    '''' <param name="owlInstance">owl-instance</param>
    '''' <param name="vertexBufferSize">vectex cardinality which normally equals to number of 3D point values.</param>
    '''' <param name="indexBufferSize">index cardinality which normally equals to number of triangle indices.</param>
    '''' <param name="transformationBufferSize">transformation cardinarlity which normally equals to number of tranformation values.</param>
    '''' <returns>Returns vbFalse in case of failure, otherwise returns vbTrue.</returns>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function CalculateInstance(ByVal owlInstance As Long, ByRef vertexBufferSize As Long, ByRef indexBufferSize As Long,
                                                                                                                                                   ByRef transformationBufferSize As Long) As Long

    End Function

    '''' <summary>
    '''' Calculates geometry of given owl-instance (owl-instance that carries geometry) as triangles. It performs the re-calculating in any case. 
    '''' Caller of the function must make sure the instance (that carries the geometry) supports geometry proc method (see "Geometry-Profile.xsd" document).
    '''' </summary>
    '''' <param name=" owlInstance"> owl-instance.</param>
    '''' <returns>Returns vbFalse in case of failure, otherwise returns vbTrue.</returns>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function UpdateInstance(ByVal owlInstance As Long) As Long

    End Function

    '''' <summary>
    '''' Inference for given owl-instance.
    '''' </summary>
    '''' <param name=" owlInstance"> owl-instance.</param>
    '''' <returns>Returns vbFalse in case of failure, otherwise returns vbTrue.</returns>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function InferenceInstance(ByVal owlInstance As Long) As Long

    End Function


    '''' <summary>
    '''' Gets bounding box of given owl-instance (owl-instance which carries geometry or representation map: IfcRepresentationMap).
    '''' In case of transformation matrix buffer is NULL, start and end vectors defines the box in its local coordinate system.
    '''' In case of transformation matrix buffer is specified, start and end vectors defines the box in world coordinate system. 
    '''' </summary>
    '''' <param name="owlInstance">owl-instance that carries geometry or IfcRepresentationMap</param>
    '''' <param name=" transformationMatrix">Transformation matrix buffer points of 4 by 4 doubles (for one matrix). The matrix in given buffer is in OpencCascade style. </param>
    '''' <param name="startVector">X, Y and Z coordinates of start vector</param>
    '''' <param name="endVector">X, Y and Z coordinates of end vector</param>
    '''' <returns>Returns VbFalse in case of failure, otherwise returns VbTrue.</returns>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function GetBoundingBox(ByVal owlInstance As Long,
                                                                                                                        <MarshalAs(UnmanagedType.LPArray, sizeparamindex:=1)> ByVal transformationMatrix() As Double,
                                                                                                                        <MarshalAs(UnmanagedType.LPArray, sizeparamindex:=1)> ByVal startVector() As Double,
                                                                                                                        <MarshalAs(UnmanagedType.LPArray, sizeparamindex:=1)> ByVal endVector() As Double) As Long

    End Function

    '''' <summary>
    '''' Sets external vertex buffer for given owl-instance.
    '''' </summary>
    '''' <param name="owlInstance">owl-instance that carries geometry.</param>
    '''' <param name="vertexBuffer">vertex buffer containing 3 dimensional point values array</param>
    '''' <returns>Returns VbFalse in case of failure, otherwise returns VbTrue.</returns>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function UpdateInstanceVertexBuffer(ByVal owlInstance As Long,
                                                                                                                                                    <MarshalAs(UnmanagedType.LPArray, sizeparamindex:=1)> ByVal vertexBuffer() As Double) As Long

    End Function

    '''' <summary>
    '''' Sets external index buffer for given owl-instance.
    '''' </summary>
    '''' <param name="owlInstance">owl-instance that carries geometry.</param>
    '''' <param name="indexBuffer">index buffer containing the indices to vertices of triangles</param>
    '''' <returns>Returns VbFalse in case of failure, otherwise returns VbTrue.</returns>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function UpdateInstanceIndexBuffer(ByVal owlInstance As Long,
                                                                                                                                                   <MarshalAs(UnmanagedType.LPArray, sizeparamindex:=1)> ByVal indexBuffer() As Integer) As Long

    End Function


    '''' <summary>
    '''' Sets external vertex buffer for given owl-instance.
    '''' </summary>
    '''' <param name="owlInstance">owl-instance that carries geometry.</param>
    '''' <param name="vertexBuffer">vertex buffer containing 3 dimensional point values array</param>
    '''' <returns>Returns VbFalse in case of failure, otherwise returns VbTrue.</returns>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function UpdateInstanceVertexBuffer(ByVal owlInstance As Long,
                                                                                                                                                    ByVal vertexBuffer As IntPtr) As Long

    End Function

    '''' <summary>
    '''' Sets external index buffer for given owl-instance.
    '''' </summary>
    '''' <param name="owlInstance">owl-instance that carries geometry.</param>
    '''' <param name="indexBuffer">index buffer containing the indices to vertices of triangles</param>
    '''' <returns>Returns VbFalse in case of failure, otherwise returns VbTrue.</returns>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function UpdateInstanceIndexBuffer(ByVal owlInstance As Long,
                                                                                                                                                   ByVal indexBuffer As IntPtr) As Long

    End Function

    '''' <summary>
    '''' Deals with clear method of external buffers for given owl-instance.
    '''' </summary>
    '''' <param name=" owlInstance"> owl-instance with geometry.</param>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Sub ClearedInstanceExternalBuffers(ByVal owlInstance As Long)

    End Sub

    '''' <summary>
    '''' Gets number of conceptual faces of given owl-instance.
    '''' </summary>
    '''' <param name="owlInstance">owl-instance.</param>
    '''' <returns>Returns number of included conceptual faces</returns>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function GetConceptualFaceCnt(ByVal owlInstance As Long) As Long

    End Function

    '''' <summary>
    '''' Gets conceptual face of given owl-instance by its index and sets the start position of triangles, lines, points and conceptual facets of given conceptual face.
    '''' Conceptual face is the baseline of decomposing upper level geometry to lower level geometry. 
    '''' An IfcOpeningElement in building is decomposed to conceptual faces if it is not composed from IfcClosedShell. 
    '''' </summary>
    '''' <param name="owlInstance">owl-instance.</param>
    '''' <param name="index">conceptual face index starting by 0.</param>
    '''' <returns>Returns vbFalse in case of failure, otherwise returns vbTrue.</returns>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function GetConceptualFaceEx(ByVal owlInstance As Long, ByVal index As Long, ByRef startIndexTriangles As Long, ByRef noIndicesTriangles As Long, ByRef startIndexLines As Long, ByRef noIndicesLines As Long, ByRef startIndexPoints As Long, ByRef noIndicesPoints As Long, ByRef startIndexFacesPolygons As Long, ByRef noIndicesFacesPolygons As Long, ByRef startIndexConceptualFacePolygons As Long, ByRef noIndicesConceptualFacePolygons As Long) As Long

    End Function

    '''' <summary>
    '''' Sets start position of lines and vertex to owner instance. Client application may keep it for future process.
    '''' </summary>
    '''' <param name="owlInstance">owl-instance.</param>
    '''' <param name="startIndex">Start index of lines of given owl-instance, i.e. IfcPolyline or IfcAnnotation.</param>
    '''' <param name="noLines">Number of lines of given owl-instance, i.e. number of IfcLineSegment in IfcPolyline</param>
    '''' <param name="startVertex">Start index in points and directions for given owl-instance.</param>
    '''' <param name="firstNotUsedVertex">First not used index in points and directions.</param>
    '''' <returns>Returns vbFalse in case of failure, otherwise returns vbTrue.</returns>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Function GetLines(ByVal owlInstance As Long, ByRef startIndex As Long, ByRef noLines As Long, ByRef startVertex As Long, ByRef firstNotUsedVertex As Long) As Long

    End Function


    '''' <summary>
    '''' Deals with clear method of external data buffers for given model.
    '''' </summary>
    '''' <param name=" model"> SdaiModel index with geometry.</param>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Public Sub ClearedExternalBuffers(ByVal model As Long)

    End Sub

    '''' <summary>
    '''' Performs final cleaning of IFC engine.
    '''' </summary>
    <DllImportAttribute("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Friend Sub CleanMemory()

    End Sub


End Module
