' Imports rows from a comma-separated invoice file into the InvoiceProduct table of a SQL Server
' database, shows that table in a grid, and lets the user edit, delete, save and process those
' rows. The connection string for each database call comes from GetDBConnectionString, which
' rereads a configuration file every time. Opening a file runs ImportInvoiceFile, which inserts
' each data row through AddInvoiceProduct, and then FillTheGrid binds the table to the grid.
' Saving clears the table and reinserts every row left in the grid. Processing runs a stored
' procedure, deletes the rows it marked as processed, and reloads the grid.
Imports System.Data.SqlClient
Imports System.IO



Public Class Form1
    ''' <summary>
    ''' Number of lines ImportInvoiceFile reads and discards before it parses any data rows.
    ''' </summary>
    Public Const DIAMOND_INVOICE_FILE_HEADER_LINES = 4
    Dim _connString As String
    ''' <summary>
    ''' Set by FillTheGrid after the grid is first bound, and checked by Button2_Click so it reloads
    ''' only a grid that already has a data source.
    ''' </summary>
    Dim IsGridFilled As Boolean = False
    ''' <summary>
    ''' Event for Clicking File Open Button. 
    ''' Will Prompt  A File Open Dialog and Import the File Once the File is Opened. 
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        _connString = GetDBConnectionString()
        Dim FileName As String
        Dim ofd As New OpenFileDialog()
        ofd.Title = "Select .CSV File"
        ofd.InitialDirectory = "C:\"
        ofd.Filter = "CSV Files (*.csv)|*.csv|All files (*.*)|*.*"
        ofd.FilterIndex = 1
        ofd.RestoreDirectory = True
        If ofd.ShowDialog() = DialogResult.OK Then
            FileName = ofd.FileName
            If (File.Exists(FileName)) Then

                ' Each row is inserted before the grid reloads, so the grid shows the imported
                ' rows together with any rows already in the table.
                ImportInvoiceFile(FileName)
                FillTheGrid()
            Else
                MessageBox.Show("File does not exists")
            End If
        End If
    End Sub

    Public Sub FillTheGrid()
        Dim connectionString = GetDBConnectionString()
        Dim FillCriteria As String
        FillCriteria = "SELECT Quantity,StockNumber,ProductTitle,CoverPrice FROM InvoiceProduct;"

        Using connection As New SqlConnection(connectionString)
            Using command As New SqlCommand(FillCriteria, connection)
                Using adapter As New SqlDataAdapter
                    command.Connection = connection
                    adapter.SelectCommand = command
                    Using ds As New DataSet
                        ' Fill opens and closes the connection itself, so the method never calls
                        ' Open.
                        adapter.Fill(ds)
                        DataGridView1.DataSource = ds.Tables(0)
                        IsGridFilled = True
                    End Using
                End Using
            End Using
        End Using
    End Sub
    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        Me.Close()
    End Sub

    Public Sub SaveGridChanges()
        Dim connectionString = GetDBConnectionString()

        Dim DeleteCriteria As String
        DeleteCriteria = "Delete from InvoiceProduct"


        ' The delete and every later insert run as separate statements, and each insert opens its
        ' own connection through AddInvoiceProduct.
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using command As New SqlCommand(DeleteCriteria, connection)
                command.ExecuteNonQuery()
                ' The bound grid lists the rows of the table's default view, which hides rows
                ' marked deleted by Button6_Click, so saving is what removes those rows from the
                ' database.
                For Each row As DataGridViewRow In DataGridView1.Rows

                    ' Cells 0 to 3 follow the column order of the SELECT in FillTheGrid, so
                    ' quantity and price must parse as an integer and a decimal.
                    AddInvoiceProduct(Int32.Parse(row.Cells(0).Value.ToString()), row.Cells(1).Value.ToString(), row.Cells(2).Value.ToString(), Decimal.Parse(row.Cells(3).Value.ToString()))

                Next
             End Using
        End Using
    End Sub
    ''' <summary>
    ''' Calls the AddInvoiceProduct stored procedure to insert one row, with each argument sent as a
    ''' typed input parameter.
    ''' </summary>
    Public Sub AddInvoiceProduct(qty As Integer, stockNumber As String, title As String, coverPrice As Decimal)
        Using connection As New SqlConnection(GetDBConnectionString())
            connection.Open()
            Using command As New SqlCommand("AddInvoiceProduct", connection) With {.CommandType = CommandType.StoredProcedure}
                Dim ParameterQty As New SqlParameter("@Qty", SqlDbType.Int)
                ParameterQty.Direction = ParameterDirection.Input
                command.Parameters.Add(ParameterQty)
                command.Parameters("@Qty").Value = qty

                ' The declared sizes cap the text sent at 15 characters for the stock number and
                ' 75 for the title.
                Dim ParameterStockNumber As New SqlParameter("@StockNumber", SqlDbType.VarChar, 15)
                ParameterStockNumber.Direction = ParameterDirection.Input
                command.Parameters.Add(ParameterStockNumber)
                command.Parameters("@StockNumber").Value = stockNumber

                Dim ParameterTitle As New SqlParameter("@ProductTitle", SqlDbType.VarChar, 75)
                ParameterTitle.Direction = ParameterDirection.Input
                command.Parameters.Add(ParameterTitle)
                command.Parameters("@ProductTitle").Value = title

                Dim ParameterCoverPrice As New SqlParameter("@CoverPrice", SqlDbType.Money)
                ParameterCoverPrice.Direction = ParameterDirection.Input
                command.Parameters.Add(ParameterCoverPrice)
                command.Parameters("@CoverPrice").Value = coverPrice

                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns the text after the last colon on the first line of the configuration file, for
    ''' example "Conn:Server=a;Database=b" gives "Server=a;Database=b". The loop keeps overwriting
    ''' data, so only the final piece of the split survives. When the file is absent, a message is
    ''' shown and the initial value of data is returned.
    ''' </summary>
    Public Shared Function GetDBConnectionString() As String
        Dim data As String = ""

        Dim FILE_NAME As String = "C:\Program Files (x86)\Microsoft Retail Management System\Store Operations\AddIns\DiamondInvoiceConfig.txt"
        If System.IO.File.Exists(FILE_NAME) Then
            Using sr As System.IO.StreamReader = New System.IO.StreamReader(FILE_NAME)
                Dim LineTemp As String = sr.ReadLine
                Dim WordArray As String() = LineTemp.Split(New Char() {":"c})
                Dim word As String
                For Each word In WordArray
                    data = word
                Next
            End Using
        Else
            MessageBox.Show("Configuration file does not exists in Add-ins folder")
        End If
        Return data
    End Function

    ''' <summary>
    ''' Works like GetDBConnectionString, except that it skips the first line and takes the last
    ''' colon-separated piece of the second line.
    ''' </summary>
    Public Shared Function GetRMSDBConnectionString() As String
        Dim data As String = ""

        Dim FILE_NAME As String = "C:\Program Files (x86)\Microsoft Retail Management System\Store Operations\AddIns\DiamondInvoiceConfig.txt"
        If System.IO.File.Exists(FILE_NAME) Then
            Using sr As System.IO.StreamReader = New System.IO.StreamReader(FILE_NAME)
                sr.ReadLine()
                Dim LineTemp As String = sr.ReadLine
                Dim WordArray As String() = LineTemp.Split(New Char() {":"c})
                Dim word As String
                For Each word In WordArray
                    data = word
                Next
            End Using
        Else
            MessageBox.Show("Configuration file does not exists in Add-ins folder")
        End If
        Return data
    End Function

    Public Sub ImportInvoiceFile(ByVal fileName As String)
        ' HasFieldsEnclosedInQuotes lets a quoted field keep its commas. Fields are split on
        ' commas only.
        Using parser As New FileIO.TextFieldParser(fileName) With {.Delimiters = {","}, .HasFieldsEnclosedInQuotes = True}
            For I = 1 To DIAMOND_INVOICE_FILE_HEADER_LINES Step 1
                parser.ReadLine()
            Next

            While Not parser.EndOfData
                ' A quoted field keeps the commas it holds.
                Dim fields As String() = parser.ReadFields()
                ' Column 2 is skipped. For the row 2,"AB1",x,"Title, The",3.99 this gives qty 2,
                ' stockNumber AB1, title "Title, The" and price 3.99.
                Dim qty As Integer = Integer.Parse(fields(0))
                ' Replace strips any double quotes that are still left inside the field after
                ' parsing.
                Dim stockNumber As String = fields(1).Replace("""", String.Empty)
                Dim ProductTitle As String = fields(3).Replace("""", String.Empty)
                Dim CoverPrice As Decimal = Decimal.Parse(fields(4))
                AddInvoiceProduct(qty, stockNumber, ProductTitle, CoverPrice)
            End While
        End Using
    End Sub
    Public Sub ProcessDiamondInvoice()
        Using connection As New SqlConnection(GetDBConnectionString())
            connection.Open()
            Using command As New SqlCommand("ProcessDiamondInvoice", connection) With {.CommandType = CommandType.StoredProcedure}
                command.ExecuteNonQuery()
            End Using
        End Using

    End Sub


    ''' <summary>
    ''' The procedure runs first, so the delete below sees whatever DateProcessed values it set.
    ''' Rows still without a date stay in the table and appear again in the reloaded grid.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ProcessDiamondInvoice()

        Dim connectionString = GetDBConnectionString()

        Dim DeleteCriteria As String
        DeleteCriteria = "DELETE FROM InvoiceProduct WHERE DateProcessed IS NOT NULL"


        Using connection As New SqlConnection(connectionString)
            connection.Open()

            Using command As New SqlCommand(DeleteCriteria, connection)
                command.ExecuteNonQuery()
            End Using

            connection.Close()
        End Using
        FillTheGrid()

        MessageBox.Show("Successfully RMSUpdated")
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click

        ' Edits and deletions made in the grid reach the database only here.
        SaveGridChanges()
        MessageBox.Show("Invoice Successfully Saved")
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Rebinding replaces the grid's table with a fresh query result, so any unsaved edits and
        ' deletions are discarded.
        If (IsGridFilled = True) Then
            Dim connectionString = GetDBConnectionString()
            Dim FillCriteria As String
            FillCriteria = "SELECT Quantity,StockNumber,ProductTitle,CoverPrice FROM InvoiceProduct;"

            Using connection As New SqlConnection(connectionString)
                Using command As New SqlCommand(FillCriteria, connection)
                    Using adapter As New SqlDataAdapter
                        command.Connection = connection
                        adapter.SelectCommand = command
                        Using ds As New DataSet
                            adapter.Fill(ds)
                            DataGridView1.DataSource = ds.Tables(0)
                        End Using
                    End Using
                End Using
            End Using
        End If

    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Loads the current table contents when the form opens, which also sets IsGridFilled.
        FillTheGrid()
    End Sub

    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        ' Check if there are selected rows
        If (DataGridView1.SelectedRows.Count > 0) Then
            ' Delete the data from data grid
            For Each row As DataGridViewRow In DataGridView1.SelectedRows
                ' Delete only marks the bound DataRow. The database row stays until
                ' SaveGridChanges rewrites the table.
                CType(row.DataBoundItem, DataRowView).Delete()
            Next
        Else
            MessageBox.Show("Please select at least one row to delete.")
        End If
    End Sub
End Class
