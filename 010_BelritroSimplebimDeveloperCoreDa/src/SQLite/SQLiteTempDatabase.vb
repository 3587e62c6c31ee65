' Keeps a single SQLite connection to a file in the temp folder for buffering data from background
' threads. The connection is opened in the constructor and used through GetConnection. Writes are
' grouped by StartTransaction and CommitTransaction. ReleaseConnection commits any open
' transaction, closes the connection and sets interruptRequest; after that, GetConnection returns
' Nothing and the transaction methods return False. CleanUpStaleFiles separately deletes leftover
' .sqlite files when no other windowed instance of the same process is running.
Imports System.Data.SQLite
Imports System.IO
Imports System.Runtime.CompilerServices

Namespace SQLite
    ''' <summary>
    ''' Used in background threads to buffer data
    ''' </summary>
    Public Class SQLiteTempDatabase
        Dim cnnString As String

        Dim __connection As SQLiteConnection

        Dim sqlTrans As SQLiteTransaction

        ''' <summary>
        ''' Set when the connection has been released
        ''' </summary>
        Dim interruptRequest As Boolean

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub New()

            ' The returned text is joined directly to "temp.sqlite" with no separator added, so
            ' the file name is that text followed by temp.sqlite.
            cnnString = Cube.GetTempFile(Nothing)

            __connection = New SQLiteConnection

            Dim sb As New System.Text.StringBuilder
            sb.Append(String.Format("Data Source={0}temp.sqlite;", cnnString))
            ' With these two settings, SQLite neither waits for data to reach the disk nor keeps a
            ' rollback journal.
            sb.Append("Synchronous=Off;")
            sb.Append("Journal Mode=Off;")

            sb.Append("Page Size=4096;")

            sb.Append("Temp Store=Memory;")

            sb.Append("Version=3;")
            sb.Append("Pooling=True;")

            __connection.ConnectionString = sb.ToString
            ' The connection stays open from here until ReleaseConnection.
            __connection.Open()

        End Sub

        ''' <summary>
        ''' Returns False only if creating a connection object throws. The object is never opened.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Shared Function TestSetup() As Boolean
            Dim x As SQLiteConnection
            Try
                x = New SQLiteConnection()
                Return True
            Catch ex As Exception
                x = Nothing
                Return False
            End Try
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub CleanUpStaleFiles()
            Dim noOtherInstance As Boolean = True
            Dim myself = Process.GetCurrentProcess()

            ' Cleanup is skipped entirely when the current process has this name.
            If myself.ProcessName = "azureUtility.vshost" Then
                Return
            End If

            For Each suspect In Process.GetProcesses()
                If suspect.Id = myself.Id Then
                    Continue For
                End If

                ' Processes without a main window are ignored. Only another windowed process with
                ' the same name counts as another instance and prevents deletion.
                If suspect.MainWindowHandle.ToInt32 = 0 Then
                    Continue For
                End If

                If suspect.ProcessName <> myself.ProcessName Then
                    Continue For
                End If

                noOtherInstance = False
                Exit For
            Next

            If noOtherInstance Then
                Dim tempDir As New DirectoryInfo(Cube.GetTempFolder(False))
                If tempDir.Exists Then
                    ' Only files directly in the temp folder are checked, not subfolders.
                    Dim rootFiles As FileInfo() = tempDir.GetFiles
                    For Each file In rootFiles
                        If file.Extension = ".sqlite" Then
                            ' Delete failures are ignored, for example on a file still in use, so
                            ' the loop continues with the remaining files.
                            Try
                                file.Delete()
                            Catch ex As Exception
                            End Try
                        End If
                    Next
                End If
            End If

        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Function GetConnection() As SQLiteConnection
            ' Once ReleaseConnection has run, callers get Nothing instead of the disposed
            ' connection.
            If Me.interruptRequest Then
                Return Nothing
            End If
            Return __connection
        End Function

        ''' <summary>
        ''' Sets transaction as started and allows transaction to be closed
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function StartTransaction() As Boolean

            If Me.interruptRequest Then
                Return False
            End If
            Dim connection As SQLiteConnection = Me.GetConnection()
            ' A second call while a transaction is open keeps the existing one, logs a warning and
            ' still returns True.
            If Me.sqlTrans Is Nothing Then
                Me.sqlTrans = __connection.BeginTransaction()
                Return True
            End If
            Application.ReportWarning("SQLite transaction is already running.")
            Return True
        End Function

        ''' <summary>
        ''' Gets whether an SQLite transaction is running
        ''' </summary>
        Public ReadOnly Property IsInTransaction As Boolean
            <MethodImpl(MethodImplOptions.NoInlining)>
            Get
                Return Me.sqlTrans IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Informs the database connection that new data has been saved
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function CommitTransaction() As Boolean

            If Me.interruptRequest Then
                Return False
            End If
            ' Returns False when no transaction is open, so a commit without a matching start is
            ' reported rather than thrown.
            If sqlTrans IsNot Nothing Then
                sqlTrans.Commit()
                sqlTrans.Dispose()
                sqlTrans = Nothing
                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Commits a running transaction and closes the connection
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub ReleaseConnection()

            ' An open transaction is committed first so that buffered writes are kept before the
            ' connection closes.
            If Me.IsInTransaction Then
                Me.CommitTransaction()
            End If
            __connection.Close()
            __connection.Dispose()
            __connection = Nothing
            ' Setting this flag makes GetConnection, StartTransaction, CommitTransaction and
            ' IsClosed reflect the released state.
            Me.interruptRequest = True
        End Sub

        Public ReadOnly Property IsClosed As Boolean
            <MethodImpl(MethodImplOptions.NoInlining)>
            Get
                Return Me.interruptRequest
            End Get
        End Property

    End Class
End Namespace
