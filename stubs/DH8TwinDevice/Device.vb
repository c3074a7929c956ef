' Stand-in for the DH8Twin base unit with its TDB/FTDB cards, a device this machine does not have.
' socat joins it to a pseudo-terminal, e.g.
'   socat pty,raw,echo=0,link=/dev/ttyUSB0 EXEC:"mono DH8TwinDevice.exe 0.15 1=TDB/01.20 4=FTDB/01.23"
' Arguments: the base unit's software version (its rswv answer), then position=type/version for each
' card (positions 1..16 = slot1, slot1b, slot2, ..., slot8b). It reads the line on standard input and
' answers on standard output. DTR, written by the preload library ptymodem.so to the file named by
' DH8TWIN_DTR: on = the base unit listens, off = the cards listen. What it does is logged on standard error.
Module Device
    Private Output As IO.Stream = Console.OpenStandardOutput()
    Private BaseVersion As String
    Private BaseCommand As String = ""
    Private DtrWasOn As Boolean
    Public Mask, Routed As Integer
    Private Cards(16) As Card

    Sub Main(ByVal args() As String)
        BaseVersion = args(0)
        For Each arg As String In args.Skip(1)
            Dim position As Integer = CInt(Split(arg, "=")(0))
            Dim typeAndVersion() As String = Split(Split(arg, "=")(1), "/")
            Cards(position) = New Card With {.Position = position, .Type = typeAndVersion(0).PadRight(4), .Version = typeAndVersion(1)}
        Next
        Dim received As New Concurrent.BlockingCollection(Of Integer)
        Dim reader As New Threading.Thread(
            Sub()
                Dim input As IO.Stream = Console.OpenStandardInput()
                Dim b As Integer
                Do
                    b = input.ReadByte()
                    received.Add(b)
                Loop While b >= 0
            End Sub)
        reader.IsBackground = True
        reader.Start()
        Do
            Dim b As Integer
            If received.TryTake(b, 50) Then
                If b < 0 Then Exit Do
                Receive(ChrW(b))
            End If
            For Each c As Card In Cards
                If c IsNot Nothing Then c.Tick()
            Next
        Loop
    End Sub

    Private Sub Receive(ByVal c As Char)
        Dim dtrFile As String = Environment.GetEnvironmentVariable("DH8TWIN_DTR")
        Dim dtrOn As Boolean = IO.File.Exists(dtrFile) AndAlso IO.File.ReadAllText(dtrFile).Trim() = "1"
        If dtrOn Then
            If Not DtrWasOn Then BaseCommand = ""
            BaseCommand &= c
            If BaseCommand.Length = 4 Then
                BaseUnit(BaseCommand)
                BaseCommand = ""
            End If
        Else
            For position As Integer = 1 To 16
                If (Mask And (1 << (position - 1))) <> 0 AndAlso Cards(position) IsNot Nothing Then Cards(position).Receive(c)
            Next
        End If
        DtrWasOn = dtrOn
    End Sub

    'the base unit's 4-byte commands
    Private Sub BaseUnit(ByVal command As String)
        Dim answer As String = "ok"
        Dim value As Integer = Val("&H" & Mid(command, 3, 2))
        If command = "mres" Then
            Mask = 0
            Routed = 0
        ElseIf command = "rswv" Then
            answer = BaseVersion
        ElseIf command.StartsWith("ul") Then
            Mask = (Mask And &HFF00) Or value
        ElseIf command.StartsWith("uh") Then
            Mask = (Mask And &HFF) Or (value << 8)
        ElseIf command.StartsWith("tx") Then
            Routed = If((value And &H10) <> 0, (value And &HF) + 1, 0)
        ElseIf command.StartsWith("S") Then
            Routed = AscW(command(1))
            Mask = (AscW(command(2)) << 8) Or AscW(command(3))
        Else
            answer = "??"
        End If
        Console.Error.WriteLine("base " & Escape(command) & ": mask " & Hex(Mask) & " routed " & Routed)
        Send(answer & vbCrLf)
    End Sub

    Private Function Escape(ByVal text As String) As String
        Return String.Concat(text.Select(Function(c) If(AscW(c) < 32 OrElse AscW(c) > 126, "<" & AscW(c) & ">", c.ToString())))
    End Function

    Public Sub Send(ByVal text As String)
        Dim bytes() As Byte = System.Text.Encoding.GetEncoding(28591).GetBytes(text)
        Output.Write(bytes, 0, bytes.Length)
        Output.Flush()
    End Sub
End Module

'one card: running firmware or its bootloader; its answers reach the PC only while it is routed
Class Card
    Public Position As Integer, Type, Version As String
    Private InBootloader, Receiving As Boolean
    Private Line As String = ""
    Private Length, Block, CLeft As Integer
    Private CDue, DoneDue As Date
    Private Packet As New List(Of Byte)
    Private Image As New List(Of Byte)

    Private Sub Answer(ByVal text As String)
        If Routed = Position Then Send(text)
    End Sub

    Public Sub Receive(ByVal c As Char)
        If Receiving Then
            XModem(CByte(AscW(c)))
        ElseIf c = ChrW(27) Then
            If Not InBootloader Then
                InBootloader = True
                Line = ""
                Console.Error.WriteLine("card " & Position & ": bootloader")
                Answer("Press ESC to Start" & vbCrLf)
            End If
        ElseIf c = vbCr Then
            If Line <> "" Then Command(Line)
            Line = ""
        ElseIf AscW(c) >= 32 Then
            Line &= c
        End If
    End Sub

    Private Sub Command(ByVal text As String)
        Dim word As String = UCase(Split(text, " ")(0))
        If InBootloader Then
            If word = "IDENT" Then
                Answer(text & vbCrLf & "TorleNia " & Type & " Bootloader" & vbCrLf)
            ElseIf word = "VER" Then
                Answer(text & vbCrLf & "Ver" & Version & vbCrLf)
            ElseIf word = "RESTART" Then
                InBootloader = False
                Console.Error.WriteLine("card " & Position & ": firmware " & Version)
            ElseIf word = "UPDATE" Then
                Length = CInt("&H" & Split(text, " ")(1))
                Receiving = True
                Block = 1
                CLeft = 3
                CDue = Now.AddMilliseconds(300)
                Packet.Clear()
                Image.Clear()
                Answer("Waiting for XModem" & vbCrLf)
            Else
                Answer(text & vbCrLf & "?" & vbCrLf)
            End If
        ElseIf word = "SINFO" And Type = "FTDB" Then
            Answer("INFO" & ChrW(CInt("&H" & Left(Version, 2))) & ChrW(CInt("&H" & Right(Version, 2))) & " *Done" & vbCrLf)
        ElseIf word = "IDENT" Then
            Answer("-= Ident: Board".PadRight(19) & Type & " Ver".PadRight(7) & Version & vbCrLf)
        ElseIf word = "DODEFAULT" Then
            Console.Error.WriteLine("card " & Position & ": settings cleared")
        End If
    End Sub

    Private Sub XModem(ByVal b As Byte)
        If Packet.Count = 0 And b = 4 Then
            Receiving = False
            Answer(ChrW(6))
            If Image.Count >= Length And Length >= 24 Then
                Version = System.Text.Encoding.GetEncoding(28591).GetString(Image.ToArray(), 19, 5)
                Console.Error.WriteLine("card " & Position & ": flashed " & Length & " bytes, version " & Version)
            End If
            DoneDue = Now.AddSeconds(1)
        ElseIf Packet.Count = 0 And b = 24 Then
            Receiving = False
            Console.Error.WriteLine("card " & Position & ": transfer cancelled")
        ElseIf Packet.Count > 0 Or b = 2 Then
            CLeft = 0
            Packet.Add(b)
            If Packet.Count = 1029 Then
                Dim data() As Byte = Packet.GetRange(3, 1024).ToArray()
                If Packet(1) = (Block And 255) And Packet(2) = 255 - Packet(1) And
                   Crc16(data) = (CInt(Packet(1027)) << 8 Or Packet(1028)) Then
                    Image.AddRange(data)
                    Block += 1
                    Answer(ChrW(6))
                Else
                    Console.Error.WriteLine("card " & Position & ": block " & Packet(1) & " rejected")
                    Answer(ChrW(&H15))
                End If
                Packet.Clear()
            End If
        End If
    End Sub

    Private Shared Function Crc16(ByVal data() As Byte) As Integer
        Dim crc As Integer = 0
        For Each b As Byte In data
            crc = crc Xor (CInt(b) << 8)
            For bit As Integer = 1 To 8
                crc = If((crc And &H8000) <> 0, (crc << 1) Xor &H1021, crc << 1) And &HFFFF
            Next
        Next
        Return crc
    End Function

    'the C that asks for the first block, and the line after the last one
    Public Sub Tick()
        If Receiving And CLeft > 0 And Now >= CDue Then
            CLeft -= 1
            CDue = Now.AddSeconds(1)
            Answer("C")
        End If
        If DoneDue <> Nothing And Now >= DoneDue Then
            DoneDue = Nothing
            Answer("Programming Done" & vbCrLf)
        End If
    End Sub
End Class
