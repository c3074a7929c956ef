Namespace FTP

    Public Class FTPfileInfo
        Public Filename As String

        Public Sub New(ByVal Filename As String)
            Me.Filename = Filename
        End Sub
    End Class

    Public Class FTPdirectory
        Inherits List(Of FTPfileInfo)
    End Class

    Public Class FTPclient
        ''' <summary>
        ''' Every request made by GetRequest uses these three values exactly as they were passed to
        ''' the constructor.
        ''' </summary>
        Private Hostname, Username, Password As String

        Public Sub New(ByVal Hostname As String, ByVal Username As String, ByVal Password As String)
            Me.Hostname = Hostname
            Me.Username = Username
            Me.Password = Password
        End Sub

        'directory of the path, its files filtered by the pattern at the end (*.img)
        Public Function ListDirectoryDetail(ByVal path As String) As FTPdirectory
            Dim pattern As String = System.IO.Path.GetFileName(path)
            Dim ftp As Net.FtpWebRequest = GetRequest(Strings.Left(path, Len(path) - Len(pattern)), Net.WebRequestMethods.Ftp.ListDirectory)
            Dim result As New FTPdirectory
            Using reader As New IO.StreamReader(ftp.GetResponse().GetResponseStream())
                Dim line As String = reader.ReadLine()
                While line IsNot Nothing
                    ' Lowercasing both sides makes the Like match ignore case. The match runs on
                    ' the whole listing line, and only that line's last path segment is stored.
                    If LCase(line) Like LCase(pattern) Then result.Add(New FTPfileInfo(System.IO.Path.GetFileName(line)))
                    line = reader.ReadLine()
                End While
            End Using
            Return result
        End Function

        Public Sub Download(ByVal sourceFilename As String, ByVal localFilename As String, ByVal permitOverwrite As Boolean)
            Dim ftp As Net.FtpWebRequest = GetRequest(sourceFilename, Net.WebRequestMethods.Ftp.DownloadFile)
            ' The response stream opens before the local file, so a server error throws before any
            ' local file is created or truncated. With permitOverwrite False, CreateNew throws an
            ' IOException if the file exists. No exception is caught here.
            Using response As IO.Stream = ftp.GetResponse().GetResponseStream(), _
                  target As New IO.FileStream(localFilename, If(permitOverwrite, IO.FileMode.Create, IO.FileMode.CreateNew))
                response.CopyTo(target)
            End Using
        End Sub

        Public Function FtpDelete(ByVal filename As String) As Boolean
            Try
                ' Only a WebException, such as a refused delete, becomes False. Closing the
                ' response releases the request.
                GetRequest(filename, Net.WebRequestMethods.Ftp.DeleteFile).GetResponse().Close()
                Return True
            Catch ex As Net.WebException
                Return False
            End Try
        End Function

        Public Function Upload(ByVal localFilename As String, ByVal targetFilename As String) As Boolean
            Try
                Dim ftp As Net.FtpWebRequest = GetRequest(targetFilename, Net.WebRequestMethods.Ftp.UploadFile)
                ' The whole file is read into memory. A missing local file throws an IO exception
                ' that is not caught, unlike FTP failures.
                Dim bytes() As Byte = IO.File.ReadAllBytes(localFilename)
                Using target As IO.Stream = ftp.GetRequestStream()
                    target.Write(bytes, 0, bytes.Length)
                End Using
                ' The server's reply is fetched only after the request stream is closed, so a
                ' refused transfer can surface here as a WebException and give False.
                ftp.GetResponse().Close()
                Return True
            Catch ex As Net.WebException
                Return False
            End Try
        End Function

        Private Function GetRequest(ByVal path As String, ByVal method As String) As Net.FtpWebRequest
            Dim ftp As Net.FtpWebRequest = Net.WebRequest.Create("ftp://" + Hostname.TrimEnd("/"c) + "/" + path.Replace("\", "/").TrimStart("/"c))
            ftp.Credentials = New Net.NetworkCredential(Username, Password)
            ftp.Method = method
            Return ftp
        End Function

    End Class

End Namespace
