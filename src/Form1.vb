Public Class Form1

    ''' <summary>
    ''' Crawl thread, aborted when the form closes.
    ''' </summary>
    Private CrawlThread As Threading.Thread

    Dim urlRewrites As New Collection
    Dim MirroredURIs As New Collection
    ''' <summary>
    ''' One client per download slot; the slot index is the clientID used by TriggerDownload and
    ''' FileCompleted.
    ''' </summary>
    Dim Clients(0 To 7) As System.Net.WebClient
    ''' <summary>
    ''' Each entry is "pictureURL|localPath", read 1-based through curFile.
    ''' </summary>
    Dim Files As New Collection
    Dim curFile As Integer
    Dim ImagesProcessed As Integer
    Dim PicCount As Integer
    Dim Downloading As Boolean

    Dim CurrentFiles(0 To 7) As String

    Delegate Sub ShowStatus(ByVal Status As String)
    Public Sub ShowStatus_(ByVal Status As String)
        lblStatus.Text = Status
    End Sub
    Delegate Sub TextboxEnable(ByVal Enable As Boolean)
    Public Sub TextboxEnable_(ByVal Enable As Boolean)
        txtURI.Enabled = Enable
        btnStart.Enabled = Enable
        btnBrowse.Enabled = Enable
        txtRoot.Enabled = Enable
    End Sub
    Delegate Sub UpdateProgress(ByVal Percentage As Double)
    Public Sub UpdateProgress_(ByVal Percentage As Double)
        pbProgress.Maximum = 100
        pbProgress.Minimum = 0
        pbProgress.Value = Percentage
        If Downloading Then
            ' The crawl fills only about half the bar, so this rescales 50-100 to 0-100: a bar
            ' value of 75 shows 50.00%.
            ShowStatus_("Downloading images - " & FormatNumber((Percentage - 50) * 2, 2, TriState.True, TriState.False, TriState.False) & "% complete")
        End If
    End Sub

    ''' <summary>
    ''' UserState holds clientID + 1, so subtracting 1 hands the next file to the client that just
    ''' finished.
    ''' </summary>
    Public Sub FileCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        'Each time a file is completed
        ' A failed download leaves an empty or partial file, which a later run would take as saved.
        If e.Error IsNot Nothing Then System.IO.File.Delete(CurrentFiles(e.UserState - 1))
        TriggerDownload(e.UserState - 1)
    End Sub

    Public Function GetURL(ByVal URI As String)
        Dim W As New System.Net.WebClient
        Try
            Return W.DownloadString(URI)
        Catch
            Return ""
        End Try

    End Function
    Public Function GetFile(ByVal URI As String, ByVal LocalFile As String)
        Dim W As New System.Net.WebClient
        Try
            W.DownloadFile(URI, LocalFile)
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Sub LoadImagePage(ByVal GalName As String, ByVal URL As String, ByVal SaveRoot As String)
        Dim Page As String = GetURL(URL)
        If Page = "" Then
            'Could not find page
            Exit Sub
        End If
        ' With every quote made single, attribute parsing only has to look for one quote
        ' character.
        Page = Page.Replace("""", "'")

        Dim Host As String = URL.Substring(0, URL.IndexOf("/", URL.IndexOf("://") + 3))

        'Find the name of the picture from the page title, the bit we are interested in follows directly after the ::
        Dim Index As Integer = Page.IndexOf("<title>") + 7
        Dim indexEnd As Integer = Page.IndexOf(" ::", Index)
        Dim PicName As String = Page.Substring(Index, indexEnd - Index)
        ' If the text before " ::" is not a .jpg name, the text after ":: " up to </title> is
        ' used.
        If Not PicName.ToLower.Contains(".jpg") Then
            Index = Page.IndexOf("<title>") + 7
            Index = Page.IndexOf(":: ", Index) + 3
            indexEnd = Page.IndexOf("</title>", Index)
            PicName = Page.Substring(Index, indexEnd - Index)
        End If
        PicName = ToSingleName(PicName)

        'Find the list of hyperlinks on the page

        Index = 0
        Do While Index > -1
            Index = Page.IndexOf("<img", Index + 1)
            If Index = -1 Then Exit Do

            'Bug fix: If this image is a link rather than a thumbnail, don't include it
            If Page.IndexOf("src=", Index) = -1 OrElse Page.IndexOf("src=", Index) > Page.IndexOf(">", Index) Then Continue Do

            'Find the target URI of this link
            Index = Page.IndexOf("src=", Index) + 4
            ' A quoted src ends at the matching quote, an unquoted one at the next space.
            If Page.Substring(Index, 1) = "'" Then
                'The url ends in a quote, not a space!
                indexEnd = Page.IndexOf(Page.Substring(Index, 1), Index + 1)
                Index += 1
            Else
                indexEnd = Page.IndexOf(" ", Index + 1)
            End If
            Dim PicLink As String = Page.Substring(Index, indexEnd - Index)
            If PicLink(0) = "/" Then
                PicLink = Host & PicLink
            End If

            If PicLink.Contains("newimages.fotopic.net") Then
                'Only picture resides here
                MkFolderR(SaveRoot & "\" & GalName & "\")
                ' Only the file name is checked, so an existing file of that name is never fetched
                ' again.
                If Not System.IO.File.Exists(SaveRoot & "\" & GalName & "\" & PicName) Then
                    'Only download pictures that don't exist
                    Files.Add(PicLink & "|" & SaveRoot & "\" & GalName & "\" & PicName)
                    Me.Invoke(New ShowStatus(AddressOf ShowStatus_), "Adding photo " & PicName)
                Else
                    Me.Invoke(New ShowStatus(AddressOf ShowStatus_), "Photo " & PicName & " exists in target - not downloading again")
                End If
            End If

        Loop
        ImagesProcessed += 1
    End Sub

    Public Sub GetIndexPage(ByVal URL As String, ByVal SaveRoot As String)

        Dim Page As String = GetURL(URL)
        If Page = "" Then
            'Could not find page
            Exit Sub
        End If
        Me.Invoke(New ShowStatus(AddressOf ShowStatus_), "Downloading index page " & URL)

        Page = Page.Replace("""", "'")

        Dim Host As String = URL.Substring(0, URL.IndexOf("/", URL.IndexOf("://") + 3))

        'Get the name of the gallery
        Dim Index As Integer = Page.IndexOf("<title>") + 7
        ' IndexEnd is a length here, not a position.
        Dim IndexEnd As Integer = Page.IndexOf("</title>", Index) - Index
        Dim GalName As String = Page.Substring(Index, IndexEnd)
        GalName = GalName.Replace("/", "_")
        GalName = GalName.Replace("\", "_")
        GalName = GalName.Replace("<", "_")
        GalName = GalName.Replace(">", "_")
        GalName = GalName.Replace("&", "_")
        GalName = GalName.Replace("|", "_")
        GalName = GalName.Replace(":", "_")
        GalName = ToSingleName(GalName)

        'Find the number of pictures in this gallery
        Index = Page.IndexOf("| Showing")
        Index = Page.IndexOf(" of ", Index) + 4
        IndexEnd = Page.IndexOf(" pictures", Index) - Index

        ' Each next page overwrites PicCount; text that is not a number makes ToInt32 throw.
        PicCount = Convert.ToInt32(Page.Substring(Index, IndexEnd))

        'Find the list of hyperlinks on the page
        Index = 0
        Do While Index > -1
            Index = Page.IndexOf("<a", Index + 1)
            ' This ends the current page only; a recursive call returns to the previous page's
            ' loop.
            If Index = -1 Then Exit Sub

            'Bug fix: If this URL is text rather than a link, don't include it
            If Page.IndexOf("href=", Index) = -1 OrElse Page.IndexOf("href=", Index) > Page.IndexOf(">", Index) Then Continue Do

            'Find the target URI of this link
            Index = Page.IndexOf("href=", Index) + 5
            Dim LinkEnd As Integer
            ' Once the opening quote is skipped, LinkEnd is the length between the quotes: a quote
            ' at 10 closing at 14 gives 14 - 10 - 1 = 3.
            If Page.Substring(Index, 1) = "'" Then
                'The url ends in a quote, not a space!
                LinkEnd = Page.IndexOf(Page.Substring(Index, 1), Index + 1) - Index - 1
                Index += 1
            Else
                LinkEnd = Page.IndexOf(" ", Index + 1) - Index
            End If

            'Bug fix: a 'Next' symbol appears to prevent the links from being found unless we force this!

            'Find the end of the <a> block
            Dim LinkTextStart As Integer = Page.IndexOf(">", Index) + 1
            Dim LinkTextLength As Integer = Page.IndexOf("</a>", LinkTextStart) - LinkTextStart
            Dim LinkText As String = Page.Substring(LinkTextStart, LinkTextLength)

            Dim Link As String = Page.Substring(Index, LinkEnd)

            If Link(0) = "/" Then
                'Insert the server bit for local links
                Link = Host & Link
            End If

            If Link(0) = "#" Then
                'Not interested in jump links
                Continue Do
            End If

            If Not Link.Contains("://") Then
                'This is a relative URL: enough to work out our YourPhotos page, but not to load the image page(page-level tags) so force the url into the link
                Link = Host & "/" & Link
            End If

            If URL.Length <= Link.Length Then
                ' Compares up to the first "." of URL; the length check above keeps Substring in
                ' range.
                If Link.Substring(0, URL.IndexOf(".")) = URL.Substring(0, URL.IndexOf(".")) Then
                    ' Next pages are crawled depth-first, so recursion depth grows with the page
                    ' count.
                    If LinkText = "Next --&gt;" Then
                        'This is a next page link on this domain
                        GetIndexPage(Link, SaveRoot)
                    End If
                End If
            End If
            If (Host.Length + 2) <= Link.Length Then
                If Link.Substring(0, Host.Length + 2) = Host & "/p" AndAlso Not MirroredURIs.Contains(Link) Then
                    'This is a picture page link, handle the download once though a thumbnail and its caption may both link it
                    MirroredURIs.Add(Link, Link)
                    LoadImagePage(GalName, Link, SaveRoot)
                End If
            End If
            ' 9 of 9 pictures gives 9 / 20 * 100 = 45, keeping the crawl under half the bar.
            Me.Invoke(New UpdateProgress(AddressOf UpdateProgress_), ImagesProcessed / (2 * (PicCount + 1)) * 100)

        Loop
    End Sub

    Public Sub BeginDL(ByVal Data As ThreadStartData)
        Files.Clear()
        MirroredURIs.Clear()
        ImagesProcessed = 0
        Me.Invoke(New TextboxEnable(AddressOf TextboxEnable_), False)

        GetIndexPage(Data.URI, Data.SaveRoot)
        ' Set only after the crawl so download status text does not replace the crawl messages.
        Downloading = True

        'Begin file download processes
        curFile = 1
        Dim DlProcess As Integer
        For DlProcess = 0 To 7
            Clients(DlProcess) = New System.Net.WebClient
            AddHandler Clients(DlProcess).DownloadFileCompleted, AddressOf FileCompleted
            ' The handler is attached before the first download so no completion is missed.
            TriggerDownload(DlProcess)
        Next

    End Sub

    Public Sub TriggerDownload(ByVal clientID As Integer)
        'Triggers file downloads for all clients until all files are processed
        ' Completions arrive on thread-pool threads together, so one at a time hands out curFile.
        SyncLock Files
            If curFile > Files.Count Then

                'Check to see if all clients are done
                Dim Counter As Long
                For Counter = 0 To 7
                    ' Slots not yet created are Nothing; a busy client will call back here when it
                    ' finishes.
                    If Clients(Counter) IsNot Nothing AndAlso Clients(Counter).IsBusy Then Exit Sub
                Next

                'If we have got here then all client processes are complete, so return
                Me.Invoke(New TextboxEnable(AddressOf TextboxEnable_), True)
                ' With fewer files than clients this can run more than once.
                Me.Invoke(New ShowStatus(AddressOf ShowStatus_), "Ready")
                Downloading = False
            Else


                ' VB Collection indexes start at 1, hence curFile starting at 1.
                Dim CurrentFileName As String = Files(curFile)
                Dim CurrentFile() As String = CurrentFileName.Split("|")
                CurrentFiles(clientID) = CurrentFile(1)
                Clients(clientID).DownloadFileAsync(New Uri(CurrentFile(0)), CurrentFile(1), clientID + 1)
                curFile += 1
                ' 10 images processed, curFile 4, 10 pictures and 10 files gives 14 / 21 * 100 ≈ 66.7.
                Me.Invoke(New UpdateProgress(AddressOf UpdateProgress_), ((ImagesProcessed + curFile) / (PicCount + Files.Count + 1)) * 100)
            End If
        End SyncLock
    End Sub

    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        Dim Data As New ThreadStartData
        Data.URI = txtURI.Text
        Data.SaveRoot = txtRoot.Text

        ' The crawl blocks on network calls, so it runs off the UI thread and reaches controls
        ' through Invoke.
        CrawlThread = New Threading.Thread(AddressOf BeginDL)
        CrawlThread.Start(Data)
    End Sub

    Private Function ToSingleName(ByVal Name As String) As String
        'Keep a name from the page to a single file or folder name
        Name = Name.Replace("/", "_").Replace("\", "_").Replace(":", "_")
        ' A name of only spaces and dots is not usable, so ".." becomes "__".
        If Name.Trim(" "c, "."c) = "" Then Name = Name.Replace(".", "_")
        Return Name
    End Function

    Sub MkFolderR(ByVal Path As String)
        'Recursive MkFolder
        Dim Segments() As String = Path.Split("\")

        Dim IndPath As String = ""
        Dim Ind As Integer
        For Ind = 0 To Segments.Length - 1
            ' "C:\a\b\" creates "C:\", then "C:\a\", then "C:\a\b\".
            IndPath &= Segments(Ind) & "\"
            If Not System.IO.Directory.Exists(IndPath) Then
                System.IO.Directory.CreateDirectory(IndPath)
            End If
        Next
    End Sub


    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Not CrawlThread Is Nothing Then CrawlThread.Abort()
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        If folderPicker.ShowDialog() = System.Windows.Forms.DialogResult.OK Then txtRoot.Text = folderPicker.SelectedPath
    End Sub
End Class
