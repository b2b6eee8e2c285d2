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

End Class
