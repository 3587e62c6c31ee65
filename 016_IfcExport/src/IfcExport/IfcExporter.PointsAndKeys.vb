' Turns data-cube rows and raw coordinates into engine instances for points and measure lists, and
' creates string values for the engine. Rows are reused by coordinate: ClassIdMap serves the
' measure-based paths and DoubleKeyCache the double-based ones. On a cache hit the row is mapped
' in _instanceIds to the handle already stored, so rows with equal coordinates share one instance.
' Other helpers pick a preferred identity for a table or column and choose how a string is encoded
' before the engine stores it.
#If _MODULE_IFC_4 OrElse _MODULE_IFC4_CIP OrElse _MODULE_IFC_4_3 Then
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.Collections
Imports Belritro.simplebim.Developer.Core.IO
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.simplebim.Developer.Core.Math
Imports Belritro.simplebim.Developer.Core.Runtime
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.QueryData
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.Application
Imports Belritro.simplebim.Developer.Core.Application.BackEnd.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine
Imports Geometry

Namespace IfcExport
Partial Friend NotInheritable Class IfcExporter

#Region "Fields"

    ''' <summary>
    ''' Model handle that both GetOrCreate functions pass to sdaiCreateInstanceBN.
    ''' </summary>
    Private _modelHandle As Long

#End Region

#Region "Conversion"

#End Region

#Region "Geometry"

    ''' <summary>
    ''' Builds a key only when MeasureColumn2 holds two or three values, so a one-value or
    ''' four-value list returns without touching _instanceIds. For example, if two rows both hold
    ''' (1, 2, 3), the first creates an instance and the second is mapped to that same handle.
    ''' </summary>
    Private Sub WriteMeasureRow(ByVal row As DataModel.Row, ByVal baseQuery As Long)

        Dim bnds As MeasureValueList = Nothing
        Dim key As Point3D = Nothing
        Dim line As Long = 0
        Dim listLID As Long = 0

        If row.Helper.TryGetMeasureValueList(MeasureColumn2.Key, bnds) Then
            'points
            If bnds.Count = 2 Then : key = New Point3D(bnds.Items(0).Value, bnds.Items(1).Value)
            ElseIf bnds.Count = 3 Then
                key = New Point3D(bnds.Items(0).Value, bnds.Items(1).Value, bnds.Items(2).Value)
            End If

            If key IsNot Nothing Then
                ' GetOrCreateMeasureHandle also fills ClassIdMap, so a point it creates is reused
                ' here, and the reverse also holds.
                If Not ClassIdMap.TryGetValue(key, line) Then
                    listLID = CreateIfcInstance(baseQuery, row)
                    ClassIdMap.Add(key, listLID)
                Else
                    _instanceIds.Add(row.KeyValue, line)
                    Return
                End If
            Else : Return
            End If
        Else : Return
        End If

        ' Reached only after a new instance was created, because both the cache-hit branch and the
        ' no-key branches return early.
        _instanceIds.Add(row.KeyValue, listLID)

        ' Values are appended in list order, and each one passes through GetPinnedAddress before
        ' it goes to the engine.
        Dim c = sdaiCreateAggrBN(listLID, "")
        For Each k As MeasureValue In bnds.Items
            sdaiAppend(c, sdaiREAL, GetPinnedAddress(k.Value))
        Next

    End Sub

    ''' <summary>
    ''' Works like WriteMeasureRow but reads DoubleColumn and keys into DoubleKeyCache, which it
    ''' shares with GetOrCreateDoubleHandle. Rows whose list has a count other than two or three are
    ''' left out of _instanceIds.
    ''' </summary>
    Private Sub WriteDoubleRow(ByVal row As DataModel.Row, ByVal baseQuery As Long)

        Dim bnds As DoubleValueList = Nothing
        Dim key As Point3D = Nothing
        Dim listLID As Long = 0
        Dim line As Long = 0

        If row.Helper.TryGetDoubleValueList(DoubleColumn, bnds) Then
            'points
            If bnds.Count = 2 Then : key = New Point3D(bnds.Items(0), bnds.Items(1))
            ElseIf bnds.Count = 3 Then
                key = New Point3D(bnds.Items(0), bnds.Items(1), bnds.Items(2))
            End If

            If key IsNot Nothing Then
                If Not DoubleKeyCache.TryGetValue(key, line) Then
                    listLID = CreateIfcInstance(baseQuery, row)
                    DoubleKeyCache.Add(key, listLID)

                    _instanceIds.Add(row.KeyValue, listLID)

                    ' The aggregate is filled only for a newly created instance, so a cached row
                    ' gets no second copy of its coordinates.
                    Dim c = sdaiCreateAggrBN(listLID, "IfcCartesianPointList2D")
                    For Each k As Double In bnds.Items
                        sdaiAppend(c, sdaiREAL, GetPinnedAddress(k))
                    Next

                Else : _instanceIds.Add(row.KeyValue, line)
                End If
            End If

        End If
    End Sub

#End Region

#Region "Helpers"

    ''' <summary>
    ''' Returns the cached handle for (x, y, z) when there is one. Otherwise it creates an instance,
    ''' caches it before filling it, and appends the three coordinates to its aggregate in x, y, z
    ''' order.
    ''' </summary>
    Private Function GetOrCreateDoubleHandle(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Long
        Dim key As Point3D = Nothing
        Dim existingLM As Long = 0
        Dim newLM As Long = 0
        Dim l2 As Long = 0

        key = New Point3D(x, y, z)
        If key IsNot Nothing Then

            If Not DoubleKeyCache.TryGetValue(key, existingLM) Then
                newLM = sdaiCreateInstanceBN(_modelHandle, "IfcLengthMeasure")
                DoubleKeyCache.Add(key, newLM)
            Else : Return existingLM
            End If
        Else : Return 0
        End If

        l2 = sdaiCreateAggrBN(newLM, "IfcCartesianPoint")
        sdaiAppend(l2, sdaiREAL, GetPinnedAddress(x))
        sdaiAppend(l2, sdaiREAL, GetPinnedAddress(y))
        sdaiAppend(l2, sdaiREAL, GetPinnedAddress(z))

        Return newLM
    End Function


    ''' <summary>
    ''' Uses the same get-or-create pattern as GetOrCreateDoubleHandle, but against ClassIdMap, so
    ''' its handles can be reused by WriteMeasureRow.
    ''' </summary>
    Private Function GetOrCreateMeasureHandle(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Long
        Dim key As Point3D = Nothing
        Dim existingLM As Long = 0
        Dim newLM As Long = 0
        Dim l2 As Long = 0

        key = New Point3D(x, y, z)
        If key IsNot Nothing Then

            If Not ClassIdMap.TryGetValue(key, existingLM) Then
                newLM = sdaiCreateInstanceBN(_modelHandle, "IfcCartesianPoint")
                ClassIdMap.Add(key, newLM)

                l2 = sdaiCreateAggrBN(newLM, "IfcLengthMeasure")
                sdaiAppend(l2, sdaiREAL, GetPinnedAddress(x))
                sdaiAppend(l2, sdaiREAL, GetPinnedAddress(y))
                sdaiAppend(l2, sdaiREAL, GetPinnedAddress(z))
            Else : Return existingLM
            End If
        Else : Return 0
        End If

        Return newLM
    End Function

    Private Function GetRowSourceKey(ByVal row As DataModel.Row) As String
        Return SelectPreferredIdentity(row.Table.Identities).SourceKey
    End Function

    Private Function GetColumnSourceKey(ByVal column As DataModel.ColumnBase) As String
        Return SelectPreferredIdentity(column.Identities).SourceKey
    End Function

    ''' <summary>
    ''' Returns the first IFC4 identity at once. Otherwise it returns the first IFC2x3 identity it
    ''' saw, or Nothing if there is neither. The two callers above read SourceKey from the result,
    ''' so a Nothing result raises a NullReferenceException there.
    ''' </summary>
    Private Function SelectPreferredIdentity(ByVal identities As IEnumerable(Of Identification.IdentityBase)) As Identification.IdentityBase
        Dim result As Identification.IdentityBase = Nothing
        For Each xID In identities
            If Libraries.IFC4.Identities.IsIfc4Identity(xID) Then
                Return xID
            ElseIf result Is Nothing AndAlso Libraries.IFC4.Identities.IsIfc2x3Identity(xID) Then
                result = xID
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' For IFC output the text always goes as Unicode. Otherwise the encoding picked by
    ''' GetStringEncodingFor decides the value type.
    ''' </summary>
    Private Function CreateStringValue(ByVal oc As String) As Long
        If ExportOptions.IsIfc() Then
            Return sdaiCreateADB(sdaiUNICODE, GetUnicodeAddress(oc))
        End If
        ' Only UTF16 text takes the Unicode address. Every other encoding is packed and written
        ' with sdaiSTRING as the value type.
        Select Case GetStringEncodingFor(oc)
            Case StringEncoding.Unicode : Return sdaiCreateADB(sdaiUNICODE, GetUnicodeAddress(oc))
        End Select
        Return sdaiCreateADB(sdaiSTRING, GetPackedAddress(oc))
    End Function

#End Region

End Class
End Namespace
#End If
