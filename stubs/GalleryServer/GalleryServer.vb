' Stand-in for the gallery web site, which cannot be reached from here. It serves the *.jpg files
' of one folder as one gallery: index pages, picture pages and the pictures, each made from the
' folder's files at every request, carrying what Form1.GetIndexPage and Form1.LoadImagePage read.
'   GalleryServer.exe PORT FOLDER    then type http://localhost:PORT/index.html into the program.
Public Module GalleryServer

    ''' <summary>
    ''' Pictures on one index page, fewer than a gallery holds so that "Next" pages are needed.
    ''' </summary>
    Const PerPage As Integer = 4
    ''' <summary>
    ''' LoadImagePage only takes pictures whose URL holds this host string, so picture URLs carry
    ''' it as their first path segment.
    ''' </summary>
    Const PictureHost As String = "newimages.fotopic.net"
    ''' <summary>
    ''' Ends every page, as a site's footer does: a tag that begins like a link and an image
    ''' without a source.
    ''' </summary>
    Const Footer As String = "<aside><img alt=''> Stand-in gallery</aside>"

    Sub Main(ByVal Args() As String)
        Start(CInt(Args(0)), Args(1))
        Console.WriteLine("Serving " & Args(1) & " at http://localhost:" & Args(0) & "/index.html (Ctrl+C stops)")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>
    ''' Starts answering on http://localhost:Port/ in the background; Stop on the listener ends it.
    ''' </summary>
    Public Function Start(ByVal Port As Integer, ByVal Folder As String) As HttpListener
        Dim Listener As New HttpListener
        Listener.Prefixes.Add("http://localhost:" & Port & "/")
        Listener.Start()
        Dim Acceptor As New Threading.Thread(
            Sub()
                Try
                    Do
                        Dim Context As HttpListenerContext = Listener.GetContext()
                        Threading.ThreadPool.QueueUserWorkItem(Sub() Answer(Context, Folder))
                    Loop
                Catch
                    'The listener was stopped
                End Try
            End Sub)
        Acceptor.IsBackground = True
        Acceptor.Start()
        Return Listener
    End Function

    Sub Answer(ByVal Context As HttpListenerContext, ByVal Folder As String)
        Dim Pictures() As String = Directory.GetFiles(Folder, "*.jpg")
        Array.Sort(Pictures, StringComparer.Ordinal)
        Dim Gallery As String = New DirectoryInfo(Folder).Name
        Dim Path As String = Context.Request.Url.AbsolutePath
        Dim Number As Integer
        Dim Body() As Byte = Nothing
        Try
            If Path = "/index.html" Then
                If Not Integer.TryParse(Context.Request.QueryString("page"), Number) Then Number = 1
                Body = Text.Encoding.UTF8.GetBytes(IndexPage(Pictures, Gallery, Number))
            ElseIf Path.StartsWith("/p") AndAlso Picture(Path.Substring(2), Pictures, Number) Then
                Body = Text.Encoding.UTF8.GetBytes("<html><head><title>" & IO.Path.GetFileName(Pictures(Number - 1)) & " :: " & Gallery &
                    "</title></head><body><img src=""/" & PictureHost & "/" & Number & """>" & Footer & "</body></html>")
            ElseIf Path.StartsWith("/" & PictureHost & "/") AndAlso Picture(Path.Substring(PictureHost.Length + 2), Pictures, Number) Then
                Body = File.ReadAllBytes(Pictures(Number - 1))
                Context.Response.ContentType = "image/jpeg"
            End If
            If Body Is Nothing Then
                Context.Response.StatusCode = 404
            Else
                Context.Response.ContentLength64 = Body.Length
                Context.Response.OutputStream.Write(Body, 0, Body.Length)
            End If
            Context.Response.Close()
        Catch
            'The client went away
        End Try
    End Sub

    ''' <summary>
    ''' True when Text is the 1-based number of one of the pictures.
    ''' </summary>
    Function Picture(ByVal Text As String, ByVal Pictures() As String, ByRef Number As Integer) As Boolean
        Return Integer.TryParse(Text, Number) AndAlso Number >= 1 AndAlso Number <= Pictures.Length
    End Function

    Function IndexPage(ByVal Pictures() As String, ByVal Gallery As String, ByVal Page As Integer) As String
        Dim First As Integer = (Page - 1) * PerPage + 1
        Dim Last As Integer = Math.Min(Page * PerPage, Pictures.Length)
        Dim Html As New Text.StringBuilder("<html><head><title>" & Gallery & "</title></head><body>" & vbLf)
        Html.Append("<p>| Showing " & Math.Min(First, Last) & " - " & Last & " of " & Pictures.Length & " pictures</p>" & vbLf)
        For Number As Integer = First To Last
            ' The thumbnail and the caption both link the picture page.
            Html.Append("<a href=""/p" & Number & """><img src=""/" & PictureHost & "/" & Number & """></a> <a href=""/p" & Number & """>" &
                IO.Path.GetFileName(Pictures(Number - 1)) & "</a>" & vbLf)
        Next
        If Last < Pictures.Length Then
            Html.Append("<a href=""/index.html?page=" & (Page + 1) & """>Next --&gt;</a>" & vbLf)
        End If
        Return Html.Append(Footer & "</body></html>").ToString()
    End Function
End Module
