Imports Microsoft.VisualBasic
Imports MySql.Data.MySqlClient
Imports System.Data
Imports System.IO
Imports CLRUtility
Imports POSMySQL
Imports POSMySQL.POSControl
Imports System.Data.OleDb
Imports System.Text

Partial Public Class Inventory_ImportVendor
    Inherits System.Web.UI.Page

    Private objDB As New CDBUtil
    Private objCnn As New MySql.Data.MySqlClient.MySqlConnection

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Saves the uploaded workbook, reads its first listed sheet into a DataTable, shows those rows
    ''' in GridView1, then turns each row into one INSERT statement for the vendors table; the
    ''' script is only displayed and logged here.
    ''' </summary>
    Protected Sub btnUpload_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnUpload.Click
        Dim Conn As String = String.Empty
        If FileUpload1.HasFile Then
            Dim Extension As String = Path.GetExtension(FileUpload1.PostedFile.FileName)
            ' A new GUID names the saved copy, so uploads never overwrite each other and the
            ' client's file name is never used as a disk path.
            Dim FileName As String = Guid.NewGuid().ToString() + Extension
            Dim FolderPath As String = Server.MapPath("~/App_Data/" + FileName)

            ' The extension test is case-sensitive, so "Report.XLS" leaves Conn empty. HDR=Yes
            ' makes the first sheet row the column names that the loop below looks up.
            If Extension = ".xls" Then
                Conn = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & FolderPath & ";Extended Properties=""Excel 8.0;HDR=Yes;IMEX=2"""
            ElseIf Extension = ".xlsx" Then
                Conn = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & FolderPath & ";Extended Properties=""Excel 12.0;HDR=Yes;IMEX=2"""
            End If
            ' Any other extension returns silently, before anything is saved.
            If Conn = String.Empty Then Exit Sub

            FileUpload1.SaveAs(FolderPath)

            Dim olecon As New OleDbConnection(Conn)
            Dim oleExcel As New OleDbCommand
            oleExcel.CommandType = CommandType.Text

            oleExcel.Connection = olecon
            Dim oleda As New OleDbDataAdapter(oleExcel)
            Dim dt As New DataTable

            olecon.Open()
            Try
                ' The sheet is simply the first row of the provider's table list; a workbook with
                ' no sheets makes Rows(0) throw, and the Finally still closes the connection.
                Dim schemaTable As DataTable = olecon.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, Nothing)
                Dim sheet1 As String = schemaTable.Rows(0)("Table_Name").ToString()
                oleExcel.CommandText = "SELECT * FROM [" & sheet1 & "]"
                oleda.SelectCommand = oleExcel
                oleda.Fill(dt)
            Finally
                olecon.Close()
            End Try

            GridView1.DataSource = dt
            GridView1.DataBind()
            Dim InsertSql As New System.Text.StringBuilder
            ' vendorid is the row index plus one, so ids restart at 1 on every upload;
            ' vendorgroupid, shopid and VendorTermOfPayment are fixed at 1, 1 and 2.
            For i As Integer = 0 To dt.Rows.Count - 1
                InsertSql.Append("INSERT INTO vendors(vendorid,vendorgroupid,shopid,vendorname,vendorcode,VendorFirstName,VendorLastName,vendoraddress1,vendoraddress2,vendorcity,VendorProvince,vendorzipcode,VendorTelephone,vendorfax,VendorTermOfPayment,VendorCreditDay,insertdate,updatedate,defaulttaxtype)")
                ' Each named column must exist in the sheet header, or the row lookup throws. Text
                ' cells are quoted and numeric ones are not, so a VendorName of O'Neil becomes
                ' 'O''Neil' while an empty VendorCreditDay becomes NULL.
                InsertSql.Append("VALUES(" & (i + 1) & ",1,1,'" & SqlText(dt.Rows(i)("VendorName")) & "','" & SqlText(dt.Rows(i)("VendorCode")) & "','" & SqlText(dt.Rows(i)("VendorFirstName")) & "','" & SqlText(dt.Rows(i)("VendorLastName")) & "','" & SqlText(dt.Rows(i)("VendorAddress1")) & "'," &
                                " '" & SqlText(dt.Rows(i)("VendorAddress2")) & "'," &
                                " '" & SqlText(dt.Rows(i)("VendorCity")) & "'," &
                                " " & SqlNumber(dt.Rows(i)("VendorProvince")) & "," &
                                " '" & SqlText(dt.Rows(i)("VendorZipCode")) & "'," &
                                " '" & SqlText(dt.Rows(i)("VendorTelephone")) & "'," &
                                " '" & SqlText(dt.Rows(i)("VendorFax")) & "',2," &
                                " " & SqlNumber(dt.Rows(i)("VendorCreditDay")) & "," &
                                CLRUtility.Utilitys.FormatDateTime(Date.Now) & "," &
                                CLRUtility.Utilitys.FormatDateTime(Date.Now) & "," &
                                SqlNumber(dt.Rows(i)("defaulttaxtype")) & ");" & vbNewLine)
            Next
            ' HTML-encoding shows the script as literal text rather than markup.
            myTable.InnerHtml = Server.HtmlEncode(InsertSql.ToString())
            CLRUtility.Utilitys.WriteErrorLogFile("D:\", "Vendor", InsertSql.ToString, "VendorInfo")
        End If
    End Sub

    ''' <summary>
    ''' Doubles single quotes for a quoted SQL literal; a null or DBNull cell becomes an empty
    ''' string, not NULL.
    ''' </summary>
    Private Function SqlText(ByVal value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then
            Return ""
        End If
        Return CStr(value).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Returns the cell text unquoted and unchanged; only a null or DBNull cell is mapped to the
    ''' NULL keyword.
    ''' </summary>
    Private Function SqlNumber(ByVal value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then
            Return "NULL"
        End If
        Return CStr(value)
    End Function

End Class
