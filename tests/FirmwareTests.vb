'Firmware images: Load firmware from a file, Download and Upload firmware on the FTP server stand-in.
Public Class FirmwareTests
    ''' <summary>
    ''' The folder the local FTP server serves, taken from DH8TWIN_FTP_DIR. If that variable is
    ''' unset, Combine throws and every test in the class fails at construction.
    ''' </summary>
    Private ReadOnly ServerFolder As String = IO.Path.Combine(Environment.GetEnvironmentVariable("DH8TWIN_FTP_DIR"), "software kopfstationen", "firmware dh8twin")

    ''' <summary>
    ''' xUnit builds a new instance for each test. Each test therefore starts with no local images,
    ''' an empty server folder and the registry pointing at the local server.
    ''' </summary>
    Public Sub New()
        ClearImages()
        For Each f As String In IO.Directory.GetFiles(ServerFolder)
            IO.File.Delete(f)
        Next
        My.Computer.Registry.SetValue(Key, "ftpserver", "127.0.0.1:" & Environment.GetEnvironmentVariable("DH8TWIN_FTP_PORT") & "/")
    End Sub

    Private Function Local() As String()
        ' File names only, sorted, so listings compare as arrays whatever order the file system
        ' returns.
        Return IO.Directory.GetFiles(DataFolder, "*.img").Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f).ToArray()
    End Function

    Private Function OnServer() As String()
        Return IO.Directory.GetFiles(ServerFolder).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f).ToArray()
    End Function

    'runs a job, answering the password prompt and recording the messages it shows
    Private Function Messages(ByVal form As Hauptform, ByVal password As String, ByVal job As Action) As List(Of String)
        Dim seen As New List(Of String)
        Answer(Sub(dialog)
                   ' A dialog holding a text box is the password prompt: it receives the password
                   ' and its accept button is pressed. Any other dialog is recorded and closed.
                   Dim entry As TextBox = dialog.Controls.OfType(Of TextBox)().FirstOrDefault()
                   If entry Is Nothing Then
                       seen.Add(MessageText(dialog))
                       dialog.Close()
                   Else
                       entry.Text = password
                       dialog.AcceptButton.PerformClick()
                   End If
               End Sub)
        job()
        Return seen
    End Function

    <Fact>
    Public Sub LoadFirmwareStoresTheImageUnderItsHeaderNameAndReplacesTheOlderOfItsType()
        MakeImage(IO.Path.Combine(DataFolder, "DH8TWIN FTDB Ver  01.20.img"), "FTDB", "01.20", 100)
        MakeImage(IO.Path.Combine(DataFolder, "DH8TWIN TDB Ver   01.20.img"), "TDB", "01.20", 100)
        Dim chosen As String = MakeImage(IO.Path.Combine(IO.Path.GetTempPath(), "new ftdb.img"), "FTDB", "01.24", 3000)
        OnWindowThread(
            Sub()
                Dim form As Hauptform = ShowMain()
                form.OpenFileDialog.FileName = chosen
                Raise(form.OpenFileDialog, "OnFileOk", New ComponentModel.CancelEventArgs())
                ' The chosen FTDB 01.24 replaced the stored FTDB 01.20 under its header's name,
                ' and the TDB image stayed. In the expected names the version starts at the same
                ' column for both types.
                Assert.Equal({"DH8TWIN FTDB Ver  01.24.img", "DH8TWIN TDB Ver   01.20.img"}, Local())
                Assert.Contains("new ftdb.img 3000", form.Infotext.Text)
                ' The stored path is joined with a backslash whatever the platform, and the
                ' registry keeps the same text.
                Assert.Equal(DataFolder & "\DH8TWIN FTDB Ver  01.24.img", form.Filename.Text)
                Assert.Equal(form.Filename.Text, My.Computer.Registry.GetValue(Key, "SatModuleFilename", ""))
                form.OpenFileDialog.FileName = MakeImage(IO.Path.Combine(IO.Path.GetTempPath(), "new tdb.img"), "TDB", "01.31", 100)
                Raise(form.OpenFileDialog, "OnFileOk", New ComponentModel.CancelEventArgs())
                ' A newer TDB replaces only the TDB image.
                Assert.Equal({"DH8TWIN FTDB Ver  01.24.img", "DH8TWIN TDB Ver   01.31.img"}, Local())
                'the stored copy itself, chosen again, stays
                form.OpenFileDialog.FileName = IO.Path.Combine(DataFolder, "DH8TWIN TDB Ver   01.31.img")
                Raise(form.OpenFileDialog, "OnFileOk", New ComponentModel.CancelEventArgs())
                Assert.Equal({"DH8TWIN FTDB Ver  01.24.img", "DH8TWIN TDB Ver   01.31.img"}, Local())
            End Sub)
    End Sub

    <Fact>
    Public Sub DownloadReplacesTheLocalImagesWithTheServers()
        MakeImage(IO.Path.Combine(DataFolder, "DH8TWIN TDB Ver   01.20.img"), "TDB", "01.20", 100)
        MakeImage(IO.Path.Combine(ServerFolder, "DH8TWIN FTDB Ver  01.24.img"), "FTDB", "01.24", 5000)
        MakeImage(IO.Path.Combine(ServerFolder, "DH8TWIN TDB Ver   01.30.img"), "TDB", "01.30", 3000)
        OnWindowThread(
            Sub()
                Dim form As Hauptform = ShowMain()
                ' Download asks for no password and shows no message when the server has files.
                Assert.Empty(Messages(form, "", Sub() form.Internetupdate.PerformClick()))
                ' The local TDB 01.20, which the server lacks, is gone, so the local folder now
                ' mirrors the server exactly.
                Assert.Equal(OnServer(), Local())
                ' The first image is compared byte for byte, so the copy is complete.
                Assert.Equal(IO.File.ReadAllBytes(IO.Path.Combine(ServerFolder, Local()(0))), IO.File.ReadAllBytes(IO.Path.Combine(DataFolder, Local()(0))))
                Assert.Contains(form.Filename.Text, Local().Select(Function(f) DataFolder & "\" & f))
            End Sub)
    End Sub

    <Fact>
    Public Sub DownloadFromAnEmptyServerSaysSo()
        OnWindowThread(
            Sub()
                Dim form As Hauptform = ShowMain()
                Assert.Equal({"No sofware available"}, Messages(form, "", Sub() form.Internetupdate.PerformClick()))
            End Sub)
    End Sub

    <Fact>
    Public Sub UploadReplacesTheServersImagesWithTheLocalOnes()
        MakeImage(IO.Path.Combine(ServerFolder, "DH8TWIN TDB Ver   01.10.img"), "TDB", "01.10", 100)
        MakeImage(IO.Path.Combine(DataFolder, "DH8TWIN FTDB Ver  01.24.img"), "FTDB", "01.24", 5000)
        MakeImage(IO.Path.Combine(DataFolder, "DH8TWIN TDB Ver   01.30.img"), "TDB", "01.30", 3000)
        OnWindowThread(
            Sub()
                Dim form As Hauptform = ShowMain()
                ' A right-button release on Label2 starts the upload. One Upload OK appears per
                ' local image, and afterwards the server's TDB 01.10 is gone.
                Dim seen As List(Of String) = Messages(form, "FTP_PASSWORD", Sub() Raise(form.Label2, "OnMouseUp", New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0)))
                Assert.Equal({"Upload OK", "Upload OK"}, seen)
                Assert.Equal(Local(), OnServer())
            End Sub)
    End Sub

    <Fact>
    Public Sub UploadWithAWrongPasswordSaysPasswordError()
        MakeImage(IO.Path.Combine(DataFolder, "DH8TWIN TDB Ver   01.30.img"), "TDB", "01.30", 3000)
        OnWindowThread(
            Sub()
                Dim form As Hauptform = ShowMain()
                Dim seen As List(Of String) = Messages(form, "wrong", Sub() Raise(form.Label2, "OnMouseUp", New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0)))
                ' The refused login produces one message and leaves nothing on the server.
                Assert.Equal({"Password error"}, seen)
                Assert.Empty(OnServer())
            End Sub)
    End Sub
End Class
