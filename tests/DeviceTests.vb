'Jobs that talk to the base unit, through the shown main window and the device stand-in.
Public Class DeviceTests

    <Fact>
    Public Sub ChoosingAPortStoresItAndTheNextJobUsesIt()
        ' The device program takes the base unit's version, then position=type/version for each
        ' card. Here that is base 0.12 with a TDB card at position 1, slot1.
        StartDevice("0.12", "1=TDB/01.20")
        ' A different port is stored first, so the assertion below shows that choosing in the box
        ' writes the registry at once, before any job runs.
        My.Computer.Registry.SetValue(Key, "comport", "com1")
        OnWindowThread(
            Sub()
                Dim form As Hauptform = ShowMain()
                form.comportbox.SelectedItem = "/dev/ttyUSB0"
                Assert.Equal("/dev/ttyUSB0", My.Computer.Registry.GetValue(Key, "comport", ""))
                form.slot1.Checked = True
                form.SetSlots.PerformClick()
                ' tx10 has bit &H10 set and low nibble 0, which the device turns into routed
                ' position 1. The mask of 1 in the same line shows an earlier command had already
                ' set slot1's bit.
                Assert.Contains("base tx10: mask 1 routed 1", DeviceSaid())
            End Sub)
    End Sub

    <Fact>
    Public Sub SetSlotsOnAnOlderBaseUnitSendsMasksAndRoutesTheFirstPosition()
        StartDevice("0.12")
        OnWindowThread(
            Sub()
                Dim form As Hauptform = ShowMain()
                form.slot2.Checked = True
                form.slot5b.Checked = True
                form.SetSlots.PerformClick()
                ' slot2 is position 3, bit 2, so the low mask byte is 04. slot5b is position 10,
                ' bit 9, which is bit 1 of the high byte, so uh02 makes the mask &H204.
                Assert.Contains("base ul04: mask 4 routed 0", DeviceSaid())
                Assert.Contains("base uh02: mask 204 routed 0", DeviceSaid())
                ' tx12 routes position (&H12 And &HF) + 1 = 3, which is slot2, the lower of the
                ' two checked positions.
                Assert.Contains("base tx12: mask 204 routed 3", DeviceSaid())
            End Sub)
    End Sub

    <Fact>
    Public Sub SetSlotsOnBaseUnit13SendsSAndThreeBytes()
        StartDevice("0.15")
        OnWindowThread(
            Sub()
                Dim form As Hauptform = ShowMain()
                form.BasisSoft13.Checked = True
                form.slot4b.Checked = True
                form.slot8b.Checked = True
                form.SetSlots.PerformClick()
                ' slot4b and slot8b are positions 8 and 16, bits 7 and 15, giving mask &H8080. S
                ' carries routed position 8 and the mask's high and low bytes as raw characters,
                ' logged as <8><128><128>.
                Assert.Contains("base S<8><128><128>: mask 8080 routed 8", DeviceSaid())
            End Sub)
    End Sub

    <Fact>
    Public Sub QuickShowVersionFindsFtdbCards()
        StartDevice("0.12", "1=FTDB/01.23", "3=TDB/01.20")
        OnWindowThread(
            Sub()
                Dim form As Hauptform = ShowMain()
                form.ShowVersion.PerformClick()
                ' In the device program only the FTDB card answers SINFO. It sends the version
                ' bytes &H01 and &H23, which the label is expected to show as 1.23.
                Assert.Equal("FTDB 1.23", form.slot1alabel.Text)
                Assert.Equal(Drawing.Color.ForestGreen, form.slot1.ForeColor)
                ' slot2 is position 3, a TDB card that stays silent to SINFO, so it gets the
                ' no-connection text and red.
                Assert.Equal(" no con", form.slot2alabel.Text)
                Assert.Equal(Drawing.Color.Red, form.slot2.ForeColor)
                Assert.Contains("slot 1 FTDB ver:1.23", form.Infotext.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub EinzelUpdateSendsTheImageByXModemAndShowVersionReportsIt()
        StartDevice("0.12", "1=TDB/01.20", "3=FTDB/01.23")
        ClearImages()
        ' 3500 bytes go out as four 1024-byte blocks. The device logs the length sent with UPDATE
        ' and reads the version from the received bytes, so this one log line checks both.
        MakeImage(IO.Path.Combine(DataFolder, "DH8TWIN TDB Ver   01.24.img"), "TDB", "01.24", 3500)
        OnWindowThread(
            Sub()
                Dim form As Hauptform = ShowMain()
                form.slot1.Checked = True
                form.SetSlots.PerformClick()
                form.Updatebut.PerformClick()
                Assert.Equal("Update successful!", form.updatelabel.Text)
                Assert.Contains("card 1: flashed 3500 bytes, version 01.24", DeviceSaid())
                Assert.DoesNotContain("rejected", DeviceSaid())
                form.slot2.Checked = True
                ' With quick mode off, the full version query also reaches TDB cards, as slot1's
                ' label shows. That label now reads 01.24, which the device took from the flashed
                ' image.
                form.ShowVersionQuickBut.Checked = False
                Raise(form, "GetVersion", "", True)
                Assert.Equal("TDB  01.24", form.slot1alabel.Text)
                Assert.Equal("FTDB 01.23", form.slot2alabel.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub EinzelUpdateWithoutAnImageAsksForOneAndFails()
        StartDevice("0.12", "1=TDB/01.20")
        ClearImages()
        OnWindowThread(
            Sub()
                Dim form As Hauptform = ShowMain()
                Dim seen As New List(Of String)
                ' Every dialog the job shows is recorded and then closed, so the job runs to its
                ' end without a user.
                Answer(Sub(dialog)
                           seen.Add(MessageText(dialog))
                           dialog.Close()
                       End Sub)
                form.slot1.Checked = True
                form.SetSlots.PerformClick()
                form.Updatebut.PerformClick()
                Assert.Equal("Update Failed!", form.updatelabel.Text)
                Assert.Equal("File not found!", seen.Last())
                Assert.Equal(2, seen.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub CancelStopsTheTransfer()
        StartDevice("0.12", "1=FTDB/01.20")
        ClearImages()
        ' At 100000 bytes the transfer needs 98 blocks, long enough for the timer to act while it
        ' is still running.
        MakeImage(IO.Path.Combine(DataFolder, "DH8TWIN FTDB Ver  01.24.img"), "FTDB", "01.24", 100000)
        OnWindowThread(
            Sub()
                Dim form As Hauptform = ShowMain()
                Dim watch As New Timer With {.Interval = 100}
                ' This tick can run while the update is inside PerformClick only if the job pumps
                ' window messages. It presses Cancel once the progress bar reaches 5.
                AddHandler watch.Tick, Sub() If form.bar.Value >= 5 Then form.Cancelbut.PerformClick()
                watch.Start()
                form.slot1.Checked = True
                form.SetSlots.PerformClick()
                form.Updatebut.PerformClick()
                Assert.Contains("Canceld", form.Infotext.Text)
                Assert.Equal("Update Failed!", form.updatelabel.Text)
                ' The device logs a cancel only when a CAN byte (24) arrives between blocks. It
                ' logs flashed only after EOT with the full length received. Together these checks
                ' show the transfer ended by cancel.
                Assert.Contains("card 1: transfer cancelled", DeviceSaid())
                Assert.DoesNotContain("flashed", DeviceSaid())
            End Sub)
    End Sub

    <Fact>
    Public Sub CancelStopsTheConnect()
        StartDevice("0.12")
        OnWindowThread(
            Sub()
                Dim form As Hauptform = ShowMain()
                Dim watch As New Timer With {.Interval = 100}
                AddHandler watch.Tick, Sub() If form.connectlabel.Text.StartsWith("Connecting") Then form.Cancelbut.PerformClick()
                watch.Start()
                form.slot1.Checked = True
                form.SetSlots.PerformClick()
                form.Updatebut.PerformClick()
                Assert.True(form.Updatebut.Visible)
                Assert.DoesNotContain("Not Connected", form.Infotext.Text)
                Assert.False(form.updatelabel.Visible)
                ' First throws if the box lists no port other than the device's, so this test
                ' needs a second serial port name.
                Dim otherPort As String = form.comportbox.Items.Cast(Of String)().First(Function(port) port <> "/dev/ttyUSB0")
                form.comportbox.SelectedItem = otherPort
                ' SerialPort rejects a new PortName while the port is open, so taking the other
                ' name shows the cancelled connect left the port switchable.
                Assert.Equal(otherPort, form.SP1.PortName)
            End Sub)
    End Sub

    <Fact>
    Public Sub AutoUpdateOnAnOlderBaseUnitUpdatesTheFtdbCards()
        StartDevice("0.12", "1=FTDB/01.20", "2=FTDB/01.24", "5=TDB/01.20")
        ClearImages()
        MakeImage(IO.Path.Combine(DataFolder, "DH8TWIN FTDB Ver  01.24.img"), "FTDB", "01.24", 2100)
        OnWindowThread(
            Sub()
                Dim form As Hauptform = ShowMain()
                form.autoupdate.PerformClick()
                ' A base version of 0.12 leaves BasisSoft13 unchecked, while 0.15 in the next test
                ' checks it.
                Assert.False(form.BasisSoft13.Checked)
                Assert.Contains("card 1: flashed 2100 bytes, version 01.24", DeviceSaid())
                ' The expected colours are green for the card flashed from 01.20, red for the card
                ' already at 01.24, and gray for the TDB card at position 5.
                Assert.Equal(Drawing.Color.Green, form.slot1.ForeColor)
                Assert.Equal(Drawing.Color.Red, form.slot1b.ForeColor)
                Assert.Equal(Drawing.Color.Gray, form.slot3.ForeColor)
                ' After flashing, the device answers SINFO with the version taken from the image,
                ' so the label reads 1.24.
                Assert.Equal("FTDB 1.24", form.slot1alabel.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub AutoUpdateOnBaseUnit13UpdatesTheFtdbCardsOfTheHighSlots()
        StartDevice("0.15", "1=TDB/01.20", "15=FTDB/01.20", "16=FTDB/01.21")
        ClearImages()
        MakeImage(IO.Path.Combine(DataFolder, "DH8TWIN FTDB Ver  01.24.img"), "FTDB", "01.24", 2100)
        OnWindowThread(
            Sub()
                Dim form As Hauptform = ShowMain()
                form.autoupdate.PerformClick()
                Assert.True(form.BasisSoft13.Checked)
                ' Positions 15 and 16 are slot8 and slot8b, both in the mask's high byte.
                Assert.Contains("card 16: flashed 2100 bytes, version 01.24", DeviceSaid())
                Assert.Equal(Drawing.Color.Green, form.slot8.ForeColor)
                Assert.Equal(Drawing.Color.Green, form.slot8b.ForeColor)
                Assert.Equal(Drawing.Color.Gray, form.slot1.ForeColor)
            End Sub)
    End Sub

    <Fact>
    Public Sub HiddenButton1SendsTheBaseUnitSequenceFourTimes()
        StartDevice("0.12")
        OnWindowThread(
            Sub()
                Dim form As Hauptform = ShowMain()
                form.Button1.Visible = True
                form.Button1.PerformClick()
                ' Splitting on the line and subtracting one counts how often it occurs. tx1f
                ' routes &HF + 1 = 16, and mask &H8040 holds positions 7 and 16, which are slot4
                ' and slot8b.
                Assert.Equal(4, Split(DeviceSaid(), "base tx1f: mask 8040 routed 16").Length - 1)
                Assert.DoesNotContain("Sending again", form.Infotext.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub HiddenShowVersion2ShowsTypeAndVersion()
        StartDevice("0.12", "3=FTDB/01.23")
        OnWindowThread(
            Sub()
                Dim form As Hauptform = ShowMain()
                form.slot2.Checked = True
                form.SetSlots.PerformClick()
                form.showversions2.Visible = True
                form.showversions2.PerformClick()
                Assert.EndsWith("FTDB" & vbCrLf & "01.2" & vbCrLf, form.Infotext.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub HiddenSetDefaultClearsTheCardsAfterConfirmation()
        StartDevice("0.12", "1=TDB/01.20", "2=FTDB/01.23")
        OnWindowThread(
            Sub()
                Dim form As Hauptform = ShowMain()
                ' Presses OK on the confirmation box so that the clearing goes ahead.
                Answer(Sub(box) box.Controls.OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick())
                form.slot1.Checked = True
                form.slot1b.Checked = True
                form.SetDefault.Visible = True
                form.SetDefault.PerformClick()
                ' The device hands each byte to every card in the mask, routed or not, so a card
                ' logs the clear even when its answer cannot reach the PC.
                Assert.Contains("card 1: settings cleared", DeviceSaid())
                Assert.Contains("card 2: settings cleared", DeviceSaid())
                ' mres, which resets mask and routing, must be the last thing logged. Removing
                ' carriage returns makes the check independent of the log's line endings.
                Assert.EndsWith("base mres: mask 0 routed 0" & vbLf, DeviceSaid().Replace(vbCr, ""))
            End Sub)
    End Sub

    'the hidden debug terminal: card 1 routed to the PC, "Connect" pressed
    Private Function ConnectDebugTerminal() As Hauptform
        ' Builds the form, so callers must run it on the window thread.
        StartDevice("0.12", "1=TDB/01.20")
        Dim form As Hauptform = ShowMain()
        form.slot1.Checked = True
        form.SetSlots.PerformClick()
        form.debugbut.Visible = True
        form.debugbut.PerformClick()
        Return form
    End Function

    <Fact>
    Public Sub HiddenDebugTerminalSendsKeysAndShowsWhatIsReceived()
        OnWindowThread(
            Sub()
                Dim form As Hauptform = ConnectDebugTerminal()
                ' Escape puts card 1 into its bootloader, and its answer reaches the PC because
                ' card 1 is routed. Pressing debugbut again then closes the port.
                Raise(form, "Infotext_KeyDown", form.Infotext, New KeyEventArgs(Keys.Escape))
                WaitFor(Function() form.Infotext.Text.EndsWith("Press ESC to Start" & vbCrLf), 5)
                Assert.EndsWith("Press ESC to Start" & vbCrLf, form.Infotext.Text)
                form.debugbut.PerformClick()
                Assert.False(form.SP1.IsOpen)
            End Sub)
    End Sub

    <Fact>
    Public Sub HiddenSaveToFileAppendsWhatIsReceived()
        ' The runner's working directory is restored in Finally so later tests are unaffected.
        Dim runner As String = Environment.CurrentDirectory
        'under Mono "C://DH8Twin debug.txt" is a path below the working directory
        Environment.CurrentDirectory = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName(), "C:")).Parent.FullName
        ' Text already in the file lets the final assertion tell appending from overwriting.
        IO.File.WriteAllText("C:/DH8Twin debug.txt", "before" & vbCrLf)
        Try
            OnWindowThread(
                Sub()
                    Dim form As Hauptform = ConnectDebugTerminal()
                    form.Savetofile.Visible = True
                    form.Savetofile.PerformClick()
                    Raise(form, "Infotext_KeyDown", form.Infotext, New KeyEventArgs(Keys.Escape))
                    WaitFor(Function() IO.File.ReadAllText("C:/DH8Twin debug.txt").Contains("Press ESC"), 5)
                    form.debugbut.PerformClick()
                End Sub)
            Assert.Equal("before" & vbCrLf & "Press ESC to Start" & vbCrLf, IO.File.ReadAllText("C:/DH8Twin debug.txt"))
        Finally
            ' savetofile is a shared module field that would stay set for the rest of the process,
            ' so it is cleared here for later tests.
            Utilities.globalvar.savetofile = False
            Environment.CurrentDirectory = runner
        End Try
    End Sub
End Class
