'Stand-in for the Jet/ACE OLE DB providers, which are Windows components: reads Excel sheets with ExcelDataReader.
'Holds only what the Import Vendor page calls.
Namespace System.Data.OleDb

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As Guid = Guid.NewGuid()
    End Class

    Public Class OleDbConnection
        Private ReadOnly fileName As String
        Friend Reader As IExcelDataReader

        Public Sub New(ByVal connectionString As String)
            Dim builder As New Common.DbConnectionStringBuilder With {.ConnectionString = connectionString}
            fileName = CStr(builder("Data Source"))
        End Sub

        Public Sub Open()
            Reader = ExcelReaderFactory.CreateReader(File.OpenRead(fileName))
        End Sub

        Public Sub Close()
            Reader.Dispose()
        End Sub

        'One row a sheet, named as Jet names them: the sheet's name followed by $.
        Public Function GetOleDbSchemaTable(ByVal schema As Guid, ByVal restrictions As Object()) As DataTable
            Dim table As New DataTable
            table.Columns.Add("TABLE_NAME")
            Reader.Reset()
            Do
                table.Rows.Add(Reader.Name & "$")
            Loop While Reader.NextResult()
            Return table
        End Function
    End Class

    Public Class OleDbCommand
        Public Property CommandType As CommandType
        Public Property Connection As OleDbConnection
        Public Property CommandText As String
    End Class

    Public Class OleDbDataAdapter
        Public Property SelectCommand As OleDbCommand

        Public Sub New(ByVal command As OleDbCommand)
            SelectCommand = command
        End Sub

        'Fills table from SELECT * FROM [name$]: the first row gives the column names, an empty cell is DBNull.
        Public Function Fill(ByVal table As DataTable) As Integer
            Dim text As String = SelectCommand.CommandText
            Dim sheet As String = text.Substring(text.IndexOf("[") + 1).TrimEnd("]"c).TrimEnd("$"c)
            Dim reader As IExcelDataReader = SelectCommand.Connection.Reader
            reader.Reset()
            Do Until reader.Name = sheet
                If Not reader.NextResult() Then Throw New ArgumentException("No sheet " & sheet)
            Loop
            reader.Read()
            For i As Integer = 0 To reader.FieldCount - 1
                table.Columns.Add(CStr(reader.GetValue(i)))
            Next
            Do While reader.Read()
                Dim row As DataRow = table.NewRow()
                For i As Integer = 0 To table.Columns.Count - 1
                    row(i) = If(reader.GetValue(i), DBNull.Value)
                Next
                table.Rows.Add(row)
            Loop
            Return table.Rows.Count
        End Function
    End Class

End Namespace
