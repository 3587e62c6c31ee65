Imports System.Runtime.InteropServices
Imports Belritro.simplebim.Developer.Core.Math

''' <summary>
''' Declare strings marshal as ANSI by default. With best-fit mapping off and throwing on, a
''' character with no exact ANSI match raises an exception instead of being silently replaced by
''' a look-alike.
''' </summary>
<BestFitMapping(False, ThrowOnUnmappableChar:=True)>
Partial Public Module GeometryKernel 

''' <summary>
''' File and schema names are passed as raw addresses in a Long. The caller owns those buffers and
''' must keep them alive and fixed for the whole call.
''' </summary>
Friend Declare Function sdaiCreateModelBNUnicode Lib "IFCEngine.dll" Alias "sdaiCreateModelBNUnicode" (ByVal repository As Long, ByVal fileName As Long, ByVal schemaName As Long) As Long
Friend Declare Sub sdaiCloseModel Lib "IFCEngine.dll" Alias "sdaiCloseModel" (ByVal model As Long)
Friend Declare Function CloseModel Lib "IFCEngine.dll" Alias "CloseModel" (ByVal model As Long) As Long
''' <summary>
''' Both OpenModel overloads bind to the same native export. The argument's type picks the
''' overload, either a Long address or an IntPtr.
''' </summary>
Friend Declare Function OpenModel Lib "IFCEngine.dll" Alias "OpenModel" (ByVal source As Long) As Long
Friend Declare Function OpenModel Lib "IFCEngine.dll" Alias "OpenModel" (ByVal source As IntPtr) As Long
Declare Function SaveModel Lib "IFCEngine.dll" (ByVal model As Long, ByVal fileName As Long) As Long
Friend Declare Function SetFormat Lib "IFCEngine.dll" Alias "SetFormat" (ByVal model As Long, ByVal setting As Long, ByVal mask As Long) As Long
Friend Declare Sub owlGetModel Lib "IFCEngine.dll" Alias "owlGetModel" (ByVal model As Long, ByRef owlModel As Long)
Friend Declare Sub owlGetInstance Lib "IFCEngine.dll" Alias "owlGetInstance" (ByVal model As Long, ByVal instance As Long, ByRef owlInstance As Long)
Friend Declare Function RemoveInstance Lib "IFCEngine.dll" Alias "RemoveInstance" (ByVal owlInstance As Long) As Long

''' <summary>
''' The String overloads marshal the name as ANSI under the mapping rules above. The Long
''' overloads below take the address of a caller-prepared buffer instead.
''' </summary>
Declare Function GetClassByName Lib "IFCEngine.dll" (ByVal model As Long, ByVal owlClassName As String) As Long
Declare Function GetPropertyByName Lib "IFCEngine.dll" (ByVal model As Long, ByVal rdfPropertyName As String) As Long
Declare Function GetClassByName Lib "IFCEngine.dll" (ByVal model As Long, ByVal owlClassName As Long) As Long
Declare Function GetPropertyByName Lib "IFCEngine.dll" (ByVal model As Long, ByVal rdfPropertyName As Long) As Long
''' <summary>
''' The engine hands back a pointer in value and the element count in card. Read no more than
''' card elements from that pointer.
''' </summary>
Declare Function GetObjectTypeProperty Lib "IFCEngine.dll" (ByVal model As Long, ByVal rdfProperty As Long, ByRef value As IntPtr, ByRef card As Long) As Long

Declare Function CreateInstance Lib "IFCEngine.dll" (ByVal owlClass As Long, ByVal owlInstanceName As String) As Long
Declare Function GetInstanceClass Lib "IFCEngine.dll" (ByVal owlInstance As Long) As Long

''' <summary>
''' Double and Long arrays are blittable, so the marshaler passes a pointer to the first
''' element. card tells the engine how many elements to read.
''' </summary>
Declare Function SetDataTypeProperty Lib "IFCEngine.dll" (ByVal owlInstance As Long, ByVal rdfProperty As Long, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> ByVal value() As Double, ByVal card As Long) As Long
Declare Function SetDataTypeProperty Lib "IFCEngine.dll" (ByVal owlInstance As Long, ByVal rdfProperty As Long, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> ByVal value() As Long, ByVal card As Long) As Long
''' <summary>
''' These scalar overloads pass one value by value. Passing a Double variable resolves here
''' rather than to the array form.
''' </summary>
Declare Function SetDataTypeProperty Lib "IFCEngine.dll" (ByVal owlInstance As Long, ByVal rdfProperty As Long, ByVal value As Double, ByVal card As Long) As Long
Declare Function SetDataTypeProperty Lib "IFCEngine.dll" (ByVal owlInstance As Long, ByVal rdfProperty As Long, ByVal value As Long, ByVal card As Long) As Long
Declare Function SetObjectTypeProperty Lib "IFCEngine.dll" (ByVal owlInstance As Long, ByVal rdfProperty As Long, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> ByVal value() As Long, ByVal card As Long) As Long
Declare Function SetObjectTypeProperty Lib "IFCEngine.dll" (ByVal owlInstance As Long, ByVal rdfProperty As Long, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> ByVal value() As Double, ByVal card As Long) As Long

''' <summary>
''' The array and IntPtr overloads share one export. The IntPtr forms let a caller pass buffers
''' it pinned or allocated itself.
''' </summary>
Friend Declare Function GetVolume Lib "IFCEngine.dll" Alias "GetVolume" (ByVal owlInstance As Long, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> ByVal vertexBuffer() As Double, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> ByVal indexBuffer() As Long) As Double
Friend Declare Function GetArea Lib "IFCEngine.dll" Alias "GetArea" (ByVal owlInstance As Long, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> ByVal vertexBuffer() As Double, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> ByVal indexBuffer() As Long) As Double
Friend Declare Function GetVolume Lib "IFCEngine.dll" Alias "GetVolume" (ByVal owlInstance As Long, ByVal vertexBuffer As IntPtr, ByVal indexBuffer As IntPtr) As Double
Friend Declare Function GetArea Lib "IFCEngine.dll" Alias "GetArea" (ByVal owlInstance As Long, ByVal vertexBuffer As IntPtr, ByVal indexBuffer As IntPtr) As Double

''' <summary>
''' The three buffer sizes come back through the ByRef arguments, not through the return value.
''' </summary>
Declare Function CalculateInstance Lib "IFCEngine.dll" (ByVal owlInstance As Long, ByRef vertexBufferSize As Long, ByRef indexBufferSize As Long, ByRef transformationBufferSize As Long) As Long
''' <summary>
''' The arrays are blittable and pinned during the call, so values the engine writes land in the
''' caller's arrays. The caller must allocate all three.
''' </summary>
Declare Function GetBoundingBox Lib "IFCEngine.dll" (ByVal owlInstance As Long, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> ByVal transformationMatrix() As Double, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> ByVal startVector() As Double, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> ByVal endVector() As Double) As Long
Declare Function UpdateInstanceVertexBuffer Lib "IFCEngine.dll" (ByVal owlInstance As Long, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> ByVal vertexBuffer() As Double) As Long
''' <summary>
''' This index buffer uses 32-bit Integer elements, while GetVolume and GetArea take 64-bit Long
''' index buffers. Pass the element width each declaration states.
''' </summary>
Declare Function UpdateInstanceIndexBuffer Lib "IFCEngine.dll" (ByVal owlInstance As Long, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> ByVal indexBuffer() As Integer) As Long
Declare Function GetConceptualFaceCnt Lib "IFCEngine.dll" (ByVal owlInstance As Long) As Long

''' <summary>
''' Each start/count pair comes back through ByRef arguments for the conceptual face at index.
''' </summary>
Declare Function GetConceptualFaceEx Lib "IFCEngine.dll" (ByVal owlInstance As Long, ByVal index As Long, ByRef startIndexTriangles As Long, ByRef noIndicesTriangles As Long, ByRef startIndexLines As Long, ByRef noIndicesLines As Long, ByRef startIndexPoints As Long, ByRef noIndicesPoints As Long, ByRef startIndexFacesPolygons As Long, ByRef noIndicesFacesPolygons As Long, ByRef startIndexConceptualFacePolygons As Long, ByRef noIndicesConceptualFacePolygons As Long) As Long

Friend Declare Sub ClearedExternalBuffers Lib "IFCEngine.dll" Alias "ClearedExternalBuffers" (ByVal model As Long)
Friend Declare Sub CleanMemory Lib "IFCEngine.dll" Alias "CleanMemory" ()


End Module
