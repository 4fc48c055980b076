''' <summary>Short test clips made with Debian's ffmpeg from its lavfi sources, in a temporary folder.</summary>
Public Module Clips
    ''' <summary>
    ''' Each call makes a folder under the temp path with a new GUID in its name, so tests never
    ''' share clip files.
    ''' </summary>
    Public Function NewFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), "whvo-clips-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Public Function Make(folder As String, name As String, seconds As Double, withAudio As Boolean) As String
        Dim output = Path.Combine(folder, name)
        Dim audio = If(withAudio, $" -f lavfi -i sine=frequency=440:duration={seconds} -c:a aac", "")
        ' The video is testsrc2 at 320x240 and 25 fps for the given seconds. When audio is wanted,
        ' a 440 Hz sine of the same length is added as AAC. H.264 in yuv420p gives an ordinary
        ' MP4.
        Dim args = $"-hide_banner -loglevel error -y -f lavfi -i testsrc2=size=320x240:rate=25:duration={seconds}{audio} -c:v libx264 -pix_fmt yuv420p ""{output}"""
        Using proc = Process.Start(New ProcessStartInfo("/usr/bin/ffmpeg", args) With {.UseShellExecute = False})
            proc.WaitForExit()
            ' A nonzero exit means there is no usable clip, so the test stops here and does not go
            ' on to probe a missing file.
            If proc.ExitCode <> 0 Then Throw New InvalidOperationException("ffmpeg could not make " & name)
        End Using
        Return output
    End Function
End Module
