'What the tests share: the shown main window, the device stand-in, dialogs answered by the test.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Harness
    Public Const Key As String = "HKEY_CURRENT_USER\SOFTWARE\DH8Twin"
    Public ReadOnly DataFolder As String = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData
    Private Device As Process
    Public DeviceLog As New Text.StringBuilder

    'runs a test on a thread of its own, as the program's window thread, and disposes the windows it left
    Public Sub OnWindowThread(ByVal test As Action)
        Dim failure As Exception = Nothing
        Dim thread As New Threading.Thread(
            Sub()
                Try
                    test()
                Catch ex As Exception
                    failure = ex
                End Try
                For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    f.Dispose()
                Next
            End Sub)
        thread.SetApartmentState(Threading.ApartmentState.STA)
        thread.Start()
        thread.Join()
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    'the device stand-in on /dev/ttyUSB0: base unit version, then position=type/version for each card
    Public Sub StartDevice(ByVal ParamArray config() As String)
        StopDevice()
        DeviceLog.Clear()
        Device = New Process()
        Device.StartInfo = New ProcessStartInfo("socat", "pty,raw,echo=0,link=/dev/ttyUSB0 ""EXEC:mono " &
            Environment.GetEnvironmentVariable("DH8TWIN_DEVICE") & " " & Join(config) & """") With
            {.UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True}
        AddHandler Device.ErrorDataReceived, Sub(sender, e)
                                                 SyncLock DeviceLog
                                                     DeviceLog.AppendLine(e.Data)
                                                 End SyncLock
                                             End Sub
        Device.Start()
        Device.BeginErrorReadLine()
        WaitFor(Function() IO.File.Exists("/dev/ttyUSB0"), 10)
        My.Computer.Registry.SetValue(Key, "comport", "/dev/ttyUSB0")
    End Sub

    Public Sub StopDevice()
        If Device Is Nothing Then Return
        If Not Device.HasExited Then Device.Kill()
        Device.WaitForExit()
        WaitFor(Function() Not IO.File.Exists("/dev/ttyUSB0"), 10)
        Device = Nothing
    End Sub

    Public Function DeviceSaid() As String
        SyncLock DeviceLog
            Return DeviceLog.ToString()
        End SyncLock
    End Function

    Public Sub WaitFor(ByVal condition As Func(Of Boolean), ByVal seconds As Double)
        Dim until As Date = Now.AddSeconds(seconds)
        While Not condition() And Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
    End Sub

    Public Function ShowMain() As Hauptform
        Dim form As New Hauptform()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    'raises a control's event as Windows Forms does (OnDoubleClick, OnClick, OnMouseUp, ...), or calls a private method
    Public Sub Raise(ByVal target As Object, ByVal method As String, ByVal ParamArray args() As Object)
        Dim info As Reflection.MethodInfo = target.GetType().GetMethod(method,
            Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public)
        Try
            info.Invoke(target, args)
        Catch ex As Reflection.TargetInvocationException
            Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
        End Try
    End Sub

    'answers the modal dialogs that a job opens: the handler gets each open window other than the main one
    Public Function Answer(ByVal handler As Action(Of Form)) As Timer
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       If Not TypeOf f Is Hauptform AndAlso f.Visible Then handler(f)
                                   Next
                               End Sub
        timer.Start()
        Return timer
    End Function

    'the text of a message box (Mono draws it: it is kept in a field of its window)
    Public Function MessageText(ByVal box As Form) As String
        Dim field As Reflection.FieldInfo = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Return If(field Is Nothing, box.Text, CStr(field.GetValue(box)))
    End Function

    'an image as Load firmware expects it: 24 bytes of header with the version at offsets 19..23
    Public Function MakeImage(ByVal path As String, ByVal type As String, ByVal version As String, ByVal size As Integer) As String
        Dim bytes(size - 1) As Byte
        Dim header As String = (type & " TorleNia Ver").PadRight(19) & version
        Text.Encoding.ASCII.GetBytes(header, 0, 24, bytes, 0)
        For I As Integer = 24 To size - 1
            bytes(I) = CByte(I Mod 251)
        Next
        IO.File.WriteAllBytes(path, bytes)
        Return path
    End Function

    'starts the built program at 150/60 with a registry of its own, waits for its window, lets xdotool act
    'on it, and returns the position that the program saved when it ended
    Public Function RunProgram(ByVal actions As String) As Drawing.Point
        Dim home As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
        Dim values As String = IO.Path.Combine(home, ".mono/registry/CurrentUser/software/dh8twin/values.xml")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(values))
        IO.File.WriteAllText(values, "<values>" & vbLf & "<value name=""left"" type=""int"">150</value>" & vbLf & "<value name=""top"" type=""int"">60</value>" & vbLf & "</values>")
        Dim start As New ProcessStartInfo("mono", """" & GetType(Hauptform).Assembly.Location & """") With {.UseShellExecute = False}
        start.EnvironmentVariables("HOME") = home
        Dim program As Process = Process.Start(start)
        Try
            WaitFor(Function()
                        Dim search As Process = Process.Start(New ProcessStartInfo("xdotool", "search --name ""DH8Twin updater""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                        search.WaitForExit()
                        Return search.ExitCode = 0
                    End Function, 30)
            Threading.Thread.Sleep(1000)
            Process.Start("xdotool", actions).WaitForExit()
            Assert.True(program.WaitForExit(20000))
        Finally
            If Not program.HasExited Then program.Kill()
        End Try
        Dim saved As XElement = XElement.Load(values)
        Return New Drawing.Point(CInt(saved.Elements("value").First(Function(v) v.@name = "left").Value),
                                 CInt(saved.Elements("value").First(Function(v) v.@name = "top").Value))
    End Function

    Public Sub ClearImages()
        IO.Directory.CreateDirectory(DataFolder)
        For Each f As String In IO.Directory.GetFiles(DataFolder, "*.img")
            IO.File.Delete(f)
        Next
    End Sub
End Module
