Imports System.IO.Ports
Imports System.Runtime.InteropServices
Imports DH8Twin.Utilities

Public Class Hauptform
    ''' <summary>
    ''' ReleaseCapture and SendMessage are called together in Hauptform_MouseDown so that the form
    ''' can be dragged by any point of its client area, as if the user had grabbed the title bar.
    ''' </summary>
    Private Declare Function ReleaseCapture Lib "user32" () As Integer
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, _
                                                                            ByVal wMsg As Integer, _
                                                                            ByVal wParam As Integer, _
                                                                            ByVal lParam As Integer) As Integer

    ''' <summary>
    ''' WM_NCLBUTTONDOWN sent with HTCAPTION tells Windows that the left button went down on the
    ''' caption. Windows then starts its own window-move loop.
    ''' </summary>
    Const HTCAPTION As Short = 2
    Const WM_NCLBUTTONDOWN As Short = &HA1S
    Const WM_SYSCOMMAND As Short = &H112S
    ''' <summary>
    ''' CardsArr is indexed (row, slot) with slots 1 to 16; column 0 is never filled. Row 0 holds
    ''' the board type read from a card. Row 1 holds its firmware version, or "no con". Row 2 is a
    ''' snapshot of row 1 that autoupdate_Click takes so it can compare versions before and after.
    ''' </summary>
    Private CardsArr(2, 16) As String
    ''' <summary>
    ''' Info_Header is filled by GetBoardData when the card answers in the binary "Done" form.
    ''' </summary>
    Public Info_Header As InfoHeaderStruct

    ''' <summary>
    ''' Puts the four progress labels back to grey with their idle captions. Both UpdateBoard and
    ''' GetVersion call this, so each board starts from a neutral display.
    ''' </summary>
    Public Sub resetInfo()
        connectlabel.ForeColor = Drawing.Color.Gray
        Versionlabel.ForeColor = Drawing.Color.Gray
        sendlabel.ForeColor = Drawing.Color.Gray
        Restartinglabal.ForeColor = Drawing.Color.Gray

        connectlabel.Text = "Connect"
        Versionlabel.Text = "Version"
        sendlabel.Text = "Sending"
        Restartinglabal.Text = "Restart"
        Doevents()
    End Sub

    ''' <summary>
    ''' Shows or hides every button that can start a serial or file operation. Callers hide them for
    ''' the whole length of a long operation so it cannot be started a second time.
    ''' </summary>
    Public Sub EnableBut(ByVal dis As Boolean)
        Updatebut.Visible = dis
        Openfilebut.Visible = dis
        autoupdate.Visible = dis
        Filename.Visible = dis
        Internetupdate.Visible = dis
        Doevents()
    End Sub

    ''' <summary>
    ''' Appends one line to the log box and scrolls to the end. An empty string is ignored. One
    ''' trailing CRLF is stripped before the line's own CRLF is added, so replies that already end
    ''' in CRLF do not leave blank lines. For example, "abc"+CRLF (length 5) is cut to "abc". A lone
    ''' CRLF (length 2) is not cut and appears as a blank line.
    ''' </summary>
    Public Sub display(ByVal tekst As String)
        If tekst = "" Then Exit Sub
        'cut last crlf
        If tekst.Length > 2 Then If Mid(tekst, Len(tekst) - 1, 2) = vbCrLf Then tekst = Mid(tekst, 1, Len(tekst) - 2)

        Infotext.Text += tekst + vbCrLf
        Infotext.Refresh()
        Infotext.SelectionStart = Infotext.TextLength
        Infotext.SelectionLength = 1
        Infotext.ScrollToCaret()
    End Sub

    ''' <summary>
    ''' Only opens the dialog. The file is handled in OpenFileDialog_FileOk, which copies it into
    ''' the shared data folder.
    ''' </summary>
    Private Sub Openfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Openfilebut.Click
        OpenFileDialog.FileName = "*.img"
        OpenFileDialog.ShowDialog()
    End Sub

    ''' <summary>
    ''' Finds the image for board type ident and sends it with SendXModem. The search is in the top
    ''' level of the all-users application data folder, using the pattern built below. It returns
    ''' the version string that SendXModem read from the image, and Nothing when no file was sent.
    ''' The port must be free when this is called, because SendXModem closes and reopens it.
    ''' </summary>
    Private Function UpdateBoard(ByVal ident As String) As String
        Dim bestand As String = ""
        Dim I As String
        Dim ret As String
        EnableBut(False)

        ' updatelabel is hidden here and is made visible again only by SendXModem when the card
        ' reports "Done". The check after the transfer relies on this to tell success from
        ' failure.
        updatelabel.Visible = False
        'Autoupdate Kartenfirmware
        Dim name As String = "DH8TWIN " + ident + "*.img"

        ' Only the first match is used. If several images of the same type exist, the file
        ' system's enumeration order decides which one is sent.
        For Each I In My.Computer.FileSystem.GetFiles _
                (My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\", _
                Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, name)
            bestand = I
            Exit For
        Next
        ' When nothing matches, the user is asked for a file. Its FileOk handler copies and
        ' renames it into the searched folder, so the same search is simply repeated.
        If bestand = "" Then
            OpenFileDialog.FileName = "*.img"
            OpenFileDialog.ShowDialog()
            For Each I In My.Computer.FileSystem.GetFiles _
            (My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\", _
            Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, name)
                bestand = I
                Exit For
            Next
            ' Still no image: the card is sent "restart" on a freshly opened port so it does not
            ' stay waiting in its loader, and then the user is told.
            If bestand = "" Then
                SP1.Close()
                SP1.Open()
                SP1.Write("restart" + Chr(13))
                sleep(2000)
                SP1.Close()
                MsgBox("File not found!")
            End If
        End If
        If bestand <> "" Then
            bar.Visible = True
            ret = SendXModem(bestand)
            bar.Visible = False
        End If

        resetInfo()
        EnableBut(True)
        Cancelbut.Visible = False

        ' updatelabel is still hidden only if SendXModem never saw "Done". That covers a missing
        ' file, a cancel and any transfer error.
        If Not updatelabel.Visible Then
            updatelabel.Text = "Update Failed!"
            updatelabel.ForeColor = Drawing.Color.Red
            updatelabel.Visible = True
        End If
        Doevents()
        Return ret
    End Function

    ''' <summary>
    ''' Manual single-board update. It connects to whichever card is currently reachable and flashes
    ''' the image that matches the type ident that card reports.
    ''' </summary>
    Private Sub Updatebut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Updatebut.Click
        Dim ident As String = ""
        Dim Version As String = ""

        Updatebut.Visible = False
        Try
            If ConnectBoard(ident, Version) Then
                UpdateBoard(ident)
            End If
        Catch
            MsgBox(Err().Description, vbCritical)
        End Try
        EnableBut(True)
    End Sub

    ''' <summary>
    ''' Sends the image file to the card using XModem-1K with CRC. The sequence is: the UPDATE
    ''' command, a wait for the card's "XModem" banner and its 'C' request, 1029-byte packets each
    ''' acknowledged with ACK or NAK, and finally EOT. After that it waits for "Done" and restarts
    ''' the card. Every error or cancel path jumps to exitlab, which closes the port. The return
    ''' value is the five-character version taken from the image header.
    ''' </summary>
    Private Function SendXModem(ByVal bestand As String) As String
        Dim bytes() As Byte = My.Computer.FileSystem.ReadAllBytes(bestand)
        Dim packets(0 To 1028) As Byte
        Dim checksum, I As Integer
        Dim version As String
        Dim laenge As Integer = bytes.Length
        Dim index As Integer = 0
        Dim Packetnr As Integer = 1 'startwert =1
        Dim response As Object
        Dim datala As Xpackagetype
        Dim y As Object
        Dim lastdata As Byte

        ReDim datala.data(0 To 1023)
        ' The version is read from fixed offsets 19 to 23 of the image, so the file must be at
        ' least 24 bytes long.
        version = (Chr(bytes(19)) + Chr(bytes(20)) + Chr(bytes(21)) + Chr(bytes(22)) + Chr(bytes(23)))
        Versionlabel.Text += " -> " + version
        SendXModem = version
        ' Worked example: a 5000-byte image gives Int(4.88)+2 = 6 as the maximum. Packets 1 to 5
        ' are sent, so Packetnr never exceeds the maximum when bar.Value is set.
        bar.Maximum = Int(laenge / 1024) + 2
        bar.Value = 0
        Cancelbut.Visible = True
        globalvar.canceld = False
        sendlabel.ForeColor = Drawing.Color.Black
        SP1.Close()
        SP1.Open()
        SP1.DiscardInBuffer()

        ' The length is sent in hex. For example, 5000 bytes is sent as "UPDATE 1388" followed by
        ' CR.
        SP1.Write("UPDATE " + Hex(laenge) + Chr(13)) 'update kartenNr lengte in hex
        Dim v As Date = Now

        sleep(200)
        ' Waits at most 4 seconds for the first reply byte. The sleep after that point lets the
        ' rest of the banner arrive before ReadExisting.
        While SP1.BytesToRead = 0 And DateDiff("s", v, Now) < 4
            sleep(100)
        End While
        response = SP1.ReadExisting 'XModem xxxxxxx

        If InStr(response, "XModem") = 0 Then
            display("Error: Unexpected Data")
            GoTo exitlab
        End If

        v = Now
        ' Starting response at 6 only makes the first loop test pass. The loop ends when the
        ' receiver sends 'C' (67), which is XModem's request for CRC mode, or after 25 seconds.
        response = 6
        Do While response <> 67 And DateDiff("s", v, Now) < 25
            sleep(50)
            If SP1.BytesToRead > 0 Then response = SP1.ReadByte()
            Doevents()
            ' A cancel sends five CAN (24) bytes, the XModem abort, and then "restart", so the
            ' card leaves its receive state.
            If globalvar.canceld = True Then
                For y = 1 To 5
                    SP1.Write(Chr(24))
                    sleep(200)
                Next
                display("Canceld")
                SP1.Write("restart" + Chr(13))
                GoTo exitlab
            End If
        Loop
        If response = 67 Then
            display("Starting X Tranfer")
        Else
            display("Error: Unexpected Data")
            GoTo exitlab
        End If

        'reet taal and clear buffer
        If Me.Width >= 630 Then sleep(3000)
        ' Drops any extra 'C' characters that arrived during the pause, so that they are not read
        ' as a packet reply.
        response = SP1.ReadExisting() 'reset buffer C

        'start transfer
tonextpacket:
        ' index is the offset of the next block in the file. A NAK steps it back by 1024, so the
        ' same block is rebuilt and sent again.
        While index < laenge 'stop wanneer filelengt is bereikt
            ' 2 is STX, the XModem header byte for a 1024-byte block. (SOH, value 1, would
            ' announce a 128-byte block.)
            datala.SOH = 2 'software used 1024 block
            checksum = 0

            'Read data in 1024byte block
            For I = 0 To 1023
                ' Past the end of the file, the last block is padded with 26 (SUB), the XModem
                ' filler byte, so every packet carries a full 1024 bytes.
                If index + I < laenge Then
                    datala.data(I) = bytes(index + I)
                Else
                    datala.data(I) = 26
                End If
                checksum += datala.data(I)
            Next

            ' The packet number wraps at 256 because only its low byte is sent. Packet 1 is sent
            ' as 01 FE, and packet 256 as 00 FF.
            datala.Packet = Packetnr And 255  'example 0x01
            datala.compliment = 255 - datala.Packet  'example 0xFE
            bar.Value = Packetnr
            index += 1024
            Packetnr += 1
            bar.Refresh()
            'construct and send packet
            packets(0) = datala.SOH
            packets(1) = datala.Packet
            packets(2) = datala.compliment
            For I = 0 To 1023
                packets(3 + I) = datala.data(I)
            Next
            ' The CRC is computed over the 1024 data bytes only. It goes into the last two bytes,
            ' high byte first.
            datala.checksum = CRC16(datala.data)
            packets(1027) = datala.checksum >> 8
            packets(1028) = datala.checksum And &HFF
            If Me.Width >= 630 Then sleep(30)
            SP1.Write(packets, 0, 1029)
            'wait for transfer data complete
            While SP1.BytesToWrite > 0
                sleep(1)
            End While
            v = Now
            While SP1.BytesToRead = 0 And DateDiff("s", v, Now) < 4
                sleep(1)
                Doevents()
            End While
            If globalvar.canceld = True Then
                For y = 1 To 5
                    SP1.Write(Chr(24))
                    sleep(200)
                Next
                SP1.Write("restart" + Chr(13))
                display("Canceld")
                GoTo exitlab
            End If

            ' Exactly one waiting byte is read as the reply. No reply, or more than one byte,
            ' leaves lastdata at 0, which the next test treats as unexpected data and answers with
            ' an abort.
            If SP1.BytesToRead = 1 Then lastdata = SP1.ReadByte Else lastdata = 0
            If lastdata = 6 Then sleep(1)
            ' Any reply other than ACK (6) or NAK (15 hex) aborts the card's transfer with CAN
            ' bytes and "restart". On Error Resume Next here also means that any later error is
            ' reported at exitlab instead of being raised.
            If lastdata <> &H15 And lastdata <> 6 Then
                On Error Resume Next
                display("Unexpected Data")
                For y = 1 To 5
                    SP1.Write(Chr(24))
                    sleep(200)
                Next
                SP1.Write("restart" + Chr(13))
                display("Canceld by Module")
                GoTo exitlab
            End If


            ' On NAK the counters are stepped back and control re-enters the While loop, so the
            ' same block number and the same data are sent again. There is no limit on how many
            ' times this can repeat.
            If lastdata = &H15 Then
                display("NAK Error")

                index -= 1024
                Packetnr -= 1
                GoTo tonextpacket
            End If

        End While

        bar.Visible = False
        sendlabel.Text = "Sending OK!"
        Restartinglabal.ForeColor = Drawing.Color.Black
        ' EOT (4) ends the XModem session. The single byte that follows is expected to be ACK, and
        ' it is read even if the 10-second wait runs out.
        SP1.Write(Chr(4))
        v = Now
        While SP1.BytesToRead = 0 And DateDiff("s", v, Now) < 10
            sleep(1)
        End While
        response = SP1.ReadByte

        If response = 6 Then display("ACK !")
        v = Now
        'end transfer
        While DateDiff("s", v, Now) < 15
            If SP1.BytesToRead > 0 Then
                sleep(100)
                response = SP1.ReadExisting
                display(response)
                If InStr(response, "Done") Then
                    SP1.Write("restart" + Chr(13))
                    bar.Visible = False
                    lightbulbrx.Visible = False
                    lightbulbtx.Visible = False
                    Doevents()
                    Restartinglabal.Text = "Restarting OK!"
                    updatelabel.Text = "Update successful!"
                    updatelabel.ForeColor = Drawing.Color.GreenYellow
                    updatelabel.Visible = True
                    Doevents()
                    Exit While
                End If
            End If
            sleep(500)
        End While

' All exits meet here. Err is nonzero only if an error happened after On Error Resume Next was
' set. The cleanup ignores its own errors so that the port is always closed.
exitlab:

        If Err.Number <> 0 Then MsgBox(Err().Description, vbCritical)

        On Error Resume Next
        bar.Visible = False
        SP1.DiscardInBuffer()
        SP1.Close()
        Cancelbut.Visible = False
        bar.Value = 0
        Doevents()
    End Function

    ''' <summary>
    ''' Restores the form position, the last image path and the COM port from the registry. It lists
    ''' the images in the shared folder, fills the slot labels and prints the help text.
    ''' </summary>
    Private Sub Hauptform_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim I As String, DHCom As String
        Me.Width = 907
        Filename.Text = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\DH8Twin", "SatModuleFilename", Nothing)
        Me.Left = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\DH8Twin", "left", 400)
        Me.Top = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\DH8Twin", "top", 200)

        ' The saved position is overwritten with the defaults right after it is read. Only
        ' FormClosed writes the real position back, so if the program ends without closing the
        ' form, the next start uses 400/200.
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\DH8Twin", "left", 400)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\DH8Twin", "top", 200)

        SP1.PortName = comportbox.Text
        Filename.SelectionStart = Filename.TextLength
        Filename.SelectionLength = 1
        Filename.ScrollToCaret()

        ' SP1_DataReceived runs on a thread of the serial port, not the UI thread, and it touches
        ' controls. Turning this check off stops WinForms from throwing in that case.
        CheckForIllegalCrossThreadCalls = False

        comportbox.Items.Clear()
        For Each DHCom In SerialPort.GetPortNames()
            comportbox.Items.Add(DHCom)
        Next
        ' The registry value is applied after the combo box has been filled. The handler below
        ' ignores this change because the form is not yet visible during Load.
        comportbox.Text = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\DH8Twin", "comport", "com1")
        SP1.PortName = comportbox.Text

        'list files
        For Each I In My.Computer.FileSystem.GetFiles _
            (My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\", _
             Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, "*.img")
            display("File Found: " + My.Computer.FileSystem.GetName(I))
        Next
        SetSlotLabel()
        Helpbut_Click(Nothing, Nothing)
    End Sub

    Private Sub Hauptform_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\DH8Twin", "left", Me.Left)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\DH8Twin", "top", Me.Top)
    End Sub

    Private Sub comportbox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comportbox.SelectedIndexChanged
        ' The Visible guard keeps the assignment made during Load from writing the registry. Only
        ' a selection made by the user is saved.
        If Me.Visible Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\DH8Twin", "comport", comportbox.Text)
            SP1.PortName = comportbox.Text
        End If
    End Sub

    Private Sub exitbut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles exitbut.Click
        On Error Resume Next
        SP1.Close()
        Doevents()
        Me.Close()
        End
    End Sub

    ''' <summary>
    ''' Brings the card into its loader and reads its identity. The card gets ESC bursts until it
    ''' prints its start prompt (or a later IDENT answers with the loader marker). Then IDENT gives
    ''' the 4-character type in ident, and VER gives the 5-character version in Version. It returns
    ''' True with the port closed. A cancel or a failed check returns False.
    ''' </summary>
    Private Function ConnectBoard(ByRef ident As String, ByRef Version As String) As Boolean
        Cancelbut.Visible = True
        globalvar.canceld = False
        globalvar.debugmode = False
        debugbut.Text = "Connect"
        connectlabel.ForeColor = Drawing.Color.Black
        Dim connectStr As String = "Connecting"
        Dim p As String = "."
        Dim response As String
        Dim I As Object, y As Integer
        Application.DoEvents()
        Dim esc As Char = Chr(27)
        Doevents()
        SP1.Close()
        SP1.Open()

        display("bytes to read " + CStr(SP1.BytesToRead))
        If SP1.BytesToRead <> 0 Then
            SP1.DiscardOutBuffer()
            response = SP1.ReadExisting
            SP1.DiscardInBuffer()
            Doevents()
            sleep(5)
        End If
        Doevents()
        display("Again bytes to read " + CStr(SP1.BytesToRead))
        response = SP1.ReadExisting
        For I = 1 To 20
            ' esc & vbCrLf is three characters, but count 2 means only ESC and CR are written each
            ' time.
            SP1.Write(esc & vbCrLf, 0, 2)
            Doevents()
            sleep(20)
        Next
        If Me.Width >= 630 Then
            For I = 1 To 250
                SP1.Write(esc & vbCrLf, 0, 2)
                Doevents()
                sleep(20)
            Next
            sleep(200)
        End If

        response = SP1.ReadExisting
        Dim Start As Date = Now
        ' Polls for up to 50 seconds. Text is added only when at least as many bytes as the
        ' prompt's length are waiting. Once the collected text passes 10000 characters, only the
        ' last 500 are kept, so it cannot grow without bound.
        While InStr(response, "Press ESC to Start", CompareMethod.Text) = 0 And DateDiff("s", Start, Now) < 50
            For I = 1 To 20
                SP1.Write(esc & vbCrLf, 0, 2)
                Doevents()
                sleep(10)
            Next
            If SP1.BytesToRead >= Len("Press ESC to Start") Then
                response = response & SP1.ReadExisting
                If InStr(response, "Press ESC to Start", CompareMethod.Text) Then
                    sleep(100)
                ElseIf Len(response) > 10000 Then
                    response = Strings.Right(response, 500)
                End If
            End If
            ' y counts rounds. y/5 is whole every fifth round, starting with round 0, and each
            ' time one more dot is added to the label.
            If y / 5 = Int(y / 5) Then
                p += "."
                connectlabel.Text = connectStr + p
                Doevents()
            End If

            If globalvar.canceld = True Then
                SP1.Close()
                GoTo exitident
            End If
            y += 1
        End While

        ' Further ESCs are sent after the prompt, so the card stays in the loader instead of going
        ' on to its firmware.
        For I = 1 To 200
            SP1.Write(esc & vbCrLf, 0, 2)
            Doevents()
            sleep(10)
        Next

        ' If the prompt never came, the card may already be sitting in the loader. An IDENT reply
        ' whose first 20 characters contain the loader marker is then accepted instead.
        If InStr(response, "Press ESC to Start", CompareMethod.Text) = 0 Then
            SP1.DiscardInBuffer()
            SP1.Write("IDENT" + Chr(13))
            sleep(200)
            response = SP1.ReadExisting
            response = Strings.Left(response, 20)
            If InStr(response, "TorleNia") = 0 Then
                SP1.Close()
                connectlabel.Text = "Connection failed"
                display("Not Connected")
                GoTo exitident
            End If
        End If
        connectlabel.Text = "connection ok!"
        Versionlabel.ForeColor = Drawing.Color.Black
        sleep(100)
        display(SP1.ReadExisting)
        SP1.DiscardInBuffer()
        SP1.Write("IDENT" + Chr(13))
        sleep(200)
        response = SP1.ReadExisting
        display(response)
        ' The board type is read from fixed columns 17 to 20 of the IDENT reply. autoupdate_Click
        ' uses it to choose the image, and it is kept without trimming.
        ident = Mid(response, 17, 4)
        response = Strings.Left(response, 20)
        If InStr(response, "TorleNia") Then
            display("Bootloader Confirmed")
        Else
            display("Bootloader failed")
            SP1.Close()
            GoTo exitident
        End If
        display(Mid(SP1.ReadExisting, 8))
        SP1.Write("VER" + Chr(13))
        sleep(200)
        If SP1.BytesToRead() Then
            I = Trim(SP1.ReadExisting())
            display(I)
            ' The VER reply carries the version in columns 9 to 13. Version is left empty if
            ' nothing arrives.
            Versionlabel.Text = "Version " + Mid(I, 9, 5)
            Version = Mid(I, 9, 5)
        End If
        SP1.DiscardInBuffer()
        SP1.Close()
        Return True
exitident:
        Return False
    End Function

    ''' <summary>
    ''' Only sets the shared flag. The serial loops check it between steps, so the running operation
    ''' stops at its next check.
    ''' </summary>
    Private Sub Cancelbut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancelbut.Click
        globalvar.canceld = True
        Cancelbut.Visible = False
    End Sub

    ''' <summary>
    ''' The timestamp is updated on every arrival. The data itself is read and shown only in debug
    ''' mode; otherwise it stays in the buffer for the loop that is waiting for it.
    ''' </summary>
    Public Sub SP1_DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles SP1.DataReceived
        Dim ReceivedData As String = ""

        globalvar.Lastreceivecom = NowTimer()
        If globalvar.debugmode = True Then
            ReceivedData = SP1.ReadExisting
            display(ReceivedData)
        End If

        ' The log file is appended to. Outside debug mode ReceivedData is empty, so the call
        ' appends nothing.
        If globalvar.savetofile = True Then
            My.Computer.FileSystem.WriteAllText("C://DH8Twin debug.txt", ReceivedData, True)
        End If

        ' The receive bulb takes the transmit bulb's state and the transmit bulb then takes the
        ' opposite. Each arrival therefore flips both. For example, rx hidden and tx shown becomes
        ' rx shown and tx hidden.
        lightbulbrx.Visible = lightbulbtx.Visible
        lightbulbtx.Visible = Not lightbulbrx.Visible
        lightbulbrx.Refresh()
        lightbulbtx.Refresh()
    End Sub

    Private Sub ReceiveSerialData()

    End Sub

    ''' <summary>
    ''' Copies the chosen image into the shared data folder under a name built from its first 24
    ''' characters. The loader marker in that text is replaced by the prefix UpdateBoard searches
    ''' for, and a board type placed before the prefix is moved behind it. So a "&lt;type&gt;
    ''' &lt;marker&gt;" header becomes "DH8TWIN &lt;type&gt;".
    ''' </summary>
    Private Sub OpenFileDialog_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog.FileOk
        Filename.Text = OpenFileDialog.FileName
        display(GetFileName(Filename.Text) + " " + CStr(GetFileSize(Filename.Text)))

        Dim temp As String = My.Computer.FileSystem.ReadAllText(Filename.Text)
        Dim tempName As String = Replace(Mid(temp, 1, 24) + ".img", "TorleNia", "DH8TWIN", 1, -1, CompareMethod.Text)
        tempName = Replace(tempName, "FTDB DH8TWIN", "DH8TWIN FTDB", 1, -1, CompareMethod.Binary)
        tempName = Replace(tempName, "TDB DH8TWIN", "DH8TWIN TDB", 1, -1, CompareMethod.Binary)
        Dim image() As Byte = My.Computer.FileSystem.ReadAllBytes(Filename.Text)
        'delete old img

        On Error GoTo 0
        Dim I As String
        ' Every older image whose name starts with the same first 13 characters is deleted, in all
        ' subfolders, so that UpdateBoard's first match is the new file.
        For Each I In My.Computer.FileSystem.GetFiles _
               (My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\", _
               Microsoft.VisualBasic.FileIO.SearchOption.SearchAllSubDirectories, ({Mid(tempName, 1, 13) + "*.img"}))

            Microsoft.VisualBasic.FileIO.FileSystem.DeleteFile(I, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, _
                                              Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)
        Next
        My.Computer.FileSystem.WriteAllBytes(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\" + tempName, image, False)
        Filename.Text = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\" + tempName
        Filename.SelectionStart = Filename.TextLength
        Filename.SelectionLength = 1
        Filename.ScrollToCaret()
        ' The registry keeps the copied path, not the original one, and Load shows it on the next
        ' start.
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\DH8Twin", "SatModuleFilename", Filename.Text)
    End Sub

    ''' <summary>
    ''' Releasing the mouse capture first lets the caption message start a normal window move.
    ''' </summary>
    Private Sub Hauptform_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ReleaseCapture()
        Call SendMessage(Me.Handle.ToInt32, WM_NCLBUTTONDOWN, HTCAPTION, 0)
    End Sub

    ''' <summary>
    ''' Full update of the base unit. It reads the mainboard version and every card's version,
    ''' flashes every "TDB " card and then every "FTDB" card, and reads all versions again. It then
    ''' colours each slot: grey for no connection, green if the version changed, red if the version
    ''' is the same as before.
    ''' </summary>
    Private Sub autoupdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles autoupdate.Click
        Dim ident As String, BoardTypeFTDB As String = ""
        Dim Version As String = ""
        Dim I As Object

        ident = ""

        Try
            SenddataDH8("rswv")
            ShowVersion_Click(Nothing, Nothing)

            EnableBut(False)
            globalvar.canceld = False
            sleep(4000)
            ' SetSlotIdent ticks only the slots whose recorded type matches. SetSlotsDHTWIN then
            ' sends that selection to the base unit before ConnectBoard talks to the selected
            ' card.
            If SetSlotIdent("TDB ") Then
                SetSlotsDHTWIN()
                If ConnectBoard(ident, Version) Then Version = UpdateBoard(ident)
            End If

            updatelabel.Text = ""
            If SetSlotIdent("FTDB") Then
                SetSlotsDHTWIN()
                EnableBut(False)
                sleep(7000)
                If ConnectBoard(ident, BoardTypeFTDB) Then
                    sleep(2000)
                    BoardTypeFTDB = UpdateBoard(ident)
                End If
            End If
            updatelabel.Text = ""
            'set cardarr to module 2
            For I = 1 To 16
                CardsArr(2, I) = CardsArr(1, I)
            Next
            sleep(15000)
            EnableBut(False)
            ShowVersion_Click(Nothing, Nothing)
            For I = 1 To 16
                If LCase(CardsArr(1, I)) = "no con" Then
                    SetSlotColor(I, Drawing.Color.Gray)
                ElseIf Not (CardsArr(1, I) = CardsArr(2, I)) Then
                    SetSlotColor(I, Drawing.Color.Green)
                Else
                    SetSlotColor(I, Drawing.Color.Red)
                End If
            Next
            SenddataDH8("mres")
        Catch
            MsgBox(Err().Description, vbCritical)
        End Try
        SP1.Close()
        autoupdatelabel.Visible = False

        EnableBut(True)
        Cancelbut.Visible = False

    End Sub

    Private Sub lightbulbrx_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lightbulbrx.DoubleClick
        ' The two widths are the ones that the Me.Width >= 630 tests in SendXModem and
        ' ConnectBoard see.
        If Me.Width = 630 Then Me.Width = 907 Else Me.Width = 630
    End Sub

    Private Sub lightbulbtx_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lightbulbtx.DoubleClick
        If Me.Width = 630 Then Me.Width = 907 Else Me.Width = 630
    End Sub

    ''' <summary>
    ''' Debug mode keeps the port open, so SP1_DataReceived shows everything that arrives. The
    ''' commands that close the port also end that view.
    ''' </summary>
    Private Sub debugbut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles debugbut.Click
        If Not globalvar.debugmode Then
            globalvar.debugmode = True
            Doevents()
            SP1.Close()
            Doevents()
            SP1.Open()
            debugbut.Text = "Disconnect"
        Else
            globalvar.debugmode = False
            SP1.Close()
            debugbut.Text = "Connect"
        End If

    End Sub

    Dim keybuffer As String

    ''' <summary>
    ''' Each key code is sent as one character while the port is open. Letter keys arrive as their
    ''' upper-case code, for example Keys.A is 65, "A". Enter is sent but not buffered, and Escape
    ''' clears the buffer.
    ''' </summary>
    Private Sub Infotext_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Infotext.KeyDown

        If SP1.IsOpen Then
            If e.KeyCode = Keys.Escape Then
                keybuffer = ""
            ElseIf e.KeyCode <> Keys.Enter Then
                keybuffer = keybuffer + Chr(e.KeyCode)
            End If
            SP1.Write(Chr(e.KeyCode))
        End If

    End Sub

    Private Sub Savetofile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Savetofile.Click
        If globalvar.savetofile = False Then
            globalvar.savetofile = True
            Savetofile.Text = "Stop save to file"
        Else
            globalvar.savetofile = False
            Savetofile.Text = "Save to file"
        End If

    End Sub

    ''' <summary>
    ''' Replaces the local images with all the *.img files listed in the firmware folder on the
    ''' server whose address is read from the registry. Local files are deleted only after the
    ''' listing returns at least one entry. Any error jumps to dirgoto, which shows it and brings
    ''' the buttons back.
    ''' </summary>
    Private Sub Internetupdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Internetupdate.Click
        Dim I As String
        EnableBut(False)
        autoupdatelabel.Text = "Loading Dir list"
        autoupdatelabel.Visible = True
        Doevents()
        On Error GoTo dirgoto
        Dim ftp As New FTP.FTPclient(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\DH8Twin", "ftpserver", "ftp.strato.com/"), "www.firmware-host.example", "FTP_PASSWORD")
        Dim d As FTP.FTPdirectory = ftp.ListDirectoryDetail("/software kopfstationen/firmware dh8twin/*.img")

        If d.Count > 0 Then
            'Slet alle img files'
            For Each I In My.Computer.FileSystem.GetFiles _
                 (My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData, _
                 Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, ({"*.img"}))

                Microsoft.VisualBasic.FileIO.FileSystem.DeleteFile(I, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, _
                                                  Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)
            Next

            Dim f As FTP.FTPfileInfo = d(0)
            For Each f In d
                autoupdatelabel.Text = "Downloading :" + Strings.Right(f.Filename, 16)
                Doevents()
                ftp.Download("/software kopfstationen/firmware dh8twin/" + f.Filename, My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\" + System.IO.Path.GetFileName(f.Filename) + "", True)
            Next
            autoupdatelabel.Text = "Ready"
            ' After the loop f is the last entry downloaded, so that file becomes the selected
            ' image.
            Filename.Text = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\" + System.IO.Path.GetFileName(f.Filename) + ""
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\DH8Twin", "SatModuleFilename", Filename.Text)
            Filename.SelectionStart = Filename.TextLength
            Filename.SelectionLength = 1
            Filename.ScrollToCaret()
            Doevents()
            sleep(1000)
        Else
            MsgBox("No sofware available")
        End If
dirgoto:
        If Err.Number <> 0 Then MsgBox(Err().Description, vbCritical)
        autoupdatelabel.Visible = False
        EnableBut(True)

    End Sub

    ''' <summary>
    ''' A right-click asks for a password and uses it as the server login. All remote images are
    ''' deleted, then every local top-level *.img is uploaded. Any error at all is reported as a
    ''' password error.
    ''' </summary>
    Private Sub Label2_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label2.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim I As Object, str As Object
            str = InputBox("Password", "Upload Software")
            On Error GoTo dirgoto
            Dim ftp As New FTP.FTPclient(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\DH8Twin", "ftpserver", "ftp.strato.com/"), "www.firmware-host.example", str)
            Dim d As FTP.FTPdirectory = ftp.ListDirectoryDetail("/software kopfstationen/firmware dh8twin/*.img")
            If d.Count > 0 Then
                Dim f As FTP.FTPfileInfo = d(0)
                'Slet alle img files'
                For Each f In d
                    ftp.FtpDelete("/software kopfstationen/firmware dh8twin/" + f.Filename)
                Next
            End If

            For Each I In My.Computer.FileSystem.GetFiles _
             (My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\", _
              Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, "*.img")
                str = I
                If ftp.Upload(str, "software kopfstationen\firmware dh8twin\" + GetFileName(str)) Then
                    MsgBox("Upload OK", MsgBoxStyle.Information)
                Else
                    MsgBox("Upload failed", MsgBoxStyle.Information)
                End If
            Next

dirgoto:
            If Err.Number <> 0 Then MsgBox("Password error")

        End If
    End Sub

    Private Sub Label3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label3.Click
        AboutBox1.ShowDialog()
    End Sub

    ''' <summary>
    ''' Sends data one character at a time and accepts any reply that contains "o". Otherwise it
    ''' resends up to twice more, adding each reply to the one before. The wait limits are in
    ''' NowTimer's units.
    ''' </summary>
    Public Sub SenddataDH8test(ByVal data As String)
        Dim response As String
        Dim I As Object, y As Double
        display(data)
        SP1.Close()
        SP1.BaudRate = 115200
        SP1.DtrEnable = True
        SP1.Parity = Parity.None
        SP1.StopBits = StopBits.One
        SP1.Open()
        SP1.DiscardInBuffer()
        SP1.DiscardOutBuffer()
        For I = 1 To Len(data)
            SP1.Write(Mid(data, I, 1))
            sleep(20)
        Next
        y = NowTimer()
        While SP1.BytesToRead < 4 And (NowTimer() - y) < 3
            sleep(10)
            Doevents()
        End While
        response = ""
        sleep(10)

        If SP1.BytesToRead > 0 Then response = SP1.ReadExisting() Else display("Bytes to read=0")

        If InStr(response, "o") <> 0 Then
            display("Ok received")
            response = "okok"
        Else
            display("Sending again")
            display("received:" + response)
            For I = 1 To Len(data)
                SP1.Write(Mid(data, I, 1))
                sleep(20)
            Next
            Doevents()
            sleep(2500)
            If SP1.BytesToRead > 0 Then
                response += SP1.ReadExisting()
                display(response)
            Else
                response = "EEEE"
            End If
            If InStr(response, "o") = 0 Then
                display(data & " try last time")
                For I = 1 To Len(data)
                    SP1.Write(Mid(data, I, 1))
                    sleep(20)
                Next
                Doevents()
                sleep(2000)
                If SP1.BytesToRead > 0 Then
                    response += SP1.ReadExisting()
                    display(response)
                Else
                    response = "EEEE"
                End If
            End If
            If InStr(response, "o") <> 0 Then display("Return: OK")
        End If
        If Err.Number <> 0 Then
            display(Err().Description)
        End If
    End Sub

    ''' <summary>
    ''' Sends one text command to the base unit with fixed port settings. It waits briefly for a
    ''' reply and resends once if the reply contains no "o". DTR is set only while the command runs
    ''' and the port is closed at the end, so callers that use SP1 afterwards must reopen it. The
    ''' default encoding is set so that the raw byte characters built by SetSlotsDHTWIN are sent as
    ''' single bytes.
    ''' </summary>
    Public Sub SenddataDH8(ByVal data As String)
        Dim version As Integer
        Dim response As String
        Dim I As Object, y As Double
        display(data)
        SP1.Close()
        SP1.BaudRate = 115200
        SP1.DtrEnable = True
        SP1.Parity = Parity.None
        SP1.StopBits = StopBits.One
        SP1.Encoding = System.Text.Encoding.Default
        SP1.Open()
        SP1.DiscardInBuffer()
        SP1.DiscardOutBuffer()
        For I = 1 To Len(data)
            SP1.Write(Mid(data, I, 1))
            sleep(10)
        Next
        y = NowTimer()

        ' Waits until at least 3 bytes are waiting or the NowTimer difference reaches 4, then
        ' pauses again so the rest of the reply can arrive.
        While SP1.BytesToRead < 3 And (NowTimer() - y) < 4
            sleep(5)
            Doevents()
        End While
        response = ""
        sleep(200)

        If SP1.BytesToRead > 0 Then response = SP1.ReadExisting()
        If data = "rswv" Then
            display("received:" + response + " endreceived")
            ' For "rswv" a reply of 4 to 7 characters counts as a version if it contains "0.1" or
            ' "00", or if its last two characters are a number above 10. InStr positions that are
            ' not zero count as true in the Or.
            If response.Length > 3 And response.Length < 8 And (InStr(response, "0.1") Or InStr(response, "00") Or Val(Strings.Right(response, 2)) > 10) Then
                ' Example: "ok0.12" gives ".12", then "12", then 12, so BasisSoft13 is left
                ' unchecked. "ok0.15" contains "15" and gives 15, which selects the newer slot
                ' protocol.
                version = Val(Strings.Right(response, 3).Replace(".", ""))
                If InStr(response, "13") Then version = 13
                If InStr(response, "14") Then version = 14
                If InStr(response, "15") Then version = 15
                If InStr(response, "16") Then version = 16
                ' Setting "okok" makes the generic "o" check below pass for a recognised version.
                response = "okok"
                display("Version Mainboard:" + CStr(version))
                If version >= 13 Then
                    BasisSoft13.Checked = True
                Else
                    BasisSoft13.Checked = False
                End If
            End If
        End If

        If InStr(response, "o") <> 0 Then
            display("Ok received")
        Else
            display("?? unknow command")
            display("Sending again")
            SP1.DiscardInBuffer()
            SP1.DiscardOutBuffer()
            For I = 1 To Len(data)
                SP1.Write(Mid(data, I, 1))
                sleep(20)
            Next
            Doevents()
            sleep(2000)
            If SP1.BytesToRead > 0 Then
                response = SP1.ReadExisting()
                display(response)
            Else
                response = "EEEE"
            End If
            If InStr(response, "EEEE") <> 0 Then display("?? Failed again")
        End If

        SP1.DtrEnable = False
        SP1.Close()
    End Sub

    ''' <summary>
    ''' Sends the ticked slots to the base unit. With the old protocol (BasisSoft13 unchecked) it
    ''' sends two nibble masks, ul and uh, plus "tx" with the first selected slot. With the new
    ''' protocol it sends one "S" command of four characters: the 1-based number of the first
    ''' selected slot, then the high mask byte, then the low mask byte.
    ''' </summary>
    Private Sub SetSlotsDHTWIN()
        Dim bord1 As Byte
        Dim bord2 As Byte
        Dim hexm, hexn, hexf, hexg As Object
        Dim tempdata2, y As Integer
        Dim I As Object
        'DH8Twin updaten
        If (BasisSoft13.Checked = False) Then
            ' Checked is a Boolean, and True*1 is -1 in VB, so the sum is negated. Example: slot1
            ' and slot2 ticked gives -(-1-4) = 5, "5". hexn covers slots 1 and 2, hexm slots 3 and
            ' 4, hexg slots 5 and 6, hexf slots 7 and 8.
            hexn = LCase(Hex(-(slot1.Checked * 1 + slot1b.Checked * 2 + slot2.Checked * 4 + slot2b.Checked * 8)))
            hexm = LCase(Hex(-(slot3.Checked * 1 + slot3b.Checked * 2 + slot4.Checked * 4 + slot4b.Checked * 8)))
            hexg = LCase(Hex(-(slot5.Checked * 1 + slot5b.Checked * 2 + slot6.Checked * 4 + slot6b.Checked * 8)))
            hexf = LCase(Hex(-(slot7.Checked * 1 + slot7b.Checked * 2 + slot8.Checked * 4 + slot8b.Checked * 8)))
            SenddataDH8("ul" & hexm & hexn)
            SenddataDH8("uh" & hexf & hexg)
            ' The four nibbles make a 16-bit mask with slot1 as bit 0 and slot8b as bit 15. For
            ' example, only slot1 ticked gives "ul01", "uh00" and a mask of 1.
            tempdata2 = Val("&H" & hexf & hexg & hexm & hexn)
            y = 0
            For I = 1 To 16
                If tempdata2 And 1 Then
                    y = I
                    Exit For
                End If
                tempdata2 >>= 1
            Next

            ' The first set bit I (1 to 16) becomes (I-1) Or 10 hex. Slot1 gives "tx10" and slot8b
            ' gives "tx1f". No slot ticked gives "tx00".
            If (y > 0) Then
                y = y - 1
                y = y Or &H10
                SenddataDH8("tx" + LCase(Hex(y)))
            Else
                SenddataDH8("tx00")
            End If
        Else
            ' CheckState is 0 or 1 for these boxes, so each box sets one bit. bord1 holds slots 1
            ' to 4 and bord2 slots 5 to 8. Example: only slot2 ticked gives bord1 = 4, y = 3, and
            ' the command is "S", Chr(3), Chr(0), Chr(4).
            bord1 = (slot1.CheckState) Or (slot1b.CheckState << 1) Or (slot2.CheckState << 2) Or (slot2b.CheckState << 3) Or _
            (slot3.CheckState << 4) Or (slot3b.CheckState << 5) Or (slot4.CheckState << 6) Or (slot4b.CheckState << 7)
            bord2 = (slot5.CheckState) Or (slot5b.CheckState << 1) Or (slot6.CheckState << 2) Or (slot6b.CheckState << 3) Or _
                  (slot7.CheckState << 4) Or (slot7b.CheckState << 5) Or (slot8.CheckState << 6) Or (slot8b.CheckState << 7)

            tempdata2 = bord1 + bord2 * 256
            y = 0
            For I = 1 To 16
                If tempdata2 And 1 Then
                    y = I
                    Exit For
                End If
                tempdata2 >>= 1
            Next
            SenddataDH8("S" + Chr(y) + Chr(bord2) + Chr(bord1))
        End If
        sleep(2000)
    End Sub

    ''' <summary>
    ''' Selects the ticked slots, then for each one in turn switches the base unit to it and reads
    ''' the card's version into CardsArr. The version is read either through a full loader
    ''' connection (VER and ident) or, in quick mode, through one SINFO query. Afterwards the base
    ''' unit is restored with "mres". Checkversion and DoConnect are not read.
    ''' </summary>
    Private Sub GetVersion(Optional ByVal Checkversion As String = "", Optional ByVal DoConnect As Boolean = True)
        Dim hexm, hexn, hexg, hexh As Object
        Dim tempdata2, y As Integer
        Dim I As Object
        Dim resp As Object, bord1, bord2 As Byte
        Dim dodownload As Boolean
        Dim Boardtype As String = ""
        Dim SoftVersion As String = ""

        If (BasisSoft13.Checked = False) Then
            'lees slot ind
            hexm = LCase(Hex(-(slot1.Checked * 1 + slot1b.Checked * 2 + slot2.Checked * 4 + slot2b.Checked * 8)))
            hexn = LCase(Hex(-(slot3.Checked * 1 + slot3b.Checked * 2 + slot4.Checked * 4 + slot4b.Checked * 8)))
            hexh = LCase(Hex(-(slot5.Checked * 1 + slot5b.Checked * 2 + slot6.Checked * 4 + slot6b.Checked * 8)))
            hexg = LCase(Hex(-(slot7.Checked * 1 + slot7b.Checked * 2 + slot8.Checked * 4 + slot8b.Checked * 8)))
            SenddataDH8("ul" & hexn & hexm)
            SenddataDH8("uh" & hexg & hexh)
            tempdata2 = Val("&H" & hexg & hexh & hexn & hexm)
            y = 0
            resp = 0
            ' Here the scan stops at bit 15, so a selection of only slot8b finds no slot and
            ' leaves without reading any version.
            For I = 1 To 15
                If tempdata2 And 1 Then
                    y = I
                    Exit For
                End If
                tempdata2 >>= 1
            Next
            If (y > 0) Then
                y = y Or &H10
                SenddataDH8("tx" + LCase(Hex(y - 1)))
            Else
                SenddataDH8("tx00")
                Exit Sub
            End If
            tempdata2 = Val("&H" & hexg & hexh & hexn & hexm)
        Else

            bord1 = (slot1.CheckState) Or (slot1b.CheckState << 1) Or (slot2.CheckState << 2) Or (slot2b.CheckState << 3) Or _
             (slot3.CheckState << 4) Or (slot3b.CheckState << 5) Or (slot4.CheckState << 6) Or (slot4b.CheckState << 7)
            bord2 = (slot5.CheckState) Or (slot5b.CheckState << 1) Or (slot6.CheckState << 2) Or (slot6b.CheckState << 3) Or _
                    (slot7.CheckState << 4) Or (slot7b.CheckState << 5) Or (slot8.CheckState << 6) Or (slot8b.CheckState << 7)
            tempdata2 = bord1 + bord2 * 256
            y = 0
            resp = 0
            For I = 1 To 15
                If tempdata2 And 1 Then
                    y = I
                    Exit For
                End If
                tempdata2 >>= 1
            Next
            ' The new protocol is sent the 0-based index y-1 here, while SetSlotsDHTWIN sends y
            ' itself.
            I = y - 1
            SenddataDH8("S" + Chr(I) + Chr(bord2) + Chr(bord1))
            'Set Slot '
            tempdata2 = bord1 + bord2 * 256
        End If

        resetInfo()
        ' tempdata2 is shifted right once per pass, so bit 0 always belongs to slot I. "tx" plus
        ' (I-1) Or 10 hex switches the base unit to that slot before the card is queried.
        For I = 1 To 16
            If tempdata2 And 1 Then
                resp = I - 1
                resp = resp Or &H10
                SenddataDH8("tx" + LCase(Hex(resp)))
                sleep(500)
                dodownload = False
                Boardtype = ""
                ' The full check goes through ConnectBoard for every card, so old loaders that
                ' need the ESC handshake still answer. The help text advises turning the quick
                ' check off for very old firmware.
                If ShowVersionQuickBut.CheckState = Windows.Forms.CheckState.Unchecked Then
                    If dodownload = False Then
                        sleep(4000)
                        dodownload = ConnectBoard(Boardtype, SoftVersion)
                    End If
                    SP1.Close()
                    SP1.Open()
                    SP1.DiscardInBuffer()
                    SP1.Write("VER" + Chr(13))
                    sleep(200)
                    If SP1.BytesToRead() Then
                        Dim hh = Trim(SP1.ReadExisting())
                        display(hh)

                        ' A valid VER reply has "Ver" at columns 6 to 8 and the version at 9 to
                        ' 13. The ident reply then gives the type at columns 17 to 20, in the same
                        ' way as in ConnectBoard.
                        If Mid(hh, 6, 3) = "Ver" Then
                            Versionlabel.Text = "Version " + Mid(hh, 9, 5)
                            SoftVersion = Mid(hh, 9, 5)
                            CardsArr(1, I) = SoftVersion 'card version
                            SetSlotColor(I, Drawing.Color.ForestGreen)
                            SP1.Write("ident" + Chr(13))
                            sleep(200)
                            Boardtype = Trim(SP1.ReadExisting())
                            display(Boardtype)
                            CardsArr(0, I) = Mid(Boardtype, 17, 4)
                        Else
                            CardsArr(1, I) = "no con"
                            SetSlotColor(I, Drawing.Color.Red)
                        End If
                    Else
                        CardsArr(1, I) = "no con"
                        SetSlotColor(I, Drawing.Color.Red)
                    End If

                    SP1.Close()
                Else
                    SP1.Close()
                    SP1.Open()
                    SP1.DiscardInBuffer()
                    SP1.Write("SINFO" + Chr(13))
                    sleep(500)
                    If SP1.BytesToRead() Then
                        Dim hh = Trim(SP1.ReadExisting())
                        display(hh)
                        ' A quick reply containing "*Done" carries the version as raw bytes at
                        ' positions 5 and 6, shown in hex. Bytes 1F and 06 give "1F.6", because
                        ' Hex adds no leading zero.
                        If InStr(hh, "*Done") Then
                            Versionlabel.Text = "Version " + Hex(Asc(Mid(hh, 5, 1))) + "." + Hex(Asc(Mid(hh, 6, 1)))
                            SoftVersion = Hex(Asc(Mid(hh, 5, 1))) + "." + Hex(Asc(Mid(hh, 6, 1)))
                            CardsArr(1, I) = SoftVersion 'card version
                            SetSlotColor(I, Drawing.Color.ForestGreen)
                            CardsArr(0, I) = "FTDB"
                        Else
                            CardsArr(1, I) = "no con"
                            SetSlotColor(I, Drawing.Color.Red)
                            ' When an odd (main) slot does not answer, its even partner is marked
                            ' as well and skipped. The extra shift and the I += 1 move both the
                            ' mask and the loop counter past it. For example, a failure at slot 3
                            ' also marks slot 4, and the next pass is slot 5.
                            If I Mod 2 = 1 Then
                                tempdata2 >>= 1
                                I += 1
                                CardsArr(1, I) = "no con"
                                SetSlotColor(I, Drawing.Color.Red)
                            End If
                        End If
                    Else
                        CardsArr(1, I) = "no con"
                        SetSlotColor(I, Drawing.Color.Red)
                        If I Mod 2 = 1 Then
                            tempdata2 >>= 1
                            I += 1
                            CardsArr(1, I) = "no con"
                            SetSlotColor(I, Drawing.Color.Red)
                        End If
                    End If
                    SP1.Close()
                End If
            End If
            tempdata2 >>= 1
            Doevents()

            SetSlotLabel()
        Next
        SP1.Close()
        SP1.Open()
        ' "restart" is needed only after full checks, because only those put cards into the
        ' loader.
        If ShowVersionQuickBut.CheckState = Windows.Forms.CheckState.Unchecked Then
            SP1.Write("restart" + Chr(13))
            SP1.Close()
        End If
        SenddataDH8("mres")
        For I = 1 To 16
            display("slot " & I & " " & CardsArr(0, I) & " ver:" & CardsArr(1, I))
        Next
        ShowVersion.Text = "Show version"
        resetInfo()
    End Sub

    ''' <summary>
    ''' Maps the linear slot number to its check box. Odd numbers are the main slots and even
    ''' numbers the "b" slots, so 1 is slot1, 2 is slot1b and 16 is slot8b. Numbers outside 1 to 16
    ''' change nothing.
    ''' </summary>
    Public Sub SetSlotColor(ByVal nr As Integer, ByVal C As Drawing.Color)
        Select Case nr
            Case 1
                slot1.ForeColor = C
            Case 2
                slot1b.ForeColor = C
            Case 3
                slot2.ForeColor = C
            Case 4
                slot2b.ForeColor = C
            Case 5
                slot3.ForeColor = C
            Case 6
                slot3b.ForeColor = C
            Case 7
                slot4.ForeColor = C
            Case 8
                slot4b.ForeColor = C
            Case 9
                slot5.ForeColor = C
            Case 10
                slot5b.ForeColor = C
            Case 11
                slot6.ForeColor = C
            Case 12
                slot6b.ForeColor = C
            Case 13
                slot7.ForeColor = C
            Case 14
                slot7b.ForeColor = C
            Case 15
                slot8.ForeColor = C
            Case 16
                slot8b.ForeColor = C
        End Select

    End Sub

    ''' <summary>
    ''' Four times over, this sends the fixed command sequence: each single-bit ul and uh value,
    ''' then every tx10 to tx1f selection, framed by "mres".
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim I As Integer
        For I = 1 To 4
            SenddataDH8("mres")

            SenddataDH8("ul02")
            SenddataDH8("ul04")
            SenddataDH8("ul08")
            SenddataDH8("ul10")
            SenddataDH8("ul20")
            SenddataDH8("ul40")

            SenddataDH8("uh80")
            SenddataDH8("uh01")
            SenddataDH8("uh02")
            SenddataDH8("uh04")
            SenddataDH8("uh08")
            SenddataDH8("uh10")
            SenddataDH8("uh20")
            SenddataDH8("uh40")
            SenddataDH8("uh80")


            SenddataDH8("tx10")
            SenddataDH8("tx11")
            SenddataDH8("tx12")
            SenddataDH8("tx13")
            SenddataDH8("tx14")
            SenddataDH8("tx15")
            SenddataDH8("tx16")
            SenddataDH8("tx17")
            SenddataDH8("tx18")
            SenddataDH8("tx19")
            SenddataDH8("tx1a")
            SenddataDH8("tx1b")
            SenddataDH8("tx1c")
            SenddataDH8("tx1d")
            SenddataDH8("tx1e")
            SenddataDH8("tx1f")
            SenddataDH8("mres")

        Next
    End Sub

    Private Sub showversions2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles showversions2.Click
        Dim str As String = ""
        Dim str1 As String = ""

        GetBoardData(str, str1)
        display(str)
        display(str1)
    End Sub

    ''' <summary>
    ''' Ticks all 16 slots and clears rows 0 and 1 of CardsArr, then reads every card again through
    ''' GetVersion. Row 2 is not touched, so autoupdate_Click keeps its earlier snapshot.
    ''' </summary>
    Private Sub ShowVersion_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowVersion.Click
        Dim i As Integer
        slot1.Checked = True
        slot2.Checked = True
        slot3.Checked = True
        slot4.Checked = True
        slot5.Checked = True
        slot6.Checked = True
        slot7.Checked = True
        slot8.Checked = True

        slot1b.Checked = True
        slot2b.Checked = True
        slot3b.Checked = True
        slot4b.Checked = True
        slot5b.Checked = True
        slot6b.Checked = True
        slot7b.Checked = True
        slot8b.Checked = True
        For i = 1 To 16
            CardsArr(0, i) = ""
            CardsArr(1, i) = ""
            SetSlotColor(i, Drawing.Color.Gray)
        Next

        SetSlotLabel()
        GetVersion()
        SetSlotLabel()
        Cancelbut.Visible = False

    End Sub

    'set slot ident color
    Public Function SetSlotIdent(ByVal ident) As Boolean
        ' Row 0 must have been filled by GetVersion first. The match is exact, so "TDB " (with its
        ' trailing space) matches the 4-character type field, and empty entries never match a
        ' non-empty ident.
        slot1.Checked = False
        slot2.Checked = False
        slot3.Checked = False
        slot4.Checked = False
        slot5.Checked = False
        slot6.Checked = False
        slot7.Checked = False
        slot8.Checked = False

        slot1b.Checked = False
        slot2b.Checked = False
        slot3b.Checked = False
        slot4b.Checked = False
        slot5b.Checked = False
        slot6b.Checked = False
        slot7b.Checked = False
        slot8b.Checked = False

        If CardsArr(0, 1) = ident Then slot1.Checked = True
        If CardsArr(0, 2) = ident Then slot1b.Checked = True
        If CardsArr(0, 3) = ident Then slot2.Checked = True
        If CardsArr(0, 4) = ident Then slot2b.Checked = True
        If CardsArr(0, 5) = ident Then slot3.Checked = True
        If CardsArr(0, 6) = ident Then slot3b.Checked = True
        If CardsArr(0, 7) = ident Then slot4.Checked = True
        If CardsArr(0, 8) = ident Then slot4b.Checked = True
        If CardsArr(0, 9) = ident Then slot5.Checked = True
        If CardsArr(0, 10) = ident Then slot5b.Checked = True
        If CardsArr(0, 11) = ident Then slot6.Checked = True
        If CardsArr(0, 12) = ident Then slot6b.Checked = True
        If CardsArr(0, 13) = ident Then slot7.Checked = True
        If CardsArr(0, 14) = ident Then slot7b.Checked = True
        If CardsArr(0, 15) = ident Then slot8.Checked = True
        If CardsArr(0, 16) = ident Then slot8b.Checked = True
        Doevents()
        ' True when at least one slot holds a card of the requested type. autoupdate_Click skips
        ' that board type otherwise.
        Return slot1.Checked Or slot1b.Checked Or slot2.Checked Or slot2b.Checked Or slot3.Checked Or slot3b.Checked Or slot4.Checked Or slot4b.Checked Or slot5.Checked Or slot5b.Checked Or slot6.Checked Or _
                slot6b.Checked Or slot7.Checked Or slot7b.Checked Or slot8.Checked Or slot8b.Checked
    End Function

    Private Sub SetSlots_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetSlots.Click
        SetSlotsDHTWIN()
    End Sub

    Private Sub SetSlotLabel()
        slot1alabel.Text = CardsArr(0, 1) + " " + CardsArr(1, 1)
        slot1blabel.Text = CardsArr(0, 2) + " " + CardsArr(1, 2)
        slot2alabel.Text = CardsArr(0, 3) + " " + CardsArr(1, 3)
        slot2blabel.Text = CardsArr(0, 4) + " " + CardsArr(1, 4)
        slot3alabel.Text = CardsArr(0, 5) + " " + CardsArr(1, 5)
        slot3blabel.Text = CardsArr(0, 6) + " " + CardsArr(1, 6)
        slot4alabel.Text = CardsArr(0, 7) + " " + CardsArr(1, 7)
        slot4blabel.Text = CardsArr(0, 8) + " " + CardsArr(1, 8)
        slot5alabel.Text = CardsArr(0, 9) + " " + CardsArr(1, 9)
        slot5blabel.Text = CardsArr(0, 10) + " " + CardsArr(1, 10)
        slot6alabel.Text = CardsArr(0, 11) + " " + CardsArr(1, 11)
        slot6blabel.Text = CardsArr(0, 12) + " " + CardsArr(1, 12)
        slot7alabel.Text = CardsArr(0, 13) + " " + CardsArr(1, 13)
        slot7blabel.Text = CardsArr(0, 14) + " " + CardsArr(1, 14)
        slot8alabel.Text = CardsArr(0, 15) + " " + CardsArr(1, 15)
        slot8blabel.Text = CardsArr(0, 16) + " " + CardsArr(1, 16)
        Doevents()
    End Sub

    ''' <summary>
    ''' Sends "Ident" and collects text for up to 4 seconds, or until "-= Ident:" or "Done" appears.
    ''' An empty reply returns False, and only that case closes the port. A reply containing "Done"
    ''' is decoded as a 12-byte binary header. Otherwise the type and version are cut from fixed
    ''' offsets after the marker; the result is True even when the marker is missing, and the
    ''' outputs then stay empty.
    ''' </summary>
    Public Function GetBoardData(ByRef Boardtype As String, ByRef Softver As String) As Boolean
        Boardtype = ""
        Softver = ""
        SP1.Close()
        SP1.Open()
        SP1.DiscardInBuffer()
        sleep(200)
        SP1.Write("Ident" + Chr(13))
        Dim i As Object, str As String
        Dim Start As Date = Now
        While InStr(str, "-= Ident:") = 0 And (InStr(str, "Done") = 0) And DateDiff("s", Start, Now) < 4
            str &= SP1.ReadExisting()
            sleep(50)
        End While
        str &= SP1.ReadExisting()

        If Trim(str) = "" Then 'No Module Else no board
            GetBoardData = False
            SP1.Close()
        ElseIf (InStr(str, "Done")) Then
            '-= Ident: FTDB V-1F.06 Done == both lines on line 1 for new protocol'
            Dim Buf(11) As Byte
            ' The first 12 characters are turned back into bytes with Asc, so the reply must be at
            ' least 12 characters long for the header to decode.
            For i = 0 To 11
                Buf(i) = Asc(Mid(str, i + 1, 1))
                display(Buf(i))
            Next
            Info_Header = BytesToInfoHeader(Buf)
            display(Info_Header.FrontendType)
            display(Info_Header.Major_SW)
            display(Info_Header.Minor_SW)
            display(Info_Header.Module_Id)
            ' A non-zero Module_Id is reported as "FTDB" and zero as "TDB". The version is shown
            ' as two hex numbers, for example 1F and 06 give "1F.6".
            Boardtype = IIf(Info_Header.Module_Id, "FTDB", "TDB")
            Softver = Hex(Info_Header.Major_SW) + "." + Hex(Info_Header.Minor_SW)
            GetBoardData = True
        Else                    'new protocol 01'
            GetBoardData = True
            i = InStr(str, "-= Ident:")
            If i > 0 Then
                ' Example: with the marker at position i, the type is the 4 characters starting at
                ' i+19 and the version the 4 characters starting at i+30.
                Boardtype = Mid(str, i + 19, 4)
                Softver = Mid(str, i + 30, 4)
            End If
        End If
    End Function

    Private Sub Label2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label2.Click

    End Sub

    ''' <summary>
    ''' Layout of the binary header: bytes 0 to 3 are Module_Id, 4 and 5 are the software version, 6
    ''' and 7 are reserved, and 8 to 11 are FrontendType. BytesToInfoHeader fills it field by field
    ''' rather than by marshalling memory.
    ''' </summary>
    Structure InfoHeaderStruct
        Dim Module_Id As Integer
        Dim Major_SW As Byte
        Dim Minor_SW As Byte
        Dim Reserved1 As Byte
        Dim Reserved2 As Byte
        Dim FrontendType As Integer
    End Structure

    Delegate Sub rxDataDelegate()

    ''' <summary>
    ''' Copies any structure through unmanaged memory into a byte array of its marshalled size. The
    ''' temporary block is freed before returning.
    ''' </summary>
    Function StructToBytes(ByVal data As Object) As Byte()

        ' Allocate the Unmanaged Memory
        Dim BuffPtr As IntPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(data))

        Dim DataBuffer(Marshal.SizeOf(data) - 1) As Byte

        ' Copy a structure to unmanaged memory
        Marshal.StructureToPtr(data, BuffPtr, False)

        ' Copy from unmanaged memory to managed array
        Marshal.Copy(BuffPtr, DataBuffer, 0, Marshal.SizeOf(data))

        ' Release the Unmanaged Memory
        Marshal.FreeCoTaskMem(BuffPtr)

        Return DataBuffer

    End Function

    ''' <summary>
    ''' Multi-byte fields are read big-endian by building a hex string. For example, bytes 00 00 00
    ''' 01 give "&amp;H00000001", which is 1. Bytes 6 and 7 are not read, so the reserved fields
    ''' stay 0.
    ''' </summary>
    Function BytesToInfoHeader(ByVal Buf() As Byte) As Hauptform.InfoHeaderStruct
        Dim Info_Header As New InfoHeaderStruct

        Info_Header.Module_Id = "&H" & Buf(0).ToString("X2") & Buf(1).ToString("X2") & Buf(2).ToString("X2") & Buf(3).ToString("X2")
        Info_Header.Major_SW = Buf(4)
        Info_Header.Minor_SW = Buf(5)

        Info_Header.FrontendType = Val("&H" & Buf(8).ToString("X2") & Buf(9).ToString("X2") & Buf(10).ToString("X2") & Buf(11).ToString("X2"))
        BytesToInfoHeader = Info_Header
    End Function

    ''' <summary>
    ''' Pins the array so the garbage collector cannot move it while Marshal reads the structure
    ''' from its address.
    ''' </summary>
    Private Function BytesToStruct(ByVal Buff() As Byte, ByVal MyType As System.Type) As Object
        Dim pinHandle As GCHandle = GCHandle.Alloc(Buff, GCHandleType.Pinned)
        BytesToStruct = Marshal.PtrToStructure(pinHandle.AddrOfPinnedObject(), MyType)
    End Function

    ''' <summary>
    ''' After confirmation ("all programming data will be deleted"), selects the ticked slots, sends
    ''' "DoDefault" to the card on that slot, and restores the base unit with "mres".
    ''' </summary>
    Private Sub SetDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetDefault.Click
        If MsgBox("Alle Programierdaten werden gelöscht", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            SetSlotsDHTWIN()
            SP1.Close()


            SP1.Open()

            sleep(4000)
            SP1.Write("DoDefault" + Chr(13))
            sleep(4000)
            SenddataDH8("mres")
            SP1.Close()
        End If
    End Sub

    Private Sub GroupBox3_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupBox3.DoubleClick
        ' The seven other slots are set from slot1's old value before slot1 itself is flipped, so
        ' all eight end up with the same new state. Flipping slot1 first would leave the others
        ' opposite to it.
        slot2.Checked = Not slot1.Checked
        slot3.Checked = Not slot1.Checked
        slot4.Checked = Not slot1.Checked
        slot1b.Checked = Not slot1.Checked
        slot2b.Checked = Not slot1.Checked
        slot3b.Checked = Not slot1.Checked
        slot4b.Checked = Not slot1.Checked
        slot1.Checked = Not slot1.Checked
    End Sub

    Private Sub GroupBox3_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox3.Enter

    End Sub

    Private Sub GroupBox2_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupBox2.DoubleClick
        ' Same toggle for slots 5 to 8. slot5 must be changed last so the others take its new
        ' value.
        slot6.Checked = Not slot5.Checked
        slot7.Checked = Not slot5.Checked
        slot8.Checked = Not slot5.Checked
        slot5b.Checked = Not slot5.Checked
        slot6b.Checked = Not slot5.Checked
        slot7b.Checked = Not slot5.Checked
        slot8b.Checked = Not slot5.Checked
        slot5.Checked = Not slot5.Checked
    End Sub

    Private Sub GroupBox2_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox2.Enter

    End Sub

    Private Sub lightbulbrx_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lightbulbrx.Click

    End Sub

    ''' <summary>
    ''' Prints the German operating notes to the log. It covers the autoupdate of all cards in the
    ''' base unit, downloading the latest firmware, loading firmware from a local drive, single-card
    ''' update with the setup switch set, and turning the quick check off for very old firmware.
    ''' </summary>
    Private Sub Helpbut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Helpbut.Click
        display("-----------------------")
        display("bedienung:")
        display("-----------------------")
        display("Autoupdate: Updated alle Pal Karten in ein DH8Twin Basisgerät")
        display("-----------------------")
        display("Download Firmware: Lädt die neuste Kartenfirmware aus dem Internet")
        display("-----------------------")
        display("Load Firmware: Lädt Kartenfirmware von locale Datenträger")
        display("-----------------------")
        display("Einzel Update: Um Karten einzeln upzudaten (setup Schalter setzen!)")
        display("-----------------------")
        display("Schnelle Check: Bei ganz alte Kartenfirmware ausschalten")
        display("-----------------------")
    End Sub
End Class
