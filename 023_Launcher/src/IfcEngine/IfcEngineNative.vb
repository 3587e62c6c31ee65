' Declares the OpenModel and CloseModel exports of IFCEngine.dll for calling from managed code.
Option Strict Off
Option Explicit On

Namespace IfcEngine
<System.Runtime.InteropServices.BestFitMapping(False, ThrowOnUnmappableChar:=True)> _
Friend Module IfcEngineNative
	Declare Function CloseModel Lib "IFCEngine.dll" Alias "CloseModel" (ByVal model As Long) As Long
	Declare Function OpenModel Lib "IFCEngine.dll" Alias "OpenModel" (ByVal fileName As Long) As Long
	''' <summary>
	''' Binds the same OpenModel export as above, but passes the file name argument as a
	''' pointer-sized IntPtr.
	''' </summary>
	Declare Function OpenModel Lib "IFCEngine.dll" Alias "OpenModel" (ByVal fileName As IntPtr) As Long
End Module
End Namespace
