''' <summary>
''' The mirror job through Form1 as the program shows it, against the stand-in gallery server.
''' </summary>
Public Class MirrorTests
    Implements IDisposable

    ''' <summary>
    ''' Each test object gets its own random folder under the temp path, so tests never share files,
    ''' and Dispose deletes the whole tree.
    ''' </summary>
    Private ReadOnly Work As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly Gallery As String = Path.Combine(Work, "Sample Gallery")
    Private ReadOnly Target As String = Path.Combine(Work, "Saved")
    Private ReadOnly Server As Net.HttpListener
    Private ReadOnly Url As String

    Public Sub New()
        Directory.CreateDirectory(Gallery)
        Directory.CreateDirectory(Target)
        ' The fixed seed gives the same bytes on every run; Bytes(100 * Number) holds 100 * Number
        ' + 1 bytes, so picture3.jpg is 301 bytes and no two pictures match.
        Dim Random As New Random(1)
        For Number As Integer = 1 To 10
            Dim Bytes(100 * Number) As Byte
            Random.NextBytes(Bytes)
            File.WriteAllBytes(Path.Combine(Gallery, "picture" & Number & ".jpg"), Bytes)
        Next
        ' Binding port 0 lets the system pick a free loopback port, and the probe is then stopped
        ' so the gallery server can take that port.
        Dim Probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Probe.Start()
        Dim Port As Integer = CType(Probe.LocalEndpoint, Net.IPEndPoint).Port
        Probe.Stop()
        Server = GalleryServer.GalleryServer.Start(Port, Gallery)
        Url = "http://localhost:" & Port & "/index.html"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Stop()
        Directory.Delete(Work, True)
    End Sub

    ''' <summary>
    ''' Fills the boxes, clicks Start and pumps messages until the run has ended: Start enabled
    ''' again and the status "Ready", unchanged for half a second.
    ''' </summary>
    Private Sub Mirror(ByVal GalleryUrl As String)
        Using Form As New SyraLix.Form1
            Form.Show()
            Form.Controls("txtURI").Text = GalleryUrl
            Form.Controls("txtRoot").Text = Target
            Dim Start As Button = Form.Controls("btnStart")
            Dim Started As Boolean
            ' Started becomes True once Start has been disabled, so a form that already reads
            ' Ready with Start enabled before the run begins does not end the wait.
            AddHandler Start.EnabledChanged, Sub() Started = Started Or Not Start.Enabled
            Start.PerformClick()
            Dim Limit As Stopwatch = Stopwatch.StartNew(), Settled As New Stopwatch
            ' Settled runs only while the ended state holds and resets whenever it lapses, so the
            ' loop stops after 500 ms of that state or after 60 seconds.
            Do While Limit.Elapsed.TotalSeconds < 60 AndAlso Settled.ElapsedMilliseconds < 500
                Application.DoEvents()
                Threading.Thread.Sleep(10)
                If Started AndAlso Start.Enabled AndAlso Form.Controls("lblStatus").Text = "Ready" Then
                    Settled.Start()
                Else
                    Settled.Reset()
                End If
            Loop
            Assert.True(Settled.IsRunning, "the run did not end at Ready with Start enabled")
            Form.Close()
        End Using
    End Sub

    Private Sub AssertMirrored(ByVal Name As String)
        ' Copies are expected in a folder named after the gallery folder, the name the server puts
        ' in every page title.
        Assert.Equal(File.ReadAllBytes(Path.Combine(Gallery, Name)), File.ReadAllBytes(Path.Combine(Target, "Sample Gallery", Name)))
    End Sub

    <Fact>
    Public Sub MirrorsEveryPictureOfEveryIndexPage()
        Mirror(Url)
        For Number As Integer = 1 To 10
            AssertMirrored("picture" & Number & ".jpg")
        Next
    End Sub

    <Fact>
    Public Sub PicturesInTheTargetAreNotFetchedAgain()
        ' This file is already in the target with other content, so a run that fetched picture3
        ' again would replace "mine".
        Dim Kept As String = Path.Combine(Target, "Sample Gallery", "picture3.jpg")
        Directory.CreateDirectory(Path.GetDirectoryName(Kept))
        File.WriteAllText(Kept, "mine")
        Mirror(Url)
        Assert.Equal("mine", File.ReadAllText(Kept))
        AssertMirrored("picture1.jpg")
        AssertMirrored("picture10.jpg")
    End Sub

    <Fact>
    Public Sub EmptyGalleryUrlEndsReadyAndSavesNothing()
        Mirror("")
        ' An empty URL must leave the target folder empty, without even the gallery folder.
        Assert.Empty(Directory.GetFileSystemEntries(Target))
    End Sub
End Class
