' Declares the entry points of a native calculator library, called through platform invoke.
' CreateSession returns a 64-bit value that every other declaration takes as its first argument.
' Arrays are passed as pointers to their elements, and ByRef arguments let native code write
' values back.
Imports System.Runtime.InteropServices

Namespace Internals

	''' <summary>
	''' Under Ansi marshaling, characters with no match in the code page throw instead of being
	''' silently swapped for a look-alike.
	''' </summary>
	<BestFitMapping(False, ThrowOnUnmappableChar:=True)>
	Friend Module CalculatorNativeMethods

		Friend Declare Ansi Function CreateSession Lib "jalroNia.Core.Calculator.dll" Alias "createSession" (ByRef scaleX As Single, ByRef scaleY As Single, ByRef scaleZ As Single, options As Long) As Long

		Friend Declare Ansi Sub DeleteSession Lib "jalroNia.Core.Calculator.dll" Alias "deleteSession" (session As Long)

		Friend Declare Ansi Function SetInputBuffers Lib "jalroNia.Core.Calculator.dll" Alias "setInputBuffers" (session As Long, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> vertices() As Double, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> indices() As Integer) As Long

		''' <summary>
		''' The native code writes vertexCount and indexCount back through the ByRef arguments,
		''' separately from the Long it returns.
		''' </summary>
		Friend Declare Ansi Function GetOutputBuffersSizes Lib "jalroNia.Core.Calculator.dll" Alias "getOutputBuffersSizes" (session As Long, firstOption As Long, secondOption As Long, ByRef vertexCount As Long, ByRef indexCount As Long, thirdOption As Long) As Long

		Friend Declare Ansi Function FillOutputBuffersWithTriangles Lib "jalroNia.Core.Calculator.dll" Alias "fillOutputBuffersWithTriangles" (session As Long, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> vertices() As Double, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> indices() As Integer) As Long

		Friend Declare Ansi Function GetState Lib "jalroNia.Core.Calculator.dll" Alias "getState" (session As Long, firstOption As Long, secondOption As Long) As Long

		Friend Declare Ansi Function GetVolume Lib "jalroNia.Core.Calculator.dll" Alias "getVolume" (session As Long, firstOption As Long, secondOption As Long) As Double

		Friend Declare Ansi Function GetArea Lib "jalroNia.Core.Calculator.dll" Alias "getArea" (session As Long, firstOption As Long, secondOption As Long) As Double

	End Module

End Namespace
