Imports System.IO
Imports System.Text.RegularExpressions
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace Belritro.Simplebim.Developer.Core.Modules.IFC4Dravarex

    ''' <summary>
    ''' Written from its caller (defined nowhere in the first commit): IFCCubifier.Prepare
    ''' reads the schema version of the file before opening it with the matching EXPRESS schema.
    ''' </summary>
    Friend Module Functions

        ''' <summary>
        ''' Reads FILE_SCHEMA from the header section of an IFC STEP file. Returns False when the file
        ''' cannot be read or its header names no schema; a schema name that is not known gives
        ''' IfcVersion.Unknown.
        ''' </summary>
        Friend Function TryGetIfcVersionFromFile(ByVal fileName As String, ByRef version As IfcVersion) As Boolean
            Dim header As New System.Text.StringBuilder()
            Try
                Using reader As New StreamReader(fileName)
                    Dim line As String = reader.ReadLine()
                    While line IsNot Nothing
                        header.Append(line)
                        If line.IndexOf("ENDSEC", StringComparison.OrdinalIgnoreCase) >= 0 Then Exit While
                        line = reader.ReadLine()
                    End While
                End Using
            Catch ex As Exception
                Return False
            End Try

            Dim schema As Match = Regex.Match(header.ToString(), "FILE_SCHEMA\s*\(\s*\(\s*'([^']*)'", RegexOptions.IgnoreCase)
            If Not schema.Success Then Return False

            Select Case schema.Groups(1).Value.Trim().ToUpperInvariant()
                Case "IFC2X3"
                    version = IfcVersion.Ifc2x3
                Case "IFC2X2", "IFC2X2_FINAL"
                    version = IfcVersion.Ifc2x2
                Case "IFC2X", "IFC2X_FINAL"
                    version = IfcVersion.ifc2x
                Case "IFC4"
                    version = IfcVersion.Ifc4
                Case "IFC4X1"
                    version = IfcVersion.VERSION_4X1
                Case "IFC4X2"
                    version = IfcVersion.Latest4X2
                Case "IFC4X3", "IFC4X3_ADD1", "IFC4X3_ADD2", "IFC4X3_TC1"
                    version = IfcVersion.Ifc4x3
                Case Else
                    version = IfcVersion.Unknown
            End Select
            Return True
        End Function

    End Module

End Namespace
