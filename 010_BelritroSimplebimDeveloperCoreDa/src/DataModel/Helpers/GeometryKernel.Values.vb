' Written for part 010 from ActorHelper's calls: two readers over the kernel's declared entry points
' (owlGetModel, GetDatatypeProperty) in the form the ActorHelper pieces call them.
Imports System.Runtime.InteropServices

Partial Public Module GeometryKernel

    ''' <summary>
    ''' The model an instance belongs to.
    ''' </summary>
    Friend Function GetOwlModelByInstance(owlInstance As Long) As Long
        Dim model As Long
        owlGetModel(owlInstance, model)
        Return model
    End Function

    ''' <summary>
    ''' The first value of a double data type property, 0 when the instance holds none.
    ''' </summary>
    Friend Function GetDataTypeValue(owlInstance As Long, rdfProperty As Long) As Double
        Dim values As IntPtr = IntPtr.Zero
        Dim card As Long
        GetDatatypeProperty(owlInstance, rdfProperty, values, card)
        If card <= 0 OrElse values = IntPtr.Zero Then Return 0
        Return BitConverter.Int64BitsToDouble(Marshal.ReadInt64(values))
    End Function

End Module
