' Renders one of three pharmacy store printouts, picked in Page_Load by the "Page" request value.
' Each print reads an HTML template from PharmacyStore/html under the site root and HTML-decodes
' it. It then replaces bracketed placeholders with request, session and business-layer values, and
' HospitalInformationIncReport fills in the hospital name and address. The indent and
' reorder-level prints turn the template into a PDF, with the item-table layout parsed out of the
' template by GenFunction.GetPrintTable. The store return voucher is placed into PrintAreaDiv as
' plain HTML instead. Each print method catches and logs its own exceptions and does not rethrow
' them, and the session must already hold StoreCounter, CounterName and UserName.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Security
Imports System.Web.SessionState
Imports System.Web.UI.HtmlControls
Imports Cylaza.Mediware.CAS.Domain
Imports System.Text
Imports Cylaza.Mediware.PdfGenerator
Imports System.IO
Imports Cylaza.Mediware.CAS.Core

''' <summary>
''' Implementing IRequiresSessionState gives the page read/write session access, which every print
''' path needs for the store counter and user values.
''' </summary>
Public Class PharmacyStore_PharmacyStorePrint
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents spTitle As System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Hidden only for the ReOrderLevel print.
    ''' </summary>
    Protected WithEvents DivTitle As System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Receives the finished store return voucher markup, so that print is shown as part of the
    ''' normal page render.
    ''' </summary>
    Protected WithEvents PrintAreaDiv As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents frmPrintPreview As System.Web.UI.HtmlControls.HtmlForm


    ''' <summary>
    ''' An unknown or missing "Page" value matches no Case, so nothing is printed and the page
    ''' renders its markup unchanged. This handler has no Try, so an exception raised while
    ''' converting arguments here escapes to ASP.NET.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim Type As String = Request("Page")

        Select Case Type
            Case "ReOrderLevel"
                Me.DivTitle.Visible = False
                ' Min and Max arrive as strings and are converted implicitly to the Integer
                ' parameters, so callers pass numeric flags such as 0 or 1.
                PrintReOrderLevel(Session("StoreCounter"), Request("Min"), Request("Max"))
            Case "IndentPreparation"
                Dim objGen As New GenFunction
                ' jQuery handed to GenFunction.RunScript shows elements with class TitleDisplay
                ' and hides the dialog title bar before the PDF is written.
                Dim strScript As String = "$('.TitleDisplay').show();$('.ui-dialog-titlebar').hide();"
                objGen.RunScript(Me, strScript, True)

                ' IncCode is the only key used to fetch item rows. The indent number, date,
                ' outlet, remarks and type are only copied into the printed header.
                IndentPreparation(Request("Indentnumber"), Request("Outlet"), Request("IncCode"), Request("Remarks"), Request("Date"), Request("IndentType"))
            Case "StoreReturnDirect"
                ' Unlike the other two prints, this one produces HTML in PrintAreaDiv rather than
                ' a PDF response.
                StoreReturnDirectPrint(Request("smcSlNo"), Request("retBy"), Request("recBy"), Request("retNo"), Request("Date"), Request("outletName"), Request("outletCode"))
        End Select

    End Sub

    ''' <summary>
    ''' Builds the indent PDF. It loads ReOrderLevelReport.html and takes the "[Item List]" layout
    ''' from it, then fetches indent rows by IncCode and emits one HTML row per data row, with one
    ''' cell per visible layout field chosen by field Id. Finally it writes the generator output to
    ''' the response as inline PDF. With no detail rows, only PrintedDate and the hospital
    ''' placeholders are replaced, yet a PDF is still produced.
    ''' </summary>
    Public Sub IndentPreparation(ByVal indent As String,
                              ByVal outlet As String,
                              ByVal IncCode As String,
                              ByVal remarks As String,
                              ByVal datelbl As String, ByVal type As String)


        Dim stbl As New StringBuilder
        Dim genFunc As New GenFunction

        ' dec is the number of decimal places used for Unit Price and Value.
        Dim dec As Integer = 2
        Dim qty As Integer = 0
        Dim price As Double = 0.0
        Dim value As Double = 0.0
        Try
            Dim pdfContent As String = ""
            ' Server.MapPath("~") gives the application's physical root, and the templates are
            ' read from there.
            Dim outputdir As String = Server.MapPath("~") + "/PharmacyStore/html/"

            Dim fil As System.IO.FileInfo
            fil = New System.IO.FileInfo(outputdir + "ReOrderLevelReport.html")
            Dim reader As System.IO.StreamReader = fil.OpenText()
            ' The file text is HTML-decoded before any placeholder is searched, so tags and tokens
            ' stored as entities in the file become literal markup.
            pdfContent = Server.HtmlDecode(reader.ReadToEnd())
            reader.Close()

            Dim dtprintdtlsval As New DataTable
            Dim objIncind As New IndentPreparationBLL
#Region "Print Layout"
            'Printing Layout

            Dim printTables As New PrintTableList


            ' The print-table definitions come from the template itself, so column order,
            ' visibility, titles and styles are controlled by editing the HTML file rather than
            ' this code.
            printTables = genFunc.GetPrintTable(pdfContent)


            Dim itemTable As PrintTable
            itemTable = printTables.GetPrintTable("[Item List]")
#End Region
            ' The columns read below are INN_QTY, ITN_LPRATE, MCC_ALIAS, ITC_DESC, UNC_ALIAS,
            ' DQOH, ITN_QOH, StoreQOH, IND_DATE and usc_name.
            dtprintdtlsval = objIncind.GetIndentPrintDetails(IncCode)

            'Get Inventory Settings
            Dim dtInventorySetting As DataTable
            Dim objDomain As New PharmacyStoreBLL
            dtInventorySetting = objDomain.GetInventorySettingsForHospital()
            ' dec stays at 2 unless the settings table has a row whose HON_DECIMAL is non-null and
            ' greater than zero.
            If dtInventorySetting.Rows.Count > 0 AndAlso Not IsDBNull(dtInventorySetting.Rows(0)("HON_DECIMAL")) Then
                If Val(dtInventorySetting.Rows(0)("HON_DECIMAL")) > 0 Then
                    dec = dtInventorySetting.Rows(0)("HON_DECIMAL")
                End If
            End If
            ' Every header placeholder and the item table are filled only when the indent has at
            ' least one detail row.
            If dtprintdtlsval IsNot Nothing AndAlso dtprintdtlsval.Rows.Count > 0 Then
                pdfContent = pdfContent.Replace("[IndentNo]", Server.HtmlEncode(indent))
                pdfContent = pdfContent.Replace("[Date]", Server.HtmlEncode(datelbl))
                ' Type codes map to fixed labels: P, S, O and H each have their own label, and any
                ' other code, including an empty one, prints "Stock in Store".
                If type = "P" Then
                    pdfContent = pdfContent.Replace("[Type]", "Pending req")
                ElseIf type = "S" Then
                    pdfContent = pdfContent.Replace("[Type]", "Specific")
                ElseIf type = "O" Then
                    pdfContent = pdfContent.Replace("[Type]", "Stock in Outlet")
                ElseIf type = "H" Then
                    pdfContent = pdfContent.Replace("[Type]", "Stock in Hospital")
                Else
                    pdfContent = pdfContent.Replace("[Type]", "Stock in Store")
                End If

                ' ProperCase runs before encoding, so an outlet of "MAIN OUTLET" prints as "Main
                ' Outlet".
                pdfContent = pdfContent.Replace("[Outlet]", Server.HtmlEncode(StrConv(outlet, VbStrConv.ProperCase)))
                pdfContent = pdfContent.Replace("[Remarks]", Server.HtmlEncode(StrConv(remarks, VbStrConv.ProperCase)))
                ' The store name comes from the session's CounterName, not from the request.
                pdfContent = pdfContent.Replace("[Store]", StrConv(Session("CounterName"), VbStrConv.ProperCase))

                stbl.AppendLine("<table id='tblproList'  cellspacing='0' cellpadding='0' style='" & itemTable.TableStyle & "'>")
                stbl.AppendLine("<thead>")
                stbl.AppendLine("      <tr style='" & itemTable.HeaderRowStyle & "' >")

                ' A header cell is emitted for each visible field in template order. Its style is
                ' the field's own HeaderStyle followed by the table's default header cell style.
                For Each col In itemTable.Fields
                    If col.Visible Then
                        stbl.AppendLine("        <th style='" & col.HeaderStyle & itemTable.HeaderDefaultCellStyle & "'>" & col.Title & "</th>")
                    End If
                Next
                stbl.AppendLine("      </tr>")
                stbl.AppendLine("     </thead>")

                stbl.AppendLine("     <tbody >")
                Dim Sln As Integer = 0
                ' Select() with no filter returns every row. Sln numbers them from 1 in that
                ' order.
                For Each drow As DataRow In dtprintdtlsval.Select()
                    Sln = Sln + 1
                    stbl.AppendLine("<tr style='" & itemTable.ItemRowStyle & "' >")
                    qty = IIf(IsDBNull(drow("INN_QTY")), 0, drow("INN_QTY"))
                    price = IIf(IsDBNull(drow("ITN_LPRATE")), 0, drow("ITN_LPRATE"))
                    ' A null quantity or rate counts as 0. For example, qty 5 at rate 12.5 gives a
                    ' value of 62.5, which prints as "62.50" when dec is 2.
                    value = qty * price
                    For Each col In itemTable.Fields

                        If col.Visible Then
                            ' Only these Ids produce a body cell. A visible field whose Id matches
                            ' none of them gets a header but no cell in the rows.
                            Select Case col.Id
                                Case "Sl#"
                                    stbl.AppendLine("<td style='" & col.ItemStyle & itemTable.ItemDefaultCellStyle & "'>" & Sln & "</td>")
                                Case "Category"
                                    stbl.AppendLine("<td style='" & col.ItemStyle & itemTable.ItemDefaultCellStyle & "'>" & drow("MCC_ALIAS").ToString() & "</td>")
                                Case "Description"
                                    stbl.AppendLine("<td style='" & col.ItemStyle & itemTable.ItemDefaultCellStyle & "'>" & drow("ITC_DESC").ToString() & "</td>")
                                Case "UOM"
                                    stbl.AppendLine("<td style='" & col.ItemStyle & itemTable.ItemDefaultCellStyle & "'>" & drow("UNC_ALIAS").ToString() & "</td>")
                                Case "Qty"
                                    stbl.AppendLine("<td style='" & col.ItemStyle & itemTable.ItemDefaultCellStyle & "'>" & qty & "</td>")
                                Case "Unit Price"

                                    stbl.AppendLine("<td style='" & col.ItemStyle & itemTable.ItemDefaultCellStyle & "'>" & FormatNumber(IIf(IsDBNull(drow("ITN_LPRATE")), 0, drow("ITN_LPRATE")), dec) & "</td>")
                                Case "Value"

                                    stbl.AppendLine("<td style='" & col.ItemStyle & itemTable.ItemDefaultCellStyle & "'>" & FormatNumber(value, dec) & "</td>")
                                Case "DQOH"

                                    ' A null on-hand figure leaves the cell empty. Convert.ToInt32
                                    ' rounds a fractional value to the nearest whole number, with
                                    ' halves going to even, so 2.5 shows as 2.
                                    If Not IsDBNull(drow("DQOH")) Then
                                        stbl.AppendLine("<td style='" & col.ItemStyle & itemTable.ItemDefaultCellStyle & "'>" & Convert.ToInt32(drow("DQOH")) & "</td>")
                                    Else
                                        stbl.AppendLine("<td style='" & col.ItemStyle & itemTable.ItemDefaultCellStyle & "'></td>")
                                    End If
                                Case "UQOH"

                                    If Not IsDBNull(drow("ITN_QOH")) Then
                                        stbl.AppendLine("<td style='" & col.ItemStyle & itemTable.ItemDefaultCellStyle & "'>" & Convert.ToInt32(drow("ITN_QOH")) & "</td>")
                                    Else
                                        stbl.AppendLine("<td style='" & col.ItemStyle & itemTable.ItemDefaultCellStyle & "'></td>")
                                    End If
                                Case "QOH"

                                    If Not IsDBNull(drow("StoreQOH")) Then
                                        stbl.AppendLine("<td style='" & col.ItemStyle & itemTable.ItemDefaultCellStyle & "'>" & Convert.ToInt32(drow("StoreQOH")) & "</td>")
                                    Else
                                        stbl.AppendLine("<td style='" & col.ItemStyle & itemTable.ItemDefaultCellStyle & "'></td>")
                                    End If
                                Case "Date"

                                    ' The indent date is formatted as day/month/year through
                                    ' GenFunction.GetDateString.
                                    stbl.AppendLine("<td style='" & col.ItemStyle & itemTable.ItemDefaultCellStyle & "'>" & genFunc.GetDateString(drow("IND_DATE"), "dd/MM/yyyy") & "</td>")
                            End Select

                        End If

                    Next

                    stbl.AppendLine("</tr>")

                Next
                stbl.AppendLine("     </tbody >")
                stbl.AppendLine("     </table >")
                ' The whole generated table replaces the single "[Item List]" token in the
                ' template.
                pdfContent = pdfContent.Replace("[Item List]", stbl.ToString())

                ' The printing user is taken from the first detail row's usc_name.
                pdfContent = pdfContent.Replace("[user]", dtprintdtlsval.Rows(0)("usc_name").ToString())
            End If

            ' The printed timestamp uses the invariant culture in 12-hour form with AM/PM. It is
            ' replaced even when there were no detail rows.
            pdfContent = pdfContent.Replace("[PrintedDate]", Date.Now.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture))


            HospitalInformationIncReport(pdfContent, "P")


            Dim objPdfGenerator As New Cylaza.Mediware.PdfGenerator.PDFGenerator
            objPdfGenerator.SourceHtmlString = pdfContent


            ' The file name carries a two-digit day, month and year and a 24-hour time, so two
            ' prints in the same second get the same name.
            Dim strFileName As String = "OPBILL_" & Date.Now.ToString("dd_MM_yy_HH_mm_ss") & ".pdf"


            Response.ContentType = "application/pdf"
            ' "inline" asks the browser to display the PDF rather than save it.
            Response.AddHeader("content-disposition", "inline;filename=" & strFileName)

            Response.Write(objPdfGenerator.GeneratePdfDocument(True))



            ' The generator's error text is checked only after its output has been written. On
            ' error, both the message and the full HTML source are logged for diagnosis.
            If objPdfGenerator.ErrorString <> "" Then


                genFunc.AddToLogFile("IndentPreparation ; Method Name : " & Reflection.MethodBase.GetCurrentMethod().Name & ", Exception Name: " & objPdfGenerator.ErrorString, Nothing, "", "")


                genFunc.AddToLogFile("IndentPreparation ; Method Name : " & Reflection.MethodBase.GetCurrentMethod().Name & ", Html Content: " & pdfContent, Nothing, "", "")



            End If

            objPdfGenerator.DebugMode = False
        Catch ex As Exception
            ' The exception is logged with the raw request URL and is not rethrown, so the client
            ' may receive a partial or empty response.
            genFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the reorder-level PDF for store stcode. min and max are 0/1 flags that select the
    ''' minimum and/or maximum level columns and the report heading. Rows are grouped under a
    ''' heading row for each distinct category, and numbering runs on across categories. When both
    ''' flags are 0, no data is fetched and no PDF is written.
    ''' </summary>
    Sub PrintReOrderLevel(ByVal stcode As String, ByVal min As Integer, ByVal max As Integer)
        Dim pdfContent As String = ""
        Dim stbl As New StringBuilder
        Dim genFunc As New GenFunction

        Try

            Dim printTables As New PrintTableList()
            Dim itemTable As New PrintTable

            'get Existing html Content

            Dim ReportData As New DataTable

            Dim outputdir As String = Server.MapPath("~") + "/PharmacyStore/html/"
            ' This print uses its own template, RportReOrderLevel.htm, not the one used for
            ' indents.
            Dim fil As New System.IO.FileInfo(outputdir & "RportReOrderLevel.htm")
            Dim reader As System.IO.StreamReader = fil.OpenText
            pdfContent = Server.HtmlDecode(reader.ReadToEnd())
            reader.Close()

            'Prepare HTML Content


            'Html Content Preparation

            'Hospital Information


            HospitalInformationIncReport(pdfContent, "")


            ' The empty branch means both flags being 0 ends the print with nothing sent beyond
            ' the normal page.
            If min = 0 And max = 0 Then


            Else

                printTables = genFunc.GetPrintTable(pdfContent)


                itemTable = printTables.GetPrintTable("[item List]")


                Dim objPharmacyStoreBLL As New PharmacyStoreBLL


                ' The list request treats any non-zero flag as on, while the heading and column
                ' choices below test for exactly 1. For example, min 2 with max 0 filters by
                ' minimum level but prints no heading and no MiLevel column.
                ReportData = objPharmacyStoreBLL.GetReorderList(stcode, min <> 0, max <> 0)


                'Get Category
                Dim dtcategory As DataTable
                Dim dv As New DataView(ReportData)

                ' ToTable with distinct=True yields one row per distinct MCC_DESC, and these rows
                ' drive the category grouping below.
                dtcategory = dv.ToTable(True, "MCC_DESC")
                ' Both flags set to 1 gives the combined heading, 1/0 the minimum heading and 0/1
                ' the maximum heading. Any other pair leaves [ReportHead] unreplaced.
                If min = 1 And max = 1 Then

                    pdfContent = pdfContent.Replace("[ReportHead]", "RE-ORDER LEVEL REPORT FOR " & Session("CounterName"))
                ElseIf min = 1 And max = 0 Then

                    pdfContent = pdfContent.Replace("[ReportHead]", "MINIMUM RE-ORDER LEVEL REPORT FOR " & Session("CounterName"))
                ElseIf min = 0 And max = 1 Then

                    pdfContent = pdfContent.Replace("[ReportHead]", "MAXIMUM RE-ORDER LEVEL REPORT FOR " & Session("CounterName"))
                End If


                stbl.AppendLine("<table id='tblproList'  cellspacing='0' cellpadding='2' style='" & itemTable.TableStyle & "'>")
                stbl.AppendLine("<thead>")
                stbl.AppendLine("      <tr style='" & itemTable.HeaderRowStyle & "' >")


                ' The MiLevel and MaxLevel headers appear only when their flag is exactly 1. Every
                ' other visible field always gets a header.
                For Each col In itemTable.Fields
                    If col.Visible Then
                        Select Case col.Id
                            Case "MiLevel"
                                If min = 1 Then
                                    stbl.AppendLine("<th style='" & col.HeaderStyle & itemTable.HeaderDefaultCellStyle & "'>" & col.Title & "</th>")
                                End If
                            Case "MaxLevel"
                                If max = 1 Then
                                    stbl.AppendLine("<th style='" & col.HeaderStyle & itemTable.HeaderDefaultCellStyle & "'>" & col.Title & "</th>")
                                End If
                            Case Else
                                stbl.AppendLine("<th style='" & col.HeaderStyle & itemTable.HeaderDefaultCellStyle & "'>" & col.Title & "</th>")
                        End Select

                    End If
                Next

                stbl.AppendLine("      </tr>")
                stbl.AppendLine("     </thead>")

                stbl.AppendLine("     <tbody >")

                Dim sln As Integer = 0

                ' Each category emits a heading row, its item rows and then a blank spacer row.
                ' sln is not reset, so 3 items in the first category and 2 in the second are
                ' numbered 1 to 5.
                For Each drowcat As DataRow In dtcategory.Rows

                    ' Single quotes are doubled for the DataTable filter syntax, so a category
                    ' "Children's" becomes 'Children''s' in the expression.
                    Dim foundRows As DataRow() = ReportData.Select("MCC_DESC = '" & drowcat("MCC_DESC").ToString().Replace("'", "''") & "'")

                    stbl.AppendLine("      <tr>")
                    ' The heading and spacer rows always span 6 columns, whatever number of
                    ' columns the layout actually shows.
                    stbl.AppendLine("<td colspan='6'>Category:<b>" & drowcat("MCC_DESC").ToString.ToUpper & " </b></td>")
                    stbl.AppendLine("      </tr>")

                    For Each drow1 As DataRow In foundRows
                        sln = sln + 1

                        stbl.AppendLine("<tr style='" & itemTable.ItemRowStyle & "' >")
                        For Each col In itemTable.Fields
                            If col.Visible Then

                                Select Case col.Id

                                    Case "Sl#"

                                        stbl.AppendLine("<td style='" & col.ItemStyle & itemTable.ItemDefaultCellStyle & "'>" & sln & "</td>")
                                    Case "Medicine"

                                        stbl.AppendLine("<td style='" & col.ItemStyle & itemTable.ItemDefaultCellStyle & "'>" & drow1("ITC_DESC") & "</td>")
                                    Case "ShortName"

                                        stbl.AppendLine("<td style='" & col.ItemStyle & itemTable.ItemDefaultCellStyle & "'>" & drow1("ITC_ALIAS") & "</td>")
                                    Case "Mfg"

                                        stbl.AppendLine("<td style='" & col.ItemStyle & itemTable.ItemDefaultCellStyle & "'>" & drow1("MFC_DESC") & "</td>")
                                    Case "MiLevel"

                                        If min = 1 Then

                                            stbl.AppendLine("<td style='" & col.ItemStyle & itemTable.ItemDefaultCellStyle & "'>" & drow1("ITN_REMinLVL") & "</td>")
                                        End If
                                    Case "MaxLevel"

                                        If max = 1 Then

                                            stbl.AppendLine("<td style='" & col.ItemStyle & itemTable.ItemDefaultCellStyle & "'>" & drow1("ITN_REMaxLVL") & "</td>")
                                        End If

                                    Case "StockonHand"

                                        stbl.AppendLine("<td style='" & col.ItemStyle & itemTable.ItemDefaultCellStyle & "'>" & drow1("ITN_QOH") & "</td>")


                                End Select

                            End If
                        Next

                        stbl.AppendLine("</tr>")

                    Next

                    stbl.AppendLine(" <tr><td colspan='6'><br/></td></tr>")

                Next
                stbl.AppendLine("</tbody></table>")
                ' The generated table replaces the same lowercase-i token that was used to look up
                ' the layout.
                pdfContent = pdfContent.Replace("[item List]", stbl.ToString())
                pdfContent = pdfContent.Replace("[Username]", Session("UserName").ToString())
                ' Unlike the indent print, this timestamp is formatted with the current culture.
                pdfContent = pdfContent.Replace("[Datetime]", Date.Now.ToString("dd/MM/yyyy hh:mm:ss tt"))

                pdfContent = pdfContent.Replace("[Remarks]", "")
                pdfContent = pdfContent.Replace("[Store]", Session("CounterName"))


                'Convert to PDF

                Dim objPdfGenerator As New Cylaza.Mediware.PdfGenerator.PDFGenerator
                objPdfGenerator.SourceHtmlString = pdfContent

                Dim strTestResultFileName As String = "StockReportPrint.pdf"

                ' The PDF is sent to the client under the fixed name StockReportPrint.pdf.
                objPdfGenerator.GenerateAndDownloadPdf(strTestResultFileName, False, False)

                ' On a generator error in debug mode, the source HTML is saved to the Errorlog
                ' folder first. The exception raised afterwards lands in this method's own catch
                ' block and is logged there.
                If objPdfGenerator.ErrorString.Length > 0 Then
                    If objPdfGenerator.DebugMode Then
                        Dim fs As FileStream = Nothing
                        ' The path resolves relative to the current request, one folder up. The
                        ' timestamp is in 12-hour form without AM/PM, so morning and evening runs
                        ' can share a name.
                        Dim LogFilePath As String = Server.MapPath("../Errorlog/") & "LoadStockReport" & "_" & Date.Now.ToString("dd-MM-yyyy hh-mm-ss") & ".html"

                        If Not File.Exists(LogFilePath) Then
                            fs = File.Create(LogFilePath)
                        Else
                            ' A file that already exists under the same name is appended to rather
                            ' than overwritten.
                            fs = File.Open(LogFilePath, FileMode.Append)
                        End If
                        Dim FwLog As StreamWriter = New StreamWriter(fs)
                        FwLog.Write(pdfContent)
                        FwLog.Close()
                        fs.Dispose()
                    End If

                    Throw New Exception(objPdfGenerator.ErrorString)
                End If
            End If
        Catch ex As Exception
            genFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the store return voucher as HTML for return smcSlNo of the session's store counter.
    ''' The voucher holds a title, the store and outlet lines with their drug-licence and TIN text,
    ''' the item rows with MRP or rate, totals, and signature rows. This markup replaces
    ''' [ReorderListData] in ReOrderLevelReport.html, and the result becomes PrintAreaDiv's content.
    ''' </summary>
    Sub StoreReturnDirectPrint(ByVal smcSlNo As String, ByVal retBy As String, ByVal recBy As String, ByVal retNo As String, ByVal rtDate As String, ByVal outletName As String, ByVal outletCode As String)
        Dim dtClinicNameDet As New DataTable
        Dim objpharmacystoreBll As New PharmacyStoreBLL
        Dim stbl As New StringBuilder
        Dim genFunc As New GenFunction
        Dim DLNo As String = ""
        Dim outletDLNo As String = ""
        Dim dec As Integer = 0
        Dim decSg As Integer = 0
        Dim qtyDec As Integer = 0
        Try
            stbl.AppendLine("<div id='divStoreissue' class='' >")

            stbl.AppendLine("   " & vbTab & "<div id='DivReorderList' style='Height:100%; padding:2px;' >")

            stbl.AppendLine("    <table width='100%' border='0' cellspacing='1' cellpadding='1' class='CommonTable'   id='tblList' >")
            Dim sln As Integer = 0

            Dim details As New DataTable
            Dim drString As String = ""

            ' Item rows are fetched before the master check, but they are rendered only when the
            ' master lookup returns a row.
            details = objpharmacystoreBll.GetStoreReturnDetailsForCancel(Session("StoreCounter"), smcSlNo)

            Dim qtyPrec As Decimal = 0
            Dim qtySp As Decimal = 0

            Dim dtClinicDet As DataTable
            dtClinicDet = objpharmacystoreBll.GetStoreReturnMaster(Session("StoreCounter"), smcSlNo)
            If dtClinicDet.Rows.Count > 0 Then

                stbl.AppendLine("<thead>")
                stbl.AppendLine("<tr>")
                stbl.AppendLine("<th  colspan='8' style='text-align:center'><h3>STORE RETURN VOUCHER</h3></th>")
                stbl.AppendLine("</tr>")

                stbl.AppendLine("<tr>")
                stbl.AppendLine("<td  colspan='2' style='text-align:left'> Store </td>")

                dtClinicNameDet = objpharmacystoreBll.GetDrugLicenseNo(Session("StoreCounter"))

                If Not IsNothing(dtClinicNameDet) And dtClinicNameDet.Rows.Count > 0 Then
                    ' Each non-null licence number after the first is prefixed with a comma. For
                    ' example, DLNO1 "A1", a null DLNO2 and DLNO3 "C3" give " DL.No :A1,C3 ".
                    DLNo = " DL.No :" + IIf(IsDBNull(dtClinicNameDet.Rows(0)("PSC_DLNO1")), "", dtClinicNameDet.Rows(0)("PSC_DLNO1")) & IIf(IsDBNull(dtClinicNameDet.Rows(0)("PSC_DLNO2")), "", "," & dtClinicNameDet.Rows(0)("PSC_DLNO2")) & IIf(IsDBNull(dtClinicNameDet.Rows(0)("PSC_DLNO3")), "", "," & dtClinicNameDet.Rows(0)("PSC_DLNO3")) & IIf(IsDBNull(dtClinicNameDet.Rows(0)("PSC_DLNO4")), "", "," & dtClinicNameDet.Rows(0)("PSC_DLNO4")) & " "

                End If

                ' The hospital-level TIN is appended to the store line and also serves as the
                ' outlet's fallback below.
                Dim dtTinNo = objpharmacystoreBll.GetTinNumber()
                If Not IsDBNull(dtTinNo) Then
                    DLNo = DLNo & "  TinNo :" & dtTinNo
                End If
                dtClinicNameDet = objpharmacystoreBll.GetPHCDrugLicenseNo(outletCode)

                If Not IsNothing(dtClinicNameDet) And dtClinicNameDet.Rows.Count > 0 Then
                    outletDLNo = " DL.No :" + If(IsDBNull(dtClinicNameDet.Rows(0)("PHC_DLNO1")), "", dtClinicNameDet.Rows(0)("PHC_DLNO1")) & IIf(IsDBNull(dtClinicNameDet.Rows(0)("PHC_DLNO2")), "", "," & dtClinicNameDet.Rows(0)("PHC_DLNO2")) & IIf(IsDBNull(dtClinicNameDet.Rows(0)("PHC_DLNO3")), "", "," & dtClinicNameDet.Rows(0)("PHC_DLNO3")) & IIf(IsDBNull(dtClinicNameDet.Rows(0)("PHC_DLNO4")), "", "," & dtClinicNameDet.Rows(0)("PHC_DLNO4")) & " "

                End If
                Dim dtPhTinNo = objpharmacystoreBll.GetPHCTinNumber(outletCode)
                ' The outlet uses its own TIN when one is returned. Otherwise it falls back to the
                ' hospital TIN.
                If Not IsNothing(dtPhTinNo) And Not IsDBNull(dtPhTinNo) Then

                    outletDLNo = outletDLNo & "  TinNo :" & dtPhTinNo

                ElseIf Not IsDBNull(dtTinNo) Then
                    outletDLNo = outletDLNo & "  TinNo :" & dtTinNo

                End If
                ' The store name comes from the session's CounterName, and the return number is
                ' HTML-encoded.
                stbl.AppendLine("<td  colspan='3' style='text-align:left'> : " & Session("CounterName") & "</td>")

                stbl.AppendLine("<td  colspan='3' style='text-align:left'> Return # : " & Server.HtmlEncode(retNo) & "</td>")
                stbl.AppendLine("</tr>")

                stbl.AppendLine("<tr>")
                stbl.AppendLine("<td colspan='2'> </td>")
                stbl.AppendLine("<td  colspan='6' style='text-align:left'>" & DLNo & " </td>")
                stbl.AppendLine("</tr>")

                stbl.AppendLine("<tr>")
                stbl.AppendLine("<td  colspan='2' style='text-align:left'> Outlet </td>")

                stbl.AppendLine("<td  colspan='3' style='text-align:left'> : " & Server.HtmlEncode(outletName) & " </td>")
                stbl.AppendLine("<td  colspan='3' style='text-align:left'> Date : " & Server.HtmlEncode(rtDate) & "</td>")
                stbl.AppendLine("</tr>")

                stbl.AppendLine("<tr>")
                stbl.AppendLine("<td colspan='2'> </td>")
                stbl.AppendLine("<td  colspan='6' style='text-align:left'> " & outletDLNo & "</td>")
                stbl.AppendLine("</tr>")

                If details.Rows.Count > 0 And Not IsNothing(details) Then

                    stbl.AppendLine("    <tr role='row' >")
                    stbl.AppendLine("    <th > Sl# </th>")
                    stbl.AppendLine("    <th > Category </th>")
                    stbl.AppendLine("    <th> Description </th>")
                    stbl.AppendLine("    <th >  Batch No </th>")

                    stbl.AppendLine("    <th >  Exp.Date </th>")

                    stbl.AppendLine("    <th  style='text-align:right;'>  Quantity </th>")
                    stbl.AppendLine("    <th style='text-align:right;'>  Mrp </th>")
                    stbl.AppendLine("    <th  style='text-align:right;'>  Amount </th>")

                    stbl.AppendLine("   </tr>")
                    stbl.AppendLine("     </thead>")
                    stbl.AppendLine("     <tbody >")

                    For Each drow As DataRow In details.Rows
                        sln = sln + 1
                        stbl.AppendLine("<tr>")
                        stbl.AppendLine("<td  >" & sln & "</td>")
                        stbl.AppendLine("<td  >" & drow("MCC_ALIAS") & "</td>")

                        stbl.AppendLine("<td  >" & drow("ITC_DESC") & "</td>")
                        ' A batch-required flag of "Y" shows the batch number, and "N" gives an
                        ' empty batch cell.
                        If drow("MCC_BATCHRQD") = "Y" Then

                            stbl.AppendLine("<td  >" & drow("ITC_BATCH") & "</td>")
                        ElseIf drow("MCC_BATCHRQD") = "N" Then

                            stbl.AppendLine("<td ></td>")
                        End If

                        stbl.AppendLine("<td  > " & genFunc.GetDateString(drow("ITD_EXPDT"), "dd/MM/yyyy") & "</td>")

                        dtClinicNameDet = objpharmacystoreBll.GetStoreParams(Session("StoreCounter"))


                        If dtClinicNameDet.Rows.Count > 0 Then

                            decSg = IIf(IsDBNull(dtClinicNameDet.Rows(0)("PSN_GRNQTYDECIMAL")), 0, dtClinicNameDet.Rows(0)("PSN_GRNQTYDECIMAL"))

                        End If
                        Dim dtInventorySetting As DataTable
                        dtInventorySetting = objpharmacystoreBll.GetInventorySettingsForHospital()
                        If dtInventorySetting.Rows.Count > 0 Then
                            ' dec sets the decimal places for MRP and rate, and qtyDec
                            ' (HON_DECIMAL) sets them for pack values, amounts and both totals. A
                            ' null setting gives 0.
                            dec = IIf(IsDBNull(dtInventorySetting.Rows(0)("HON_INVENTORYDECIMAL")), 0, dtInventorySetting.Rows(0)("HON_INVENTORYDECIMAL"))
                            qtyDec = IIf(IsDBNull(dtInventorySetting.Rows(0)("HON_DECIMAL")), 0, dtInventorySetting.Rows(0)("HON_DECIMAL"))

                        End If

                        ' A PSC_SIAMT of "M" shows MRP with its unit or pack figure, any other
                        ' value shows ITN_RATE alone, and a null shows nothing.
                        drString = ""
                        If Not IsDBNull(drow("PSC_SIAMT")) Then
                            If drow("PSC_SIAMT") = "M" Then
                                If drow("ITC_MRPTYPE") = "N" Then
                                    ' MRP display, worked with dec 2, qtyDec 2, MRP 2.5 and pack
                                    ' 10: type N gives "2.50/1", type B gives "2.50/25.00" (MRP
                                    ' times pack), and any other type gives "2.50/10.00" (the pack
                                    ' figure).
                                    drString = FormatNumber(System.Convert.ToDouble(drow("ITN_MRP")), dec)
                                    drString = drString + "/1"


                                ElseIf drow("ITC_MRPTYPE") = "B" Then
                                    drString = FormatNumber(System.Convert.ToDouble(drow("ITN_MRP")), dec)
                                    drString = drString + "/" + FormatNumber(System.Convert.ToDouble(System.Convert.ToDecimal(drow("ITN_MRP")) * System.Convert.ToDecimal(drow("ITN_PACK"))), qtyDec)



                                Else
                                    drString = FormatNumber(System.Convert.ToDouble(drow("ITN_MRP")), dec)
                                    drString = drString + "/" + FormatNumber(System.Convert.ToDouble(drow("ITN_PACK")), qtyDec)

                                End If
                            Else

                                drString = FormatNumber(System.Convert.ToDouble(drow("ITN_RATE")), dec)
                            End If
                        End If


                        ' The quantity is printed as stored, while the amount is rounded to qtyDec
                        ' places.
                        stbl.AppendLine("<td align='right' >" & drow("ITN_QTY") & "</td>")
                        stbl.AppendLine("<td align='right'>" & drString & "</td>")
                        stbl.AppendLine("<td align='right' >" & FormatNumber(System.Convert.ToDouble(drow("ITN_TOTAMNT")), qtyDec) & "</td>")

                        stbl.AppendLine("</tr>")

                        ' Running totals for the footer. For example, quantities 2 and 3 with
                        ' amounts 10 and 15 print "Total:5.00" and "25.00" when qtyDec is 2.
                        qtyPrec = qtyPrec + System.Convert.ToDecimal(drow("ITN_QTY"))
                        qtySp = qtySp + System.Convert.ToDecimal(drow("ITN_TOTAMNT"))
                    Next
                    stbl.AppendLine("<tr>")
                    stbl.AppendLine("<td  colspan='6' style='text-align:right'> Total:" & FormatNumber(System.Convert.ToDouble(qtyPrec), qtyDec) & "</td>")
                    stbl.AppendLine("<td  style='text-align:right' colspan='2' > " & FormatNumber(System.Convert.ToDouble(qtySp), qtyDec) & "</td>")
                    stbl.AppendLine("</tr>")
                End If
                ' The returned-by and received-by names come from the request and are
                ' HTML-encoded. The user name comes from the session.
                stbl.AppendLine("<tr>")
                stbl.AppendLine("<td  colspan='2' style='text-align:right'> Returned By: </td>")

                stbl.AppendLine("<td  colspan='2' style='text-align:left'> " & Server.HtmlEncode(retBy) & "</td>")
                stbl.AppendLine("<td  colspan='2' style='text-align:right'> Received By: </td>")

                stbl.AppendLine("<td  colspan='2' style='text-align:left'> " & Server.HtmlEncode(recBy) & "</td>")

                stbl.AppendLine("</tr>")

                stbl.AppendLine("<tr>")
                stbl.AppendLine("<td  colspan='2' style='text-align:right'> User: </td>")

                stbl.AppendLine("<td  colspan='2' style='text-align:left'> " & Session("UserName") & "</td>")

                stbl.AppendLine("<td  colspan='2' style='text-align:right'> Date and Time: </td>")
                stbl.AppendLine("<td  colspan='2' style='text-align:left'> " & Date.Now.ToString("dd/MM/yyyy hh:mm:ss tt") & "</td>")

                stbl.AppendLine("</tr>")

            End If

            ' sln stays 0 when there is no master row or no item rows, and in either case the
            ' voucher shows the "No Store Return" row.
            If sln = 0 Then

                stbl.AppendLine("<tr>")
                stbl.AppendLine("<td colspan='8' style='text-align:center'>No Store Return Direct Report !</td>")
                stbl.AppendLine("</tr>")
            End If
            stbl.AppendLine("  </tbody></table>")

            stbl.AppendLine("  </div>")
            stbl.AppendLine("  </div>")
            Dim html1 As String = ""
            Dim outputdir1 As String = Server.MapPath("~") + "/PharmacyStore/html/"

            Dim fil1 As System.IO.FileInfo
            ' The indent template is reused here. Only its [Store], [ReorderListData] and hospital
            ' placeholders are filled.
            fil1 = New System.IO.FileInfo(outputdir1 + "ReOrderLevelReport.html")
            Dim reader1 As System.IO.StreamReader = fil1.OpenText()
            html1 = Server.HtmlDecode(reader1.ReadToEnd())
            reader1.Close()
            HospitalInformationIncReport(html1, "P")
            html1 = html1.Replace("[Store]", Session("CounterName"))
            html1 = html1.Replace("[ReorderListData]", stbl.ToString())
            ' The voucher is delivered with the normal page render, not as a file response.
            PrintAreaDiv.InnerHtml = html1

        Catch ex As Exception
            genFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    Private Function HospitalInformationIncReport(ByRef _FileData As String, ByVal processType As String) As Boolean
        Dim objHospitalDomain As New HospitalBLL
        Dim hosdata As New DataTable
        hosdata = objHospitalDomain.RetrieveAsDt()


        _FileData = _FileData.Replace("[HospitalName]", hosdata.Rows(0)("HospitalName"))
        Dim Address As String = ""

        ' Each part is added only if it is non-null. For example, Address1 "A" with a null
        ' Address2 and Address3 "C" under processType "P" gives "A<br/> C".
        If Not IsDBNull(hosdata.Rows(0)("HospitalAddress1")) Then Address = hosdata.Rows(0)("HospitalAddress1")
        If Not IsDBNull(hosdata.Rows(0)("HospitalAddress2")) Then
            If Address.Trim.Length > 0 Then
                Address = Address + "<br/> " & hosdata.Rows(0)("HospitalAddress2")
            Else
                Address = hosdata.Rows(0)("HospitalAddress2")
            End If
        End If

        If processType.Length > 0 Then

            If Not IsDBNull(hosdata.Rows(0)("HospitalAddress3")) Then
                If Address.Trim.Length > 0 Then
                    Address = Address + "<br/> " & hosdata.Rows(0)("HospitalAddress3")
                Else
                    Address = hosdata.Rows(0)("HospitalAddress3")
                End If
            End If
            If Not IsDBNull(hosdata.Rows(0)("HospitalAddress4")) Then
                If Address.Trim.Length > 0 Then
                    Address = Address + "<br/> " & hosdata.Rows(0)("HospitalAddress4")
                Else
                    Address = hosdata.Rows(0)("HospitalAddress4")
                End If
            End If

        End If

        If Not IsDBNull(hosdata.Rows(0)("HospitalPhone")) Then

            If Address.Trim.Length > 0 Then
                Address = Address + "<br/>Phone : " & hosdata.Rows(0)("HospitalPhone")
            Else
                ' When no address lines were added, the phone text begins with its own line break.
                Address = "<br/>Phone: " & hosdata.Rows(0)("HospitalPhone")
            End If
        End If

        If Not IsDBNull(hosdata.Rows(0)("HospitalEmail")) Then
            If Address.Trim.Length > 0 Then
                Address = Address + "<br/> Email : " & hosdata.Rows(0)("HospitalEmail")
            Else
                Address = "Email : " & hosdata.Rows(0)("HospitalEmail")
            End If
        End If

        ' The assembled address block is inserted as raw HTML, so its "<br/>" breaks render as
        ' line breaks.
        _FileData = _FileData.Replace("[Address]", Address)


        Return True
    End Function

End Class
