'Jobs of the main window that need no device: start, help, group toggle, compact view, About, Close, Move window.
Public Class WindowTests

    <Fact>
    Public Sub StartRestoresPositionListsPortsAndImagesAndShowsHelp()
        StartDevice("0.15")
        ' ClearImages empties DataFolder of .img files, so the one made next is the only image the
        ' start can report.
        ClearImages()
        ' Makes 100 bytes: the 24-byte header with version 01.24, then 76 bytes of filler.
        MakeImage(IO.Path.Combine(DataFolder, "DH8TWIN TDB Ver   01.24.img"), "TDB", "01.24", 100)
        ' Written before the form exists, so the position asserted below must come from the
        ' registry.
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
                ' Each control's right edge must lie within the client width, so no control is cut
                ' off.
                Assert.All(form.Controls.Cast(Of Control)(), Sub(c) Assert.InRange(c.Right, 0, form.ClientSize.Width))
            End Sub)
    End Sub

    <Fact>
    Public Sub HelpShowsUsage()
        OnWindowThread(
            Sub()
                Dim form As Hauptform = ShowMain()
                ' Clearing the start text lets StartsWith see only what Help writes.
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
                ' One box of the second group is set beforehand; after one double click on
                ' GroupBox2, all eight boxes of that group must be set, so a partly set group is
                ' filled rather than each box inverted.
                form.slot6b.Checked = True
                ' Raise invokes the protected OnDoubleClick, as a real double click would.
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
                ' The rx lamp narrows the window to 630 and the tx lamp widens it back to 907.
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
                ' The About box is modal, so the timer fires inside its message loop; clicking OK
                ' closes it and lets the Raise below return.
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
        Dim button As Drawing.Point
        ' The button's place is measured in-process, 20/10 inside its bounds.
        OnWindowThread(Sub() button = ShowMain().exitbut.Bounds.Location + New Drawing.Size(20, 10))
        ' RunProgram starts the window at 150/60, so the click point is offset by that, and a
        ' close without a move must save 150/60 again.
        Dim saved As Drawing.Point = RunProgram("mousemove " & (150 + button.X) & " " & (60 + button.Y) & " click 1")
        Assert.Equal(New Drawing.Point(150, 60), saved)
    End Sub

    <Fact>
    Public Sub DraggingTheBackgroundMovesTheWindow()
        Dim button As Drawing.Point, background As New Drawing.Point(200, 180)
        OnWindowThread(
            Sub()
                Dim form As Hauptform = ShowMain()
                ' The drag must start where no child control lies.
                Assert.Null(form.GetChildAtPoint(background))
                button = form.exitbut.Bounds.Location + New Drawing.Size(20, 10)
            End Sub)
        ' The drag moves the window by 100/50, so the exit button is then clicked at 250/110 plus
        ' its offset.
        Dim saved As Drawing.Point = RunProgram("mousemove " & (150 + background.X) & " " & (60 + background.Y) & " mousedown 1 sleep 1 " &
            "mousemove " & (250 + background.X) & " " & (110 + background.Y) & " sleep 1 mouseup 1 sleep 1 " &
            "mousemove " & (250 + button.X) & " " & (110 + button.Y) & " click 1")
        Assert.Equal(New Drawing.Point(250, 110), saved)
    End Sub
End Class
