''' <summary>
''' Carries the gallery address and save folder from btnStart_Click into BeginDL on the crawl
''' thread.
''' </summary>
Public Class ThreadStartData
    Public URI As String
    Public SaveRoot As String
End Class
