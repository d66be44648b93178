Imports System.IO
Imports FFMPEGWrapper

Namespace RecordingManager
''' <summary>
''' Recovers recordings that were left unfinished (the recorder ended before it closed the file):
''' ffmpeg reads each file as far as it can be read and copies its streams unchanged into a new,
''' closed file of the same kind in the working folder. BuildRecoveryGraph plans one such copy a
''' file, StartRecovery runs them and then raises RecoveryOfFileCompleted with the new files.
''' </summary>
Public Class RecoverFiles
    Implements IDisposable

    Public Event RecoveryOfFileCompleted(recoveredFiles As List(Of String))

    Public Property FilesToRecover As List(Of String)

    ''' <summary>
    ''' The profiles the recordings were made with. ffmpeg takes the streams' formats from the files
    ''' themselves, so they are not needed here.
    ''' </summary>
    Public Property ListOfPRXFiles As List(Of String)

    Public WriteOnly Property SetWorkingFolder As String
        Set(value As String)
            _workingFolder = value
        End Set
    End Property

    Public ReadOnly Property ListOfRecoveredFiles As List(Of String) = New List(Of String)

    Private ReadOnly _formats As New Dictionary(Of String, Format)(StringComparer.OrdinalIgnoreCase) From {
        {".wmv", Format.WMV}, {".asf", Format.WMV}, {".wma", Format.WMV}, {".avi", Format.AVI}, {".webm", Format.WEBM},
        {".mpg", Format.MPEG}, {".mov", Format.MOV}, {".mp4", Format.MP4}}
    Private _workingFolder As String
    Private _copies As List(Of CutRequest)
    Private ReadOnly _ffmpeg As New FfmpegHelper
    Private _stopped As Boolean

    ''' <summary>
    ''' Plans a copy for each named file of a kind ffmpeg can write, under a name not yet taken in
    ''' the working folder (name, name1, name2, ...). -1 when there is no such file or no working
    ''' folder.
    ''' </summary>
    Public Function BuildRecoveryGraph() As Integer
        _copies = New List(Of CutRequest)
        If FilesToRecover Is Nothing OrElse String.IsNullOrEmpty(_workingFolder) OrElse Not Directory.Exists(_workingFolder) Then Return -1

        Dim planned As New List(Of String)
        For Each recording As String In FilesToRecover
            Dim extension As String = Path.GetExtension(recording)
            If Not File.Exists(recording) OrElse Not _formats.ContainsKey(extension) Then
                Globals.GlobalIO.WriteLog("Not recoverable: " & recording)
                Continue For
            End If
            Dim name As String = Path.GetFileNameWithoutExtension(recording)
            Dim output As String = Path.Combine(_workingFolder, name & extension)
            Dim counter As Integer = 0
            While File.Exists(output) OrElse planned.Contains(output)
                counter += 1
                output = Path.Combine(_workingFolder, name & counter & extension)
            End While
            planned.Add(output)
            _copies.Add(New CutRequest With {.InputFile = recording, .OutputFile = output,
                        .OutputSettings = New FormatSettings With {.Format = _formats(extension), .VideoCompressor = "copy", .AudioCompressor = "copy"}})
        Next
        Return If(_copies.Count = 0, -1, 0)
    End Function

    ''' <summary>
    ''' Runs the planned copies one after another. A copy that fails leaves no file. -1 when no file
    ''' was recovered.
    ''' </summary>
    Public Function StartRecovery() As Integer
        If _copies Is Nothing Then Return -1
        _stopped = False
        For Each copy As CutRequest In _copies
            If _stopped Then Exit For
            If _ffmpeg.StartCut(copy) Then
                ListOfRecoveredFiles.Add(copy.OutputFile)
            Else
                Globals.GlobalIO.WriteLog("Recovery failed: " & copy.InputFile)
                If File.Exists(copy.OutputFile) Then File.Delete(copy.OutputFile)
            End If
        Next
        If _stopped Then Return 0
        RaiseEvent RecoveryOfFileCompleted(ListOfRecoveredFiles)
        Return If(ListOfRecoveredFiles.Count = 0, -1, 0)
    End Function

    ''' <summary>
    ''' Stops the running copy and skips the rest.
    ''' </summary>
    Public Function StopRecovery() As Integer
        _stopped = True
        _ffmpeg.InterruptOperation()
        Return 0
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _ffmpeg.Dispose()
    End Sub
End Class
End Namespace
