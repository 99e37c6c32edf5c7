'Runs against the site that ./start serves.
Public Class ImportVendorTests

    Private Const Url As String = "http://127.0.0.1:8080/Inventory_ImportVendor.aspx"
    ''' <summary>
    ''' Four folders above the test binaries' folder, taken as the root that holds tests/ and src/.
    ''' </summary>
    Private Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."))
    ''' <summary>
    ''' One client is reused by every test rather than one per request.
    ''' </summary>
    Private Shared ReadOnly Client As New HttpClient

    'Posts the page back with Upload and, unless it is Nothing, the file; returns the page, HTML-decoded.
    Private Shared Function Upload(ByVal file As String) As String
        ' A fresh GET before each post, so the hidden fields sent back come from the page as it is
        ' served now.
        Dim page As String = Client.GetStringAsync(Url).Result
        'As a browser sends it: the boundary and the field names as ASP.NET under Mono reads them.
        Dim form As New MultipartFormDataContent("form-boundary")
        form.Headers.ContentType = Headers.MediaTypeHeaderValue.Parse("multipart/form-data; boundary=form-boundary")
        For Each field As String In {"__VIEWSTATE", "__EVENTVALIDATION"}
            ' Copies each hidden field's value out of the page's HTML; if the field is absent, the
            ' group is empty and an empty value is still posted.
            form.Add(New StringContent(Regex.Match(page, "id=""" & field & """ value=""([^""]*)""").Groups(1).Value), """" & field & """")
        Next
        ' Posting the button's name with its value is what makes ASP.NET raise its click handler.
        form.Add(New StringContent("Upload"), """btnUpload""")
        ' With Nothing the form carries no file part, as when Upload is clicked without choosing a
        ' file.
        If file IsNot Nothing Then form.Add(New ByteArrayContent(IO.File.ReadAllBytes(file)), """FileUpload1""", """" & Path.GetFileName(file) & """")
        ' Decoding lets the asserts match apostrophes as plain characters, so O'Brien appears as
        ' written rather than as an entity.
        Return WebUtility.HtmlDecode(Client.PostAsync(Url, form).Result.Content.ReadAsStringAsync().Result)
    End Function

    <Fact>
    Public Sub OpeningThePageShowsTheFileInputAndTheUploadButton()
        ' This checks the raw markup, before any decoding, for the two names that Upload posts.
        Dim page As String = Client.GetStringAsync(Url).Result
        Assert.Contains("<input type=""file"" name=""FileUpload1""", page)
        Assert.Contains("<input type=""submit"" name=""btnUpload"" value=""Upload""", page)
    End Sub

    <Fact>
    Public Sub UploadWithNoFileShowsNoRowsAndNoStatements()
        Dim page As String = Upload(Nothing)
        Assert.Contains("name=""btnUpload""", page)
        ' No table cell means no vendor row reached the page.
        Assert.DoesNotContain("<td>", page)
        Assert.DoesNotContain("INSERT INTO", page)
    End Sub

    <Fact>
    Public Sub UploadingAFileThatIsNoSheetNeitherSavesNorReadsIt()
        ' A project file, not a spreadsheet, is sent under its own name.
        Dim page As String = Upload(Path.Combine(Root, "tests", "Tests.vbproj"))
        Assert.Contains("name=""btnUpload""", page)
        Assert.DoesNotContain("INSERT INTO", page)
        Assert.False(File.Exists(Path.Combine(Root, "src", "App_Data", "Tests.vbproj")))
    End Sub

    ''' <summary>
    ''' Runs once for the binary .xls format and once for .xlsx.
    ''' </summary>
    <Theory>
    <InlineData("vendors.xls")>
    <InlineData("vendors.xlsx")>
    Public Sub UploadingASheetShowsItsVendorsAndOneInsertARowAndLogsThem(ByVal sheet As String)
        Dim page As String = Upload(Path.Combine(Root, "tests", sheet))
        Assert.Contains("<td>O'Brien Supplies</td><td>V001</td><td>Sean</td><td>O'Brien</td><td>12 Main St</td>", page)
        Assert.Contains("<td>Siam Foods</td><td>V002</td>", page)
        ' Only the text inside the myTable div is checked; the lazy match stops at the first
        ' closing div.
        Dim statements As String = Regex.Match(page, "<div id=""myTable"">(.*?)</div>", RegexOptions.Singleline).Groups(1).Value
        ' Matches any timestamp in the quoted 'yyyy-MM-dd HH:mm:ss' form that FormatDateTime
        ' produces.
        Dim quotedDate As String = "'\d{4}-\d\d-\d\d \d\d:\d\d:\d\d'"
        Assert.Equal(2, Regex.Matches(statements, "INSERT INTO vendors\(").Count)
        ' The apostrophe in O'Brien must arrive doubled as O''Brien, while numeric cells such as
        ' 10 and 30 stay unquoted.
        Assert.Matches("VALUES\(1,1,1,'O''Brien Supplies','V001','Sean','O''Brien','12 Main St', '', 'Bangkok', 10, '10110', '021234567', '021234568',2, 30," & quotedDate & "," & quotedDate & ",1\);", statements)
        'Empty province, credit day and tax type cells.
        Assert.Matches("VALUES\(2,1,1,'Siam Foods',.*, NULL, '11000',.*,2, NULL," & quotedDate & "," & quotedDate & ",NULL\);", statements)
        ' The statements shown on the page must appear verbatim within Vendor.log.
        Assert.Contains(statements, File.ReadAllText(Path.Combine(Root, "D:\", "Vendor.log")))
        ' Even a sheet that was read must not be left behind in App_Data.
        Assert.False(File.Exists(Path.Combine(Root, "src", "App_Data", sheet)))
    End Sub

End Class
