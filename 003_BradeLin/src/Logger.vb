' Appends timestamped lines to PhidgetsIO\PhidgetsIO.log under the application folder. It writes
' only when LoggingOn is set or the caller passes Override, and a shared lock keeps writers on
' different threads apart. CopyAndDeleteCurrentLog keeps the current log as
' PhidgetsIO_Last_Run.log and then removes it.
Imports System.Threading

Public NotInheritable Class Logger
    Private Shared ReadOnly _locker As New Object()
    Private Shared _logFilePath As String = ""

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Any exception here is swallowed, so logging never throws into the caller.
    ''' </summary>
    Public Shared Sub Log(ByVal logMessage As String, Optional ByVal Override As Boolean = False)
        Try
            If IsNothing(Override) Then Override = False
            If LoggingOn Or Override Then
                _logFilePath = IO.Path.Combine(My.Application.Info.DirectoryPath, "PhidgetsIO\PhidgetsIO.log")
                WriteToLog(logMessage, _logFilePath)
            End If
        Catch ex As Exception
        End Try
    End Sub


    Private Shared Sub WriteToLog(ByVal logMessage As String, logFilePath As String)
        Try
            SyncLock _locker
                ' Writes the long time string, " : ", the message and then the newline, so each
                ' entry ends on its own line.
                IO.File.AppendAllText(logFilePath, String.Format("{1} : {2}{0}",
                                      Environment.NewLine,
                                      DateTime.Now.ToLongTimeString(),
                                      logMessage))
            End SyncLock
        Catch ex As Exception
            ' A failed write shows a message box, and that entry is lost.
            MsgBox("Error in appending to log: " + ex.Message)
        End Try
    End Sub

    Public Shared Sub CopyAndDeleteCurrentLog()
        Try
            _logFilePath = IO.Path.Combine(My.Application.Info.DirectoryPath, "PhidgetsIO\PhidgetsIO.log")
            Dim _logFileDestination As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "PhidgetsIO\PhidgetsIO.log")
            ' The copy overwrites any earlier Last_Run file. If the current log does not exist,
            ' the copy throws and the catch skips both deletes.
            My.Computer.FileSystem.CopyFile(_logFilePath, IO.Path.Combine(My.Application.Info.DirectoryPath, "PhidgetsIO\PhidgetsIO_Last_Run.log"), True)
            Thread.Sleep(300)
            My.Computer.FileSystem.DeleteFile(_logFilePath)
            Thread.Sleep(300)
            My.Computer.FileSystem.DeleteFile(_logFileDestination)
        Catch ex As Exception
        End Try
    End Sub
End Class
