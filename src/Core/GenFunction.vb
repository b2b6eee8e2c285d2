Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>Helpers shared by the pharmacy store prints.</summary>
    Public Class GenFunction

        ''' <summary>Registers the script to run when the page has loaded.</summary>
        Public Sub RunScript(ByVal page As UI.Page, ByVal script As String, ByVal addScriptTags As Boolean)
            page.ClientScript.RegisterStartupScript(page.GetType(), script, script, addScriptTags)
        End Sub

        ''' <summary>
        ''' Reads the print tables that a template defines, each a PrintTable element with its Field
        ''' elements inside an HTML comment, named by its marker without the brackets (see the
        ''' templates in PharmacyStore/html).
        ''' </summary>
        Public Function GetPrintTable(ByVal html As String) As PrintTableList
            Dim tables As New PrintTableList
            For Each definition As Match In Regex.Matches(html, "<!--\s*(<PrintTable\b.*?</PrintTable>)\s*-->", RegexOptions.Singleline)
                Dim element As XElement = XElement.Parse(definition.Groups(1).Value)
                Dim table As New PrintTable With {.Name = element.@Name, .TableStyle = element.@TableStyle,
                    .HeaderRowStyle = element.@HeaderRowStyle, .HeaderDefaultCellStyle = element.@HeaderDefaultCellStyle,
                    .ItemRowStyle = element.@ItemRowStyle, .ItemDefaultCellStyle = element.@ItemDefaultCellStyle}
                For Each field As XElement In element.<Field>
                    table.Fields.Add(New PrintTableField With {.Id = field.@Id, .Title = field.@Title, .Visible = CBool(field.@Visible),
                        .HeaderStyle = field.@HeaderStyle, .ItemStyle = field.@ItemStyle})
                Next
                tables.Add(table)
            Next
            Return tables
        End Function

        ''' <summary>The date in the given format, empty for a database null.</summary>
        Public Function GetDateString(ByVal value As Object, ByVal format As String) As String
            If IsDBNull(value) Then Return ""
            Return CDate(value).ToString(format, Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Appends the message, and the exception's details where there is one, to the day's log
        ''' file in the application's Errorlog folder. Every caller passes the last two values empty.
        ''' </summary>
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal value1 As String, ByVal value2 As String)
            Dim folder As String = System.Web.Hosting.HostingEnvironment.MapPath("~/Errorlog")
            Directory.CreateDirectory(folder)
            File.AppendAllText(Path.Combine(folder, "ErrorLog_" & Date.Now.ToString("yyyy-MM-dd") & ".txt"),
                               Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & message & Environment.NewLine &
                               If(ex Is Nothing, "", ex.ToString() & Environment.NewLine))
        End Sub

    End Class

End Namespace
