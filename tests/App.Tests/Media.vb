Imports System.Diagnostics
Imports System.Globalization
Imports System.IO

''' <summary>
''' Media files made with ffmpeg for the tests, and what ffmpeg and ffprobe read from a file.
''' </summary>
Friend Module Media
    Friend Function NewFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "apptests-" & Path.GetRandomFileName())).FullName
    End Function

    ''' <summary>
    ''' A clip of the test picture (320x240, 25 frames a second) with a tone, in the format its
    ''' extension names.
    ''' </summary>
    Friend Function MakeClip(file As String, seconds As Double) As String
        RunFfmpeg(String.Format(CultureInfo.InvariantCulture,
            "-f lavfi -i testsrc=duration={0}:size=320x240:rate=25 -f lavfi -i sine=duration={0} ""{1}""", seconds, file))
        Return file
    End Function

    Friend Sub RunFfmpeg(arguments As String)
        Run("ffmpeg", "-hide_banner -loglevel error -y " & arguments)
    End Sub

    ''' <summary>
    ''' format_name, duration, and the first video stream's width and height.
    ''' </summary>
    Friend Function Probe(file As String) As Dictionary(Of String, String)
        Dim values As New Dictionary(Of String, String)
        Dim output As String = Run("ffprobe", "-v error -show_entries format=format_name,duration:stream=width,height -of default=nw=1 """ & file & """")
        For Each line As String In output.Split(ControlChars.Lf)
            Dim parts() As String = line.Trim().Split("="c)
            If parts.Length = 2 AndAlso Not values.ContainsKey(parts(0)) AndAlso parts(1) <> "N/A" Then values(parts(0)) = parts(1)
        Next
        Return values
    End Function

    Friend Function Seconds(values As Dictionary(Of String, String)) As Double
        Return Double.Parse(values("duration"), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' True when every frame of the file decodes without an error.
    ''' </summary>
    Friend Function Decodes(file As String) As Boolean
        Return Run("ffmpeg", "-v error -xerror -i """ & file & """ -f null -", True) = ""
    End Function

    ''' <summary>
    ''' The brightness (0 to 255) of the file's first frame, shrunk to one pixel.
    ''' </summary>
    Friend Function FirstFrameLuma(file As String) As Integer
        Using p As Process = Start("ffmpeg", "-v error -i """ & file & """ -frames:v 1 -vf scale=1:1 -pix_fmt gray -f rawvideo -")
            Dim luma As Integer = p.StandardOutput.BaseStream.ReadByte()
            p.WaitForExit()
            Return luma
        End Using
    End Function

    ''' <summary>
    ''' The program's standard output, or with errors True its error output.
    ''' </summary>
    Private Function Run(program As String, arguments As String, Optional errors As Boolean = False) As String
        Using p As Process = Start(program, arguments)
            Dim output As String = p.StandardOutput.ReadToEnd()
            Dim errorText As String = p.StandardError.ReadToEnd()
            p.WaitForExit()
            If errors Then Return errorText.Trim() & If(p.ExitCode = 0, "", " exit " & p.ExitCode)
            If p.ExitCode <> 0 Then Throw New InvalidOperationException(program & " " & arguments & ": " & errorText)
            Return output
        End Using
    End Function

    Private Function Start(program As String, arguments As String) As Process
        Return Process.Start(New ProcessStartInfo(program, arguments) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
    End Function
End Module
