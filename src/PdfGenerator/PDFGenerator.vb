Namespace Cylaza.Mediware.PdfGenerator

    ''' <summary>
    ''' Turns SourceHtmlString into a PDF with wkhtmltopdf and writes it, whole, as the current
    ''' response, with nothing of the page after it. ErrorString tells why a PDF failed.
    ''' </summary>
    Public Class PDFGenerator

        Public Property SourceHtmlString As String = ""
        Public Property ErrorString As String = ""
        Public Property DebugMode As Boolean

        ''' <summary>
        ''' Writes the PDF into the current response, whose content type and disposition the caller
        ''' sets. The flag is True at the only call and changes nothing. The result is empty, so
        ''' writing it adds nothing to the response.
        ''' </summary>
        Public Function GeneratePdfDocument(ByVal flag As Boolean) As String
            WriteToResponse(HttpContext.Current.Response)
            Return ""
        End Function

        ''' <summary>Sends the PDF as the download fileName. Both flags are False at the only call and change nothing.</summary>
        Public Sub GenerateAndDownloadPdf(ByVal fileName As String, ByVal flag1 As Boolean, ByVal flag2 As Boolean)
            Dim response As HttpResponse = HttpContext.Current.Response
            response.ContentType = "application/pdf"
            response.AddHeader("content-disposition", "attachment;filename=" & fileName)
            WriteToResponse(response)
        End Sub

        Private Sub WriteToResponse(ByVal response As HttpResponse)
            Dim pdf As Byte() = ConvertHtml()
            If pdf Is Nothing Then Return
            response.BinaryWrite(pdf)
            response.Flush()
            response.SuppressContent = True
            HttpContext.Current.ApplicationInstance.CompleteRequest()
        End Sub

        ''' <summary>The PDF of SourceHtmlString, or Nothing with ErrorString set.</summary>
        Private Function ConvertHtml() As Byte()
            ErrorString = ""
            Dim startInfo As New ProcessStartInfo("wkhtmltopdf", "-q --encoding utf-8 - -") With {
                .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True, .RedirectStandardError = True}
            Try
                Using converter As Process = Process.Start(startInfo), pdf As New MemoryStream
                    Dim errors = converter.StandardError.ReadToEndAsync()
                    Dim input As New StreamWriter(converter.StandardInput.BaseStream, New Text.UTF8Encoding(False))
                    Dim writing = input.WriteAsync(SourceHtmlString).ContinueWith(Sub(task) input.Close())
                    converter.StandardOutput.BaseStream.CopyTo(pdf)
                    converter.WaitForExit()
                    writing.Wait()
                    If converter.ExitCode <> 0 OrElse pdf.Length = 0 Then
                        ErrorString = "wkhtmltopdf exited with code " & converter.ExitCode & ": " & errors.Result
                        Return Nothing
                    End If
                    Return pdf.ToArray()
                End Using
            Catch ex As Exception
                ErrorString = ex.Message
                Return Nothing
            End Try
        End Function

    End Class

End Namespace
