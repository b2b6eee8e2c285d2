''' <summary>
''' Checks the print page's two outcomes that are not a PDF. With no Page value, the page returns
''' its own HTML form with an empty title and print area. A print that throws writes a line to the
''' day's error log. The log test uses a new client without the session that the base signs in, so
''' the user name is missing.
''' </summary>
Public Class PageTests
    Inherits PrintTest

    <Fact>
    Public Sub WithoutPageValueThePageAnswersWithItsOwnMarkup()
        Dim response = GetPage("")
        Dim html As String = response.Content.ReadAsStringAsync().Result
        Assert.Equal("text/html", response.Content.Headers.ContentType.MediaType)
        Assert.Contains("id=""frmPrintPreview""", html)
        Assert.Contains("<div id=""DivTitle""><span id=""spTitle""></span></div>", html)
        Assert.Contains("<div id=""PrintAreaDiv""></div>", html)
    End Sub

    <Fact>
    Public Sub PrintFailureIsLoggedToTheErrorlogFolder()
        ' Not signed in, the re-order print fails on the missing user name.
        Using anonymous As New HttpClient
            anonymous.GetAsync(PageAddress & "?Page=ReOrderLevel&Min=1&Max=0&Run=" & Id).Wait()
        End Using
        Dim log As String = IO.File.ReadAllText("../../src/Errorlog/ErrorLog_" & Date.Now.ToString("yyyy-MM-dd") & ".txt")
        Assert.Contains("Method : PrintReOrderLevel , Exception: Object reference not set to an instance of an object Exception Path : " &
                        "/PharmacyStore/PharmacyStorePrint.aspx?Page=ReOrderLevel&Min=1&Max=0&Run=" & Id & vbLf & "System.NullReferenceException", log)
    End Sub

End Class
