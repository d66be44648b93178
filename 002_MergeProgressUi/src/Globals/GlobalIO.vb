Imports System.IO

Namespace Globals
''' <summary>
''' The program's log file (LogFile, in the user's local application data folder) and its error
''' reports.
''' </summary>
Public Class GlobalIO
    Private Shared ReadOnly _lock As New Object

    Public Shared ReadOnly LogFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), Globals.AppTitle, "Log.txt")

    ''' <summary>
    ''' Appends one line with its time. Any thread may write; a log that cannot be written is
    ''' left out.
    ''' </summary>
    Public Shared Sub WriteLog(data As String)
        Try
            SyncLock _lock
                Directory.CreateDirectory(Path.GetDirectoryName(LogFile))
                File.AppendAllText(LogFile, String.Format("{0:yyyy-MM-dd HH:mm:ss.fff} {1}{2}", DateTime.Now, data, Environment.NewLine))
            End SyncLock
        Catch ex As IOException
        Catch ex As UnauthorizedAccessException
        End Try
    End Sub

    ''' <summary>
    ''' Logs the error and tells the user.
    ''' </summary>
    Public Shared Sub ShowErrorReporter(text As String, ex As Exception)
        WriteLog(text & Environment.NewLine & ex.ToString())
        UtilityClasses.MessageBoxExLib.MessageBoxExWrapper.Show(Nothing, text & Environment.NewLine & ex.Message, Globals.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' True when a file can be written to the folder, read back and deleted.
    ''' </summary>
    Public Shared Function CanReadWritePossible(folder As String) As Boolean
        Dim probe As String = Path.Combine(folder, Path.GetRandomFileName())
        Try
            File.WriteAllText(probe, "probe")
            Dim readBack As String = File.ReadAllText(probe)
            File.Delete(probe)
            Return readBack = "probe"
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
End Namespace
