' Loads one configuration record from an XML file in the application's folder into either a
' ScanRule or an ImageEntry. Each Scan method finds a file and hands it to ParseRuleLine or
' ParseImageLine. Those read its first line, decrypt it, split it into string fields and fill the
' ByRef target. ReadRevisionNodes then appends the trailing counted lists to the holder's item and
' name collections. Every failure, including any exception, comes back as False rather than being
' thrown.
Imports System.IO
Imports JalroNia.Core.Application
Imports Simplebim.Core.Common
Imports Belritro.Simplebim.Editor.Core.Common

Namespace FileScanning
Friend Class ScanRunner

    ''' <summary>
    ''' The result comes from parsing the first file the wildcard pattern returns. With no match,
    ''' the method returns False.
    ''' </summary>
    Friend Shared Function ScanAppDirectory(ByRef assembly As ScanRules.ScanRule) As Boolean

        Try
            Dim directoryPath As String = Global.My.Application.Info.DirectoryPath

            Dim info As DirectoryInfo = New DirectoryInfo(directoryPath)

            Dim files = info.GetFiles("*" & Simplebim.DwgAttributeConfigXmlNamePrefix & "*.xml")

            For index = 0 To files.Length - 1
                Return ParseRuleLine(files(index).FullName, directoryPath, assembly)
            Next
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    Friend Shared Function ScanApplicationImages(ByRef assembly As ImageModels.ImageEntry) As Boolean

        Try
            Dim directoryPath As String = My.Application.Info.DirectoryPath
            Dim info As DirectoryInfo = New DirectoryInfo(directoryPath)

            Dim files = info.GetFiles("*" & Simplebim.ClassificationAttributeConfigXmlNamePrefix & "*.xml")

            For index = 0 To files.Length - 1
                Return ParseImageLine(files(index).FullName, directoryPath, assembly)
            Next
            Return False

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unlike ScanApplicationImages, this method looks for one exact file name rather than a
    ''' wildcard pattern, and returns False when that file does not exist.
    ''' </summary>
    Friend Shared Function ScanImageFolder(ByRef assembly As ImageModels.ImageEntry) As Boolean

        Try
            Dim directoryPath As String = My.Application.Info.DirectoryPath

            Dim path = String.Format("{0}" & Simplebim.ClassificationAttributeConfigXmlNamePrefix & ".xml", directoryPath)

            If File.Exists(path) Then

                Return ParseImageLine(path, directoryPath, assembly)
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only the first line of the file is used. The caller's reference is replaced once the marker
    ''' field passes, so on a later False the caller may hold a partly filled entry.
    ''' </summary>
    Friend Shared Function ParseImageLine(fileName As String, directory As String, ByRef assembly As ImageModels.ImageEntry) As Boolean
        Dim line As String = String.Empty

        Try


            Using sr As StreamReader = File.OpenText(fileName)
                line = sr.ReadLine()

            End Using

            If String.IsNullOrEmpty(line) Then
                Return False
            End If

            ' After the tags are stripped, "</string>" acts as the field separator. For example,
            ' "<string>MD5</string><string>a</string>" becomes "MD5</string>a</string>" and splits
            ' into {"MD5", "a", ""}.
            Dim str() As String = New App.Crypto.Keys.TripleDesKeyProvider().DecryptString(line).Replace("<string>", String.Empty).Split({"</string>"}, StringSplitOptions.None)

            ' The first field must be the literal "MD5". Any other value rejects the record before
            ' the target is touched.
            If str(0) <> "MD5" Then
                Return False
            End If

            assembly = New ImageModels.ImageEntry() With {.Caption = str(1)}

            Dim language As String = str(2)

            Dim tempString As String = str(3).ToUpper

            ' The fourth field is uppercased before being compared with Tools.GetMD5 of the image
            ' path (directory plus third field). A mismatch stops before the image is loaded.
            If Tools.GetMD5(String.Format("{0}{1}", directory, language), False) <> tempString Then
                Return False
            End If

            assembly.Picture = Drawing.Image.FromFile(String.Format("{0}{1}", directory, language))

            assembly.Hash = str(4)

            ' Image records have five fixed fields, so their lists start at index 5.
            Return ReadRevisionNodes(str, 5, assembly)

        Catch ex As Exception

            Return False
        End Try

    End Function

    ''' <summary>
    ''' Fields 1 to 5 map to Name, Language, Level and the two masks. Too few fields, or a
    ''' non-numeric Level, raise an exception, and the method returns False.
    ''' </summary>
    Friend Shared Function ParseRuleLine(fileName As String, directory As String, ByRef assembly As ScanRules.ScanRule) As Boolean

        Dim line As String = String.Empty

        Try
            Using sr As StreamReader = File.OpenText(fileName)
                line = sr.ReadLine()
            End Using

            If String.IsNullOrEmpty(line) Then
                Return False
            End If

            Dim str() As String = New App.Crypto.Keys.TripleDesKeyProvider().DecryptString(line).Replace("<string>", String.Empty).Split({"</string>"}, StringSplitOptions.None)

            If str(0) <> "MD5" Then
                Return False
            End If


            assembly = New ScanRules.ScanRule()

            assembly.Name = str(1)

            assembly.Language = str(2)

            assembly.Level = CInt(str(3))

            assembly.ParseFirstMask(str(4))

            assembly.ParseSecondMask(str(5))

            ' Rule records have six fixed fields, so their lists start at index 6.
            Return ReadRevisionNodes(str, 6, assembly)

        Catch ex As Exception

            Return False
        End Try

    End Function

    ''' <summary>
    ''' Each list is stored as a count followed by that many entries. For example, with startIndex 5
    ''' and fields {"2", "a", "b", "1", "c"} from index 5, Items gets a and b and Names gets c. A
    ''' count of 0 puts the next count at startIndex + 1.
    ''' </summary>
    Private Shared Function ReadRevisionNodes(str() As String, startIndex As Integer, nodeCategory As App.StringLists.StringListHolder) As Boolean

        Try
            Dim count = CType(str(startIndex), Integer)

            For index = 1 To count
                nodeCategory.GetItems().Add(str(startIndex + index))
            Next

            Dim page = CType(str(startIndex + count + 1), Integer)

            For index = 1 To page
                nodeCategory.GetNames().Add(str(startIndex + count + 1 + index))
            Next

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

End Class
End Namespace
Namespace ScanRules
''' <summary>
''' Holds one decoded rule. Two mode/mask pairs are filled from fields 4 and 5 of the record.
''' </summary>
Friend Class ScanRule
    Inherits App.StringLists.StringListHolder

    Friend Property Name As String
    Friend Property Language As String
    Friend Property Level As Integer


    Friend Sub ParseFirstMask(str As String)
        ' Mode is a property passed ByRef, so Visual Basic copies the value back into it when
        ' FillProperty returns.
        FillProperty(str, Mode, FirstMask)
    End Sub

    Friend Property Mode As ScanMode
    Friend Property FirstMask As New List(Of Boolean)

    Friend Sub ParseSecondMask(str As String)
        FillProperty(str, SecondMode, SecondMask)
    End Sub

    Friend Property SecondMode As ScanMode
    Friend Property SecondMask As New List(Of Boolean)


    ''' <summary>
    ''' Values are set rather than reset, so calling this twice on the same rule appends a second
    ''' set of flags to the mask.
    ''' </summary>
    Private Sub FillProperty(str As String, ByRef modeValue As ScanMode, mask As List(Of Boolean))
        Select Case str
            Case "None"
                modeValue = ScanMode.None
            Case "File"
                modeValue = ScanMode.File
            ' Any text other than "None" or "File" selects Image and is read one flag per
            ' character. For example, "TFX" gives True, False, False, and an empty string gives
            ' Image with no flags.
            Case Else
                modeValue = ScanMode.Image
                For i = 0 To str.Length - 1
                    If str(i) = "T" Then
                        mask.Add(True)
                    Else
                        mask.Add(False)
                    End If
                Next
        End Select
    End Sub
End Class
End Namespace
Namespace ImageModels
''' <summary>
''' Holds one decoded image record. Caption, Picture and Hash come from the fixed fields, and the
''' inherited lists are filled by ReadRevisionNodes.
''' </summary>
Friend Class ImageEntry
    Inherits App.StringLists.StringListHolder
    Public Property Caption As String
    Friend Property Picture As Drawing.Image
    Friend Property Hash As String
End Class
End Namespace
