''' <summary>
''' Runs test code on one thread that pumps Windows Forms messages, as the program's UI thread does.
''' All tests share it: Mono posts every await's continuation to the first thread that made a form.
''' </summary>
Public Module UiThread
    Private ReadOnly Work As New System.Collections.Concurrent.BlockingCollection(Of Action)()
    Private ReadOnly Worker As Thread = StartWorker()

    Private Function StartWorker() As Thread
        Dim worker As New Thread(Sub()
                                     For Each action In Work.GetConsumingEnumerable()
                                         action()
                                     Next
                                 End Sub) With {.IsBackground = True}
        worker.SetApartmentState(ApartmentState.STA)
        worker.Start()
        Return worker
    End Function

    Public Sub Run(action As Action)
        Dim failure As Exception = Nothing
        Using finished As New ManualResetEventSlim()
            Work.Add(Sub()
                         Try
                             action()
                         Catch ex As Exception
                             failure = ex
                         Finally
                             finished.Set()
                         End Try
                     End Sub)
            finished.Wait()
        End Using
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
