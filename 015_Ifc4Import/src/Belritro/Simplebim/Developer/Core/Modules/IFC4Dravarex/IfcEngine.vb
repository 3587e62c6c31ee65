Imports System.Runtime.InteropServices

Namespace Belritro.Simplebim.Developer.Core.Modules.IFC4Dravarex

    ''' <summary>
    ''' Calls into the native IFC engine (IFCEngine.dll). Handles, counts and text addresses are
    ''' 64-bit; a String argument goes as a null-terminated ANSI name, Nothing as a null pointer.
    ''' </summary>
    Public Module IfcEngine

        ''' <summary>Value type codes of the engine's attribute, aggregate and ADB calls.</summary>
        Public Const sdaiADB As Long = 1
        Public Const sdaiAGGR As Long = 2
        Public Const sdaiBOOLEAN As Long = 4
        Public Const sdaiENUM As Long = 5
        Public Const sdaiINSTANCE As Long = 6
        Public Const sdaiINTEGER As Long = 7
        Public Const sdaiREAL As Long = 9
        Public Const sdaiSTRING As Long = 10
        Public Const sdaiUNICODE As Long = 11

        ''' <summary>Texts the engine gives for the BOOLEAN and LOGICAL enumeration values (.T., .F., .U. in the file); CubeImporter compares against them.</summary>
        Public Const cENUM_BTRUE As String = "T"
        Public Const cENUM_BFALSE As String = "F"
        Public Const cENUM_BUNDEFINED As String = "U"

        ''' <summary>
        ''' All three parameters are Long, so no string marshaling takes place and the CharSet
        ''' setting has no effect. The caller must supply addresses of text it has already placed in
        ''' unmanaged memory (for example with Marshal.StringToHGlobalUni), keep that memory alive
        ''' until the call returns, and free it afterwards.
        ''' </summary>
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function sdaiOpenModelBNUnicode(ByVal repository As Long, ByVal fileName As Long, ByVal schemaName As Long) As Long
        End Function
        ''' <summary>
        ''' Both String arguments are converted to ANSI copies on each call. Characters the system
        ''' code page cannot represent are replaced during that conversion, so such file names may
        ''' not reach the engine intact.
        ''' </summary>
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function sdaiCreateModelBN(ByVal repository As Long, ByVal fileName As String, ByVal schemaName As String) As Long
        End Function
        ''' <summary>
        ''' As a Sub it returns nothing, so a failed save cannot be detected from this call's
        ''' result.
        ''' </summary>
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Sub sdaiSaveModelBN(ByVal model As Long, ByVal fileName As String)
        End Sub
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Sub sdaiCloseModel(ByVal model As Long)
        End Sub
        ''' <summary>
        ''' Its Long result has the same shape as the entity argument of sdaiGetAttrDefinition, so
        ''' an entity looked up once by name can be passed on without marshaling its name again.
        ''' </summary>
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function sdaiGetEntity(ByVal model As Long, ByVal entityName As String) As Long
        End Function
        ''' <summary>
        ''' The returned Long is the kind of value sdaiGetMemberCount and engiGetAggrElement take as
        ''' their aggregate argument.
        ''' </summary>
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function sdaiGetEntityExtentBN(ByVal model As Long, ByVal entityName As String) As Long
        End Function
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function sdaiGetMemberCount(ByVal aggregate As Long) As Long
        End Function
        ''' <summary>
        ''' The two engiGetAggrElement overloads bind to the same native export. VB picks one by the
        ''' type of the variable passed as value: a Long variable selects this one and a Double
        ''' variable selects the next.
        ''' </summary>
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function engiGetAggrElement(ByVal aggregate As Long, ByVal elementIndex As Long, ByVal valueType As Long, ByRef value As Long) As Long
        End Function
        ''' <summary>
        ''' Long and Double are both 8 bytes and the native side receives only the variable's
        ''' address. The valueType code is therefore what decides how those bytes are filled.
        ''' </summary>
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function engiGetAggrElement(ByVal aggregate As Long, ByVal elementIndex As Long, ByVal valueType As Long, ByRef value As Double) As Long
        End Function
        ''' <summary>
        ''' The same Long and Double overload pair as engiGetAggrElement, here with the attribute
        ''' given by name as an ANSI string.
        ''' </summary>
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function sdaiGetAttrBN(ByVal instance As Long, ByVal attributeName As String, ByVal valueType As Long, ByRef value As Long) As Long
        End Function
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function sdaiGetAttrBN(ByVal instance As Long, ByVal attributeName As String, ByVal valueType As Long, ByRef value As Double) As Long
        End Function
        ''' <summary>
        ''' Takes the attribute as the Long from sdaiGetAttrDefinition instead of a name. This
        ''' avoids a string conversion on every read when the same attribute is read from many
        ''' instances.
        ''' </summary>
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function sdaiGetAttr(ByVal instance As Long, ByVal attribute As Long, ByVal valueType As Long, ByRef value As Long) As Long
        End Function
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function sdaiGetAttr(ByVal instance As Long, ByVal attribute As Long, ByVal valueType As Long, ByRef value As Double) As Long
        End Function
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function sdaiGetAttrDefinition(ByVal entity As Long, ByVal attributeName As String) As Long
        End Function
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function sdaiGetInstanceType(ByVal instance As Long) As Long
        End Function
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function engiGetInstanceClassInfo(ByVal instance As Long) As Long
        End Function
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function internalGetP21Line(ByVal instance As Long) As Long
        End Function
        ''' <summary>
        ''' Besides the returned Long, the caller's entity and attributeCount variables are passed
        ''' by reference and receive two more values from the native side.
        ''' </summary>
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function iterateOverInstances(ByVal model As Long, ByVal instance As Long, ByRef entity As Long, ByRef attributeCount As Long) As Long
        End Function
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function sdaiGetADBType(ByVal adb As Long) As Long
        End Function
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function sdaiGetADBTypePath(ByVal adb As Long, ByVal typeNameNumber As Long) As Long
        End Function
        ''' <summary>
        ''' The same Long and Double overload pair again, reading from an ADB handle instead of an
        ''' instance.
        ''' </summary>
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function sdaiGetADBValue(ByVal adb As Long, ByVal valueType As Long, ByRef value As Long) As Long
        End Function
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function sdaiGetADBValue(ByVal adb As Long, ByVal valueType As Long, ByRef value As Double) As Long
        End Function
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function GetSPFFHeaderItem(ByVal model As Long, ByVal itemIndex As Long, ByVal itemSubIndex As Long, ByVal valueType As Long, ByRef value As Long) As Long
        End Function
        ''' <summary>
        ''' Unlike GetSPFFHeaderItem, the value goes in by value as a Long. Text must therefore be
        ''' passed as the address of memory the caller has prepared.
        ''' </summary>
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function SetSPFFHeaderItem(ByVal model As Long, ByVal itemIndex As Long, ByVal itemSubIndex As Long, ByVal valueType As Long, ByVal value As Long) As Long
        End Function
        ''' <summary>
        ''' The returned Long is the instance argument that sdaiPutAttrBN and sdaiCreateAggrBN take.
        ''' </summary>
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function sdaiCreateInstanceBN(ByVal model As Long, ByVal entityName As String) As Long
        End Function
        ''' <summary>
        ''' The value travels by value as a 64-bit integer, so instance handles, integer codes and
        ''' text addresses fit directly, matched by the valueType code.
        ''' </summary>
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Sub sdaiPutAttrBN(ByVal instance As Long, ByVal attributeName As String, ByVal valueType As Long, ByVal value As Long)
        End Sub
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function sdaiCreateAggrBN(ByVal instance As Long, ByVal attributeName As String) As Long
        End Function
        ''' <summary>
        ''' The aggregate handle comes from sdaiCreateAggrBN, and each call passes one value with
        ''' its type code.
        ''' </summary>
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Sub sdaiAppend(ByVal aggregate As Long, ByVal valueType As Long, ByVal value As Long)
        End Sub
        ''' <summary>
        ''' The returned Long is the adb argument of sdaiPutADBTypePath and the sdaiGetADB calls.
        ''' </summary>
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function sdaiCreateADB(ByVal valueType As Long, ByVal value As Long) As Long
        End Function
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Sub sdaiPutADBTypePath(ByVal adb As Long, ByVal pathCount As Long, ByVal path As Long)
        End Sub
        ''' <summary>
        ''' This IntPtr overload lets a pointer from a Marshal allocation be passed as is. The Long
        ''' overload above needs the address converted to Long first.
        ''' </summary>
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Sub sdaiPutADBTypePath(ByVal adb As Long, ByVal pathCount As Long, ByVal path As IntPtr)
        End Sub
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function setFormat(ByVal model As Long, ByVal setting As Long, ByVal mask As Long) As Long
        End Function
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function setFilter(ByVal model As Long, ByVal setting As Long, ByVal mask As Long) As Long
        End Function
        ''' <summary>
        ''' Unlike its neighbours, this call takes no model handle.
        ''' </summary>
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Sub circleSegments(ByVal circles As Long, ByVal smallCircles As Long)
        End Sub
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Sub cleanMemory(ByVal model As Long, ByVal mode As Long)
        End Sub
        ''' <summary>
        ''' noVertices and noIndices are written through the caller's variables. They give the
        ''' counts needed to size the two arrays before finalizeModelling is called for the same
        ''' model.
        ''' </summary>
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function initializeModellingInstance(ByVal model As Long, ByRef noVertices As Long, ByRef noIndices As Long, ByVal scale As Double, ByVal instance As Long) As Long
        End Function
        ''' <summary>
        ''' Both arrays are pinned and passed as addresses, so native code writes straight into them
        ''' and cannot resize them. The caller must allocate them with enough elements beforehand,
        ''' because native code can write past the end of a short array.
        ''' </summary>
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Function finalizeModelling(ByVal model As Long, <[In], Out> ByVal vertices As Double(), <[In], Out> ByVal indices As Integer(), ByVal setting As Long) As Long
        End Function
        ''' <summary>
        ''' The matrix arrives as sixteen separate ByRef Doubles, named by row then column from _11
        ''' to _44, so the caller needs sixteen Double variables.
        ''' </summary>
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Sub getInstanceDerivedTransformationMatrix(ByVal model As Long, ByVal instance As Long, ByRef _11 As Double, ByRef _12 As Double, ByRef _13 As Double, ByRef _14 As Double, ByRef _21 As Double, ByRef _22 As Double, ByRef _23 As Double, ByRef _24 As Double, ByRef _31 As Double, ByRef _32 As Double, ByRef _33 As Double, ByRef _34 As Double, ByRef _41 As Double, ByRef _42 As Double, ByRef _43 As Double, ByRef _44 As Double)
        End Sub
        ''' <summary>
        ''' The result comes back through the ByRef owlModel variable rather than as a return value;
        ''' owlGetInstance below does the same for owlInstance.
        ''' </summary>
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Sub owlGetModel(ByVal model As Long, ByRef owlModel As Long)
        End Sub
        <DllImport("IFCEngine.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Public Sub owlGetInstance(ByVal model As Long, ByVal instance As Long, ByRef owlInstance As Long)
        End Sub

    End Module

End Namespace
