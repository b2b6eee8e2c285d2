<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Base of the tests: they reach the page through the running host and the database that
''' run.sh starts. Each test gets codes of its own and a client signed in to its own store.
''' </summary>
Public MustInherit Class PrintTest
    Implements IDisposable

    Protected Const PageAddress As String = "http://127.0.0.1:8080/PharmacyStore/PharmacyStorePrint.aspx"
    Protected ReadOnly Id As String = Guid.NewGuid().ToString("N").Substring(0, 8)
    Protected ReadOnly Store As String = "S" & Id
    Protected ReadOnly Client As New HttpClient(New HttpClientHandler With {.CookieContainer = New System.Net.CookieContainer})

    Protected Sub New()
        Sql("DELETE FROM HOSPITAL")
        Sql("INSERT INTO HOSPITAL VALUES ('City Hospital', '12 Main Road', NULL, 'Kochi', NULL, '0484 123', 'info@city.test', 'TIN-H1', 3, 2)")
        Sql("INSERT INTO PHARMACYSTORE VALUES (@p0, 'Main Store', 'DL-A', NULL, 'DL-C', NULL, 'M', 2)", Store)
        Client.GetStringAsync("http://127.0.0.1:8080/SignIn.axd?UserName=admin&CounterName=Main%20Store&StoreCounter=" & Store).Wait()
    End Sub

    Protected Shared Sub Sql(ByVal text As String, ByVal ParamArray values() As Object)
        Using connection As New NpgsqlConnection("Host=localhost;Database=pharmacystore;Username=pharmacystore;Password=pharmacystore"),
              command As New NpgsqlCommand(text, connection)
            For i As Integer = 0 To values.Length - 1
                command.Parameters.AddWithValue("p" & i, values(i))
            Next
            connection.Open()
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Adds categories Tablets (batch) and Syrups, and items Paracetamol 500 (TAB), Cough Syrup (SYR) and Amoxicillin (TAB), coded Id & "1" to "3".</summary>
    Protected Sub AddItems()
        Sql("INSERT INTO MEDCATEGORY VALUES (@p0 || 'T', 'Tablets', 'TAB', 'Y'), (@p0 || 'S', 'Syrups', 'SYR', 'N')", Id)
        Sql("INSERT INTO MANUFACTURER VALUES (@p0, 'Acme Pharma')", Id)
        Sql("INSERT INTO UNIT VALUES (@p0, 'Nos')", Id)
        Sql("INSERT INTO ITEM VALUES (@p0 || '1', 'Paracetamol 500', 'PCM', @p0 || 'T', @p0, @p0, 'N', 12.5), " &
            "(@p0 || '2', 'Cough Syrup', 'CSY', @p0 || 'S', @p0, @p0, 'B', 40), (@p0 || '3', 'Amoxicillin', 'AMX', @p0 || 'T', @p0, @p0, 'P', 7)", Id)
    End Sub

    Protected Function GetPage(ByVal query As String) As HttpResponseMessage
        Return Client.GetAsync(PageAddress & "?" & query).Result
    End Function

    ''' <summary>The text of a response, HTML or PDF, with tags dropped and white space collapsed.</summary>
    Protected Shared Function TextOf(ByVal response As HttpResponseMessage) As String
        Dim text As String
        If response.Content.Headers.ContentType.MediaType = "application/pdf" Then
            Dim file As String = IO.Path.GetTempFileName()
            IO.File.WriteAllBytes(file, response.Content.ReadAsByteArrayAsync().Result)
            Using pdftotext As Process = Process.Start(New ProcessStartInfo("pdftotext", "-layout " & file & " -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                text = pdftotext.StandardOutput.ReadToEnd()
                pdftotext.WaitForExit()
            End Using
            IO.File.Delete(file)
        Else
            text = Regex.Replace(response.Content.ReadAsStringAsync().Result, "<[^>]*>", " ")
        End If
        Return Regex.Replace(text, "\s+", " ")
    End Function

    ''' <summary>Asserts that the response is a PDF with nothing after its end.</summary>
    Protected Shared Sub AssertWholePdf(ByVal response As HttpResponseMessage)
        Assert.Equal("application/pdf", response.Content.Headers.ContentType.MediaType)
        Dim pdf As String = Text.Encoding.ASCII.GetString(response.Content.ReadAsByteArrayAsync().Result)
        Assert.StartsWith("%PDF", pdf)
        Assert.EndsWith("%%EOF", pdf.TrimEnd())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Client.Dispose()
    End Sub

End Class
