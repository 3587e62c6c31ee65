' Declares a P/Invoke entry into the native IFCEngine.dll. The module's BestFitMapping setting
' makes string marshaling throw on unmappable characters instead of substituting them.
Imports System.Runtime.InteropServices
Imports Belritro.simplebim.Developer.Core.Math

<BestFitMapping(False, ThrowOnUnmappableChar:=True)>
Partial Public Module GeometryKernel 


''' <summary>
''' Long is 64-bit in VB. The value and card arguments are ByRef, so the native side can write back
''' a pointer and the card value.
''' </summary>
Declare Function GetObjectTypeProperty Lib "IFCEngine.dll" (ByVal model As Long, ByVal rdfProperty As Long, ByRef value As IntPtr, ByRef card As Long) As Long








End Module
