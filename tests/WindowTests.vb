'Jobs of the main window that need no device: start, help, group toggle, compact view, About, Close.
Public Class WindowTests

    <Fact>
    Public Sub StartRestoresPositionListsPortsAndImagesAndShowsHelp()
        StartDevice("0.15")
        ClearImages()
        MakeImage(IO.Path.Combine(DataFolder, "DH8TWIN TDB Ver   01.24.img"), "TDB", "01.24", 100)
        My.Computer.Registry.SetValue(Key, "left", 123)
        My.Computer.Registry.SetValue(Key, "top", 45)
        OnWindowThread(
            Sub()
                Dim form As Hauptform = ShowMain()
                Assert.Equal("DH8Twin updater", form.Text)
                Assert.Equal(New Drawing.Point(123, 45), form.Location)
                Assert.Contains("/dev/ttyUSB0", form.comportbox.Items.Cast(Of String)())
                Assert.Equal("/dev/ttyUSB0", form.SP1.PortName)
                Assert.Contains("File Found: DH8TWIN TDB Ver   01.24.img", form.Infotext.Text)
                Assert.Contains("Load Firmware: Lädt Kartenfirmware von locale Datenträger", form.Infotext.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub HelpShowsUsage()
        OnWindowThread(
            Sub()
                Dim form As Hauptform = ShowMain()
                form.Infotext.Text = ""
                form.Helpbut.PerformClick()
                Assert.StartsWith("-----------------------" & vbCrLf & "bedienung:", form.Infotext.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub DoubleClickOnAFrameTogglesItsGroup()
        OnWindowThread(
            Sub()
                Dim form As Hauptform = ShowMain()
                form.slot6b.Checked = True
                Raise(form.GroupBox3, "OnDoubleClick", EventArgs.Empty)
                Dim first() As CheckBox = {form.slot1, form.slot1b, form.slot2, form.slot2b, form.slot3, form.slot3b, form.slot4, form.slot4b}
                Assert.All(first, Sub(box) Assert.True(box.Checked))
                Raise(form.GroupBox3, "OnDoubleClick", EventArgs.Empty)
                Assert.All(first, Sub(box) Assert.False(box.Checked))
                Raise(form.GroupBox2, "OnDoubleClick", EventArgs.Empty)
                Dim second() As CheckBox = {form.slot5, form.slot5b, form.slot6, form.slot6b, form.slot7, form.slot7b, form.slot8, form.slot8b}
                Assert.All(second, Sub(box) Assert.True(box.Checked))
            End Sub)
    End Sub

    <Fact>
    Public Sub DoubleClickOnALampTogglesCompactView()
        OnWindowThread(
            Sub()
                Dim form As Hauptform = ShowMain()
                Raise(form.lightbulbrx, "OnDoubleClick", EventArgs.Empty)
                Assert.Equal(630, form.Width)
                Raise(form.lightbulbtx, "OnDoubleClick", EventArgs.Empty)
                Assert.Equal(907, form.Width)
            End Sub)
    End Sub

    <Fact>
    Public Sub Label3OpensTheAboutBoxAndOkClosesIt()
        OnWindowThread(
            Sub()
                Dim form As Hauptform = ShowMain()
                Dim seen As String = Nothing
                Answer(Sub(box)
                           seen = CType(box, AboutBox1).LabelProductName.Text & " " & CType(box, AboutBox1).LabelVersion.Text
                           CType(box, AboutBox1).OKButton.PerformClick()
                       End Sub)
                Raise(form.Label3, "OnClick", EventArgs.Empty)
                'My.Application.Info describes the program that runs: here the test runner
                Assert.Equal(My.Application.Info.ProductName & " Version " & My.Application.Info.Version.ToString(), seen)
            End Sub)
    End Sub

    <Fact>
    Public Sub CloseEndsTheProgramAndSavesThePosition()
        Dim home As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
        Dim values As String = IO.Path.Combine(home, ".mono/registry/CurrentUser/software/dh8twin/values.xml")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(values))
        IO.File.WriteAllText(values, "<values>" & vbLf & "<value name=""left"" type=""int"">150</value>" & vbLf & "<value name=""top"" type=""int"">60</value>" & vbLf & "</values>")
        Dim button As Drawing.Point
        OnWindowThread(Sub() button = ShowMain().exitbut.Bounds.Location + New Drawing.Size(20, 10))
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
            Process.Start("xdotool", "mousemove " & (150 + button.X) & " " & (60 + button.Y) & " click 1").WaitForExit()
            Assert.True(program.WaitForExit(20000))
        Finally
            If Not program.HasExited Then program.Kill()
        End Try
        Dim saved As XElement = XElement.Load(values)
        Assert.Equal("150", saved.Elements("value").First(Function(v) v.@name = "left").Value)
        Assert.Equal("60", saved.Elements("value").First(Function(v) v.@name = "top").Value)
    End Sub
End Class
