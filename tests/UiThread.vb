''' <summary>Runs test code on a thread of its own that pumps Windows Forms messages, as the program's UI thread does.</summary>
Public Module UiThread
    Public Sub Run(action As Action)
        Dim failure As Exception = Nothing
        Dim thread As New Thread(Sub()
                                     Try
                                         action()
                                     Catch ex As Exception
                                         failure = ex
                                     End Try
                                 End Sub)
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        thread.Join()
        If failure IsNot Nothing Then Throw New Exception("UI thread failed: " & failure.Message, failure)
    End Sub

    ''' <summary>Pumps messages until the condition holds or the time runs out.</summary>
    Public Function PumpUntil(condition As Func(Of Boolean), Optional timeoutMs As Integer = 20000) As Boolean
        Dim watch = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            If condition() Then Return True
            Thread.Sleep(10)
        Loop While watch.ElapsedMilliseconds < timeoutMs
        Return False
    End Function

    ''' <summary>Points the program's settings folder (LocalApplicationData) at a new temporary folder.</summary>
    Public Function UseTemporarySettingsFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), "whvo-tests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", folder)
        Return folder
    End Function
End Module
