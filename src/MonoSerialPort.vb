'The serial port as the program reads it: .NET's ReadExisting returns an empty string when nothing is
'waiting, where Mono's waits ReadTimeout and throws a TimeoutException.
Public Class MonoSerialPort
    Inherits System.IO.Ports.SerialPort

    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyBase.New(container)
    End Sub

    Public Shadows Function ReadExisting() As String
        If BytesToRead = 0 Then Return ""
        Return MyBase.ReadExisting()
    End Function
End Class
