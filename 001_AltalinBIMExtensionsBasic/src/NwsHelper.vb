''' <summary>
''' Turns host entity identifiers into the strings the exporter writes as search conditions.
''' GetTypeOfHost maps the application name to one of three host codes, GetNwsEntityHandles formats
''' and deduplicates a model's handles for that code, and AddNwsEntityHandles merges handle lists
''' without duplicates.
''' </summary>
Public Class NwsHelper

#Region "Constants"

    Public Const ACA As String = "ACA"
    Public Const REV As String = "REV"
    Public Const AC As String = "AC"

#End Region

#Region "Static methods"

    ''' <summary>
    ''' The checks run in order on the upper-cased name, so the simulator maps to AC and any name
    ''' matching neither substring falls back to ACA.
    ''' </summary>
    Public Shared Function GetTypeOfHost(ByVal Name As String) As String
        If Name.ToUpper() = "HOST APPLICATION SIMULATOR" Then Return NwsHelper.AC
        If Name.ToUpper().Contains("ARCHICAD") Then Return NwsHelper.AC
        If Name.ToUpper().Contains("REVIT") Then Return NwsHelper.REV
        Return NwsHelper.ACA
    End Function

    Public Shared Function GetNwsEntityHandles(ByVal EntityHandles As WrapperAdapter.DesignModel.Data.EntityHandleReadonlyCollection, ByVal TypeOfHost As String) As ArrayList
        Dim i As Integer
        Dim sEntityHandle As String
        Dim iEntityHandle As Integer
        Dim oEntityHandles As ArrayList
        oEntityHandles = New ArrayList()
        For i = 0 To EntityHandles.Count - 1
            sEntityHandle = EntityHandles(i)
            Select Case TypeOfHost
                Case NwsHelper.AC
                    sEntityHandle = sEntityHandle.ToUpper()
                Case NwsHelper.REV
                    sEntityHandle = sEntityHandle.ToUpper()
                Case Else
                    Try
                        iEntityHandle = CInt(sEntityHandle)
                        ' Decimal handles become upper-case hex, e.g. "255" becomes "FF"; text
                        ' that CInt cannot convert is kept as read.
                        sEntityHandle = iEntityHandle.ToString("X")
                    Catch ex As Exception
                    End Try
            End Select
            ' A duplicate keeps its first position.
            If Not oEntityHandles.Contains(sEntityHandle) Then oEntityHandles.Add(sEntityHandle)
        Next
        Return oEntityHandles
    End Function

    Public Shared Sub AddNwsEntityHandles(ByRef EntityHandles As ArrayList, ByVal NewEntityHandles As ArrayList)
        Dim i As Integer
        Dim sEntityHandle As String
        For i = 0 To NewEntityHandles.Count - 1
            sEntityHandle = NewEntityHandles(i)
            If Not EntityHandles.Contains(sEntityHandle) Then EntityHandles.Add(sEntityHandle)
        Next
    End Sub

#End Region

End Class
