''' <summary>
''' Checks the re-order level print against three stock rows in the test's store, one per item. Each
''' test calls the page with Min and Max flags of 1 or 0. Min alone downloads StockReportPrint.pdf
''' with the items at or below their minimum, and max alone gives the items at or above their
''' maximum. Both flags give the items that meet either test, with both level columns. Neither flag
''' gives the page's HTML instead of a PDF.
''' </summary>
Public Class ReOrderLevelTests
    Inherits PrintTest

    Public Sub New()
        AddItems()
        ' Paracetamol is at its minimum, Cough Syrup below it, Amoxicillin at its maximum.
        Sql("INSERT INTO ITEMSTOCK VALUES (@p1, @p0 || '1', 10, 10, 100), (@p1, @p0 || '2', 5, 8, 150), (@p1, @p0 || '3', 50, 5, 50)", Id, Store)
    End Sub

    <Fact>
    Public Sub MinimumReportIsDownloadedGroupedByCategoryWithTheMinimumColumnOnly()
        Dim response = GetPage("Page=ReOrderLevel&Min=1&Max=0")
        AssertWholePdf(response)
        Assert.Equal("attachment", response.Content.Headers.ContentDisposition.DispositionType)
        Assert.Equal("StockReportPrint.pdf", response.Content.Headers.ContentDisposition.FileName)
        Dim text As String = TextOf(response)
        ' Unlike the indent print, no third address line (Kochi) appears. Categories print
        ' upper-cased and in name order, and Sl# runs on across them.
        Assert.Contains("City Hospital 12 Main Road Phone : 0484 123 Email : info@city.test MINIMUM RE-ORDER LEVEL REPORT FOR Main Store " &
                        "Store : Main Store Sl# Medicine Short Name Manufacturer Min Level Stock on Hand " &
                        "Category:SYRUPS 1 Cough Syrup CSY Acme Pharma 8 5 Category:TABLETS 2 Paracetamol 500 PCM Acme Pharma 10 10 User : admin Printed :", text)
    End Sub

    <Theory>
    <InlineData("0", "1", " MAXIMUM RE-ORDER LEVEL REPORT FOR Main Store Store : Main Store Sl# Medicine Short Name Manufacturer Max Level Stock on Hand " &
                          "Category:TABLETS 1 Amoxicillin AMX Acme Pharma 50 50 User :")>
    <InlineData("1", "1", " RE-ORDER LEVEL REPORT FOR Main Store Store : Main Store Sl# Medicine Short Name Manufacturer Min Level Max Level Stock on Hand " &
                          "Category:SYRUPS 1 Cough Syrup CSY Acme Pharma 8 150 5 Category:TABLETS 2 Amoxicillin AMX Acme Pharma 5 50 50 " &
                          "3 Paracetamol 500 PCM Acme Pharma 10 100 10 User :")>
    Public Sub MaximumAndBothFlagsPickTheirItemsHeadingAndColumns(ByVal min As String, ByVal max As String, ByVal expected As String)
        Dim response = GetPage("Page=ReOrderLevel&Min=" & min & "&Max=" & max)
        AssertWholePdf(response)
        ' Each expected text starts straight after the e-mail, so its heading is matched whole: "
        ' RE-ORDER" with its leading space cannot match inside MINIMUM or MAXIMUM.
        Assert.Contains("info@city.test" & expected, TextOf(response))
    End Sub

    <Fact>
    Public Sub WithNeitherFlagThePageAnswersWithItsOwnMarkup()
        ' With both flags 0 the query would match no row, and the page answers with HTML rather
        ' than an empty PDF.
        Dim response = GetPage("Page=ReOrderLevel&Min=0&Max=0")
        Assert.Equal("text/html", response.Content.Headers.ContentType.MediaType)
        Assert.Contains("<div id=""PrintAreaDiv""></div>", response.Content.ReadAsStringAsync().Result)
    End Sub

End Class
