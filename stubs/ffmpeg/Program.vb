' Stand-in for the Windows builds of ffmpeg.exe and ffprobe.exe that the program expects in bin/.
' It replaces itself (execv) with Debian's /usr/bin/ffmpeg or /usr/bin/ffprobe, chosen by its own
' file name, so the arguments, standard streams, exit code and a Kill all reach the real program.
Imports System.IO
Imports System.Runtime.InteropServices

Module Program
    <DllImport("libc", SetLastError:=True)>
    Private Function execv(path As String, argv As String()) As Integer
    End Function

    Function Main(args As String()) As Integer
        Dim name As String = Path.GetFileNameWithoutExtension(Reflection.Assembly.GetEntryAssembly().Location).ToLowerInvariant()
        Dim target As String = "/usr/bin/" & If(name = "ffprobe", "ffprobe", "ffmpeg")
        Dim argv(args.Length + 1) As String
        argv(0) = target
        Array.Copy(args, 0, argv, 1, args.Length)
        argv(args.Length + 1) = Nothing
        execv(target, argv)
        Console.Error.WriteLine("{0}: cannot start {1} (errno {2})", name, target, Marshal.GetLastWin32Error())
        Return 127
    End Function
End Module
