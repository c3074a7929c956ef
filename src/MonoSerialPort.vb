'The serial port as the program reads it: .NET's ReadExisting returns an empty string when nothing is
'waiting, where Mono's waits ReadTimeout and throws a TimeoutException; and Mono never raises DataReceived,
'so a timer on the window's thread raises it once for each arrival of bytes on the open port.
Public Class MonoSerialPort
    Inherits System.IO.Ports.SerialPort

    Public Shadows Event DataReceived As System.IO.Ports.SerialDataReceivedEventHandler
    Private WithEvents Poller As Timer
    Private Waiting As Integer

    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyBase.New(container)
        Poller = New Timer(container) With {.Interval = 50, .Enabled = True}
    End Sub

    Public Shadows Function ReadExisting() As String
        If BytesToRead = 0 Then Return ""
        Return MyBase.ReadExisting()
    End Function

    Private Sub Poller_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Poller.Tick
        If IsOpen AndAlso BytesToRead > Waiting Then RaiseEvent DataReceived(Me, Nothing)
        Waiting = If(IsOpen, BytesToRead, 0)
    End Sub
End Class
