' Keeps module entries as a list, finds one by slot with a linear scan where slot 0 counts as the
' first, and stores a version number for callers.
Namespace ModuleEntryCollections
''' <summary>
''' Contains a collection of module entries
''' </summary>
''' <remarks></remarks>
Friend Class ModuleEntryList

    Inherits List(Of ModuleWorkspace.ModuleEntry)

#Region "Constructor"

    Public Sub New()

    End Sub
#End Region

#Region "Methods"


    Friend Function GetFirstEntry() As ModuleWorkspace.ModuleEntry

        ' Returns Nothing when no entry has slot 0, even if the list is not empty.
        Return FindBySlot(0)


    End Function

    Friend Function FindBySlot(ByVal slot As Integer) As ModuleWorkspace.ModuleEntry


        ' Scans in list order, so when two entries share a slot, the earlier one wins.
        For Each entry As ModuleWorkspace.ModuleEntry In Me

            ' return the specified module
            If entry.GetSlot() = slot Then
                Return entry
            End If

        Next

        Return Nothing

    End Function

#End Region

#Region "Properties"

    Friend Function GetVersion() As Integer
        Return _version
    End Function

    Friend Sub SetVersion(value As Integer)
        _version = value
    End Sub

#End Region

#Region "Member Variables"

    Private _version As Integer

#End Region

End Class
End Namespace
