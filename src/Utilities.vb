Namespace Utilities

    Public Module globalvar
        Public canceld As Boolean
        Public debugmode As Boolean
        Public savetofile As Boolean
        Public Lastreceivecom As Double
    End Module

    Public Structure Xpackagetype
        Dim SOH As Byte
        Dim Packet As Byte
        Dim compliment As Byte
        Dim data() As Byte
        Dim checksum As Integer
    End Structure

    Public Module Tools

        Public Sub sleep(ByVal ms As Integer)
            System.Threading.Thread.Sleep(ms)
        End Sub

        Public Sub Doevents()
            ' Runs pending window messages. This lets a long loop on the window thread keep the
            ' window drawn and lets click handlers, such as a cancel button's, run in the middle
            ' of that loop.
            Application.DoEvents()
        End Sub

        'clock in seconds
        Public Function NowTimer() As Double
            ' Stopwatch ticks since an arbitrary start, divided by ticks per second. Only the
            ' difference between two calls is meaningful.
            Return System.Diagnostics.Stopwatch.GetTimestamp() / System.Diagnostics.Stopwatch.Frequency
        End Function

        Public Function GetFileName(ByVal path As String) As String
            Return System.IO.Path.GetFileName(path)
        End Function

        Public Function GetFileSize(ByVal path As String) As Long
            Return FileLen(path)
        End Function

        'XModem CRC-16, polynomial &H1021, start value 0
        Public Function CRC16(ByVal data() As Byte) As Integer
            Dim crc As Integer = 0
            Dim I, bit As Integer
            For I = 0 To data.Length - 1
                crc = crc Xor (CInt(data(I)) << 8)
                For bit = 1 To 8
                    If crc And &H8000 Then crc = (crc << 1) Xor &H1021 Else crc <<= 1
                    ' Keeps the value to 16 bits; otherwise the Integer left shift would leave
                    ' bits above bit 15 in the result. The ASCII bytes 123456789 give &H31C3.
                    crc = crc And &HFFFF
                Next
            Next
            Return crc
        End Function

    End Module

End Namespace
