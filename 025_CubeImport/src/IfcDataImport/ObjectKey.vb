Namespace IfcDataImport
    ''' <summary>
    ''' A property group row by its name, label, value and parent handle. Two keys with equal
    ''' parts are equal, so one row stands for each such group.
    ''' </summary>
    Friend Structure ObjectKey
        Friend ReadOnly Name As String
        Friend ReadOnly Label As String
        Friend ReadOnly Value As Object
        Friend ReadOnly Parent As Long

        Friend Sub New(ByVal name As String, ByVal label As String, ByVal value As Object, ByVal parent As Long)
            Me.Name = name
            Me.Label = label
            Me.Value = value
            Me.Parent = parent
        End Sub
    End Structure
End Namespace
