''' <summary>
''' Checks the indent print. The constructor seeds an outlet, a user, an indent in the test's own
''' store with two lines, and stock rows in the store, the outlet and another location. Each test
''' then fetches the print page for an indent code. The first test reads the PDF's text and checks
''' the header, the indent details, each item line with its three stock columns, and the user line.
''' The others check that type codes print as their words, and that an indent code with no lines
''' still gives a whole PDF with the hospital header.
''' </summary>
Public Class IndentPreparationTests
    Inherits PrintTest

    Public Sub New()
        AddItems()
        Sql("INSERT INTO PHARMACYOUTLET (PHC_CODE, PHC_NAME) VALUES (@p0, 'Ward Pharmacy')", Id)
        Sql("INSERT INTO USERS VALUES (@p0, 'Ravi Kumar')", Id)
        Sql("INSERT INTO INDENT VALUES (@p0, '2026-12-01', @p1, @p0, @p0)", Id, Store)
        Sql("INSERT INTO INDENTDETAIL VALUES (@p0, @p0 || '1', 3), (@p0, @p0 || '2', 2)", Id)
        ' Paracetamol is in the store and the outlet, Cough Syrup only elsewhere in the hospital.
        Sql("INSERT INTO ITEMSTOCK (ISC_LOCCODE, ISC_ITCCODE, ISN_QOH) VALUES (@p1, @p0 || '1', 5), (@p0, @p0 || '1', 7), ('X' || @p0, @p0 || '2', 200)", Id, Store)
    End Sub

    Private Function GetIndent(ByVal incCode As String, ByVal type As String) As HttpResponseMessage
        Return GetPage("Page=IndentPreparation&Indentnumber=IND/001&Outlet=WARD%20PHARMACY&IncCode=" & incCode &
                       "&Remarks=urgent%20need&Date=01/12/2026&IndentType=" & type)
    End Function

    <Fact>
    Public Sub IndentIsPrintedAsAnInlinePdf()
        Dim response = GetIndent(Id, "S")
        AssertWholePdf(response)
        Assert.Equal("inline", response.Content.Headers.ContentDisposition.DispositionType)
        Dim text As String = TextOf(response)
        Assert.Contains("City Hospital 12 Main Road Kochi Phone : 0484 123 Email : info@city.test Main Store INDENT", text)
        ' The query's remarks "urgent need" come out title-cased, and type code S prints as
        ' Specific.
        Assert.Contains("Indent # : IND/001 Date : 01/12/2026 Outlet : Ward Pharmacy Type : Specific Remarks : Urgent Need", text)
        ' Prices and values at HON_DECIMAL (3) places; stock in the outlet, the hospital and the store.
        Assert.Contains("1 SYR Cough Syrup Nos 2 40.000 80.000 200 01/12/2026 2 TAB Paracetamol 500 Nos 3 12.500 37.500 7 12 5 01/12/2026", text)
        ' The printed time comes from the server's clock, so only its shape is matched.
        Assert.Matches("User : Ravi Kumar Printed : \d\d/\d\d/\d{4} \d\d:\d\d:\d\d [AP]M", text)
        Assert.DoesNotContain("[ReorderListData]", text)
    End Sub

    <Theory>
    <InlineData("P", "Pending req")>
    <InlineData("X", "Stock in Store")>
    Public Sub IndentTypeCodeIsPrintedAsItsText(ByVal code As String, ByVal expected As String)
        Assert.Contains("Type : " & expected & " Remarks", TextOf(GetIndent(Id, code)))
    End Sub

    <Fact>
    Public Sub IndentWithoutLinesStillGivesAPdfWithTheHospitalDetails()
        Dim response = GetIndent("none" & Id, "S")
        AssertWholePdf(response)
        Assert.Contains("City Hospital 12 Main Road Kochi Phone : 0484 123 Email : info@city.test", TextOf(response))
    End Sub

End Class
