''' <summary>
''' Checks the store return voucher. The constructor adds an outlet with two of its four licence
''' numbers and a return header in the test's store. Each test adds its own return lines, then
''' fetches the page with that return's serial number and the return details in the query string,
''' and reads its text. The tests cover the full voucher, the rate and the outlet's own TIN where
''' they are set, null decimal settings, and an unknown return.
''' </summary>
Public Class StoreReturnDirectTests
    Inherits PrintTest

    Public Sub New()
        AddItems()
        Sql("INSERT INTO PHARMACYOUTLET VALUES (@p0, 'Ward Pharmacy', 'PDL-1', 'PDL-2', NULL, NULL, NULL)", Id)
        Sql("INSERT INTO STORERETURN VALUES (@p1, @p0, @p0, '2026-12-02')", Id, Store)
    End Sub

    Private Function GetVoucher(ByVal slNo As String) As String
        Return TextOf(GetPage("Page=StoreReturnDirect&smcSlNo=" & slNo & "&retBy=Anu&recBy=Binu&retNo=RET-9&Date=02/12/2026&outletName=Ward%20Pharmacy&outletCode=" & Id))
    End Function

    <Fact>
    Public Sub VoucherIsShownInThePage()
        ' Three lines are given out of name order; the voucher sorts them by item. The totals sum
        ' to quantity 2+3+5=10 and amount 14+120+50=184.
        Sql("INSERT INTO STORERETURNDETAIL VALUES (@p1, @p0, @p0 || '1', 'B001', '2027-05-31', 10, 10, 8, 5, 50), " &
            "(@p1, @p0, @p0 || '2', 'C9', '2027-01-15', 40, 2, 35, 3, 120), (@p1, @p0, @p0 || '3', 'A7', '2026-12-31', 7, 10, 6, 2, 14)", Id, Store)
        Dim text As String = GetVoucher(Id)
        Assert.Contains("City Hospital 12 Main Road Kochi Phone : 0484 123 Email : info@city.test Main Store", text)
        ' The outlet has no TIN of its own, so the store's is shown for both.
        Assert.Contains("STORE RETURN VOUCHER Store : Main Store Return # : RET-9 DL.No :DL-A,DL-C TinNo :TIN-H1 " &
                        "Outlet : Ward Pharmacy Date : 02/12/2026 DL.No :PDL-1,PDL-2 TinNo :TIN-H1", text)
        ' MRP types P, B and N; the syrup's category keeps no batch.
        Assert.Contains("1 TAB Amoxicillin A7 31/12/2026 2 7.00/10.000 14.000 2 SYR Cough Syrup 15/01/2027 3 40.00/80.000 120.000 " &
                        "3 TAB Paracetamol 500 B001 31/05/2027 5 10.00/1 50.000 Total:10.000 184.000 " &
                        "Returned By: Anu Received By: Binu User: admin Date and Time:", text)
    End Sub

    <Fact>
    Public Sub RateAndTheOutletsOwnTinAreShownWhereSet()
        ' With PSC_SIAMT set to 'R', the line shows the rate (8.00) in place of MRP over pack.
        Sql("UPDATE PHARMACYSTORE SET PSC_SIAMT = 'R' WHERE PSC_CODE = @p0", Store)
        Sql("UPDATE PHARMACYOUTLET SET PHC_TINNO = 'PTIN-1' WHERE PHC_CODE = @p0", Id)
        Sql("INSERT INTO STORERETURNDETAIL VALUES (@p1, @p0, @p0 || '1', 'B001', '2027-05-31', 10, 10, 8, 5, 50)", Id, Store)
        Dim text As String = GetVoucher(Id)
        Assert.Contains("DL.No :PDL-1,PDL-2 TinNo :PTIN-1", text)
        Assert.Contains("1 TAB Paracetamol 500 B001 31/05/2027 5 8.00 50.000 Total:5.000", text)
    End Sub

    <Fact>
    Public Sub UnsetDecimalSettingsShowTheLinesWithoutDecimals()
        Sql("UPDATE HOSPITAL SET HON_DECIMAL = NULL, HON_INVENTORYDECIMAL = NULL")
        Sql("INSERT INTO STORERETURNDETAIL VALUES (@p1, @p0, @p0 || '1', 'B001', '2027-05-31', 10, 10, 8, 5, 50)", Id, Store)
        ' With both settings null, the same line prints as 10/1, 50 and totals 5 and 50, with no
        ' decimal places.
        Assert.Contains("1 TAB Paracetamol 500 B001 31/05/2027 5 10/1 50 Total:5 50", GetVoucher(Id))
    End Sub

    <Fact>
    Public Sub UnknownReturnShowsTheNoReportMessage()
        ' A serial number with no return rows gives this message instead of a voucher.
        Assert.Contains("No Store Return Direct Report !", GetVoucher("none" & Id))
    End Sub

End Class
