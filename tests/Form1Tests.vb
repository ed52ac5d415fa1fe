' Each job of Form1 against the SQL Server stand-in of stubs/, started on a port of its own.
Public Class StandIn
    Implements IDisposable
    Public Const Config = "C:\Program Files (x86)\Microsoft Retail Management System\Store Operations\AddIns\DiamondInvoiceConfig.txt"
    ''' <summary>
    ''' The port here must match the first argument given to the server process below.
    ''' </summary>
    Public Const Connection = "Data Source=127.0.0.1,14330;User ID=sa;Password=x"
    ReadOnly Server As Process

    Public Sub New()
        ' Four levels up from the test output directory is where the relative stubs/ and src/
        ' paths in the arguments resolve.
        Server = Process.Start(New ProcessStartInfo("dotnet", "stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll 14330 src/DiamondInvoice.sql stubs/rms.sql") With {
            .WorkingDirectory = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."), .UseShellExecute = False, .RedirectStandardOutput = True})
        ' The server prints its first line only after the scripts have run and the listener has
        ' started, so waiting for that line keeps tests from connecting too early.
        Server.StandardOutput.ReadLine()
        ' Each value is the text after its last colon, and the port is written after a comma, so
        ' the whole connection string survives.
        File.WriteAllLines(Config, {"DiamondInvoice:" & Connection, "RMS:" & Connection & ";Initial Catalog=RMS"})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Killing the process also drops its in-memory database, so nothing carries over to the
        ' next run.
        Server.Kill()
    End Sub
End Class

Public Class Form1Tests
    Implements IClassFixture(Of StandIn)

    ''' <summary>
    ''' xUnit builds a new instance for each test but shares the fixture, so the server starts once
    ''' while both tables are emptied before every test.
    ''' </summary>
    Public Sub New(server As StandIn)
        Table("DELETE FROM InvoiceProduct; DELETE FROM Item")
    End Sub

    Shared Function Table(sql As String) As DataTable
        Dim result As New DataTable
        ' Fill also runs statements that return no rows, which gives an empty table, so this one
        ' helper serves for changes as well as queries.
        Using adapter As New SqlDataAdapter(sql, StandIn.Connection)
            adapter.Fill(result)
        End Using
        Return result
    End Function

    <Fact>
    Sub ConfigurationGivesEachLineAfterItsLastColon()
        Assert.Equal(StandIn.Connection, Form1.GetDBConnectionString())
        Assert.Equal(StandIn.Connection & ";Initial Catalog=RMS", Form1.GetRMSDBConnectionString())
    End Sub

    <Fact>
    Sub StartShowsStagedLinesAndRefreshShowsNewOnes()
        Dim form As New Form1
        form.AddInvoiceProduct(2, "JAN230001", "FIRST", 3.99D)
        form.Show()
        Assert.Equal(1, form.DataGridView1.Rows.Count)
        form.AddInvoiceProduct(1, "JAN230002", "SECOND", 4.99D)
        form.Button2.PerformClick()
        Assert.Equal("SECOND", form.DataGridView1.Rows(1).Cells(2).Value)
        form.Close()
    End Sub

    <Fact>
    Sub OpenFileStagesEveryLineKeepingQuotedCommas()
        File.WriteAllLines("invoice.csv", {"h", "h", "h", "h", "3,""JAN230001"",""A"",""SPAWN #1"",3.99", "2,""JAN230002"",""E"",""BATMAN, ROBIN #1"",4.99"})
        Call New Form1().ImportInvoiceFile("invoice.csv")
        Dim lines = Table("SELECT Quantity, StockNumber, ProductTitle, CoverPrice FROM InvoiceProduct")
        ' The four leading lines are not staged, and the third field of each line is not stored,
        ' while the quoted comma in the title stays inside one field.
        Assert.Equal({3, "JAN230001", "SPAWN #1", 3.99D}, lines.Rows(0).ItemArray)
        Assert.Equal({2, "JAN230002", "BATMAN, ROBIN #1", 4.99D}, lines.Rows(1).ItemArray)
    End Sub

    <Fact>
    Sub UpdateRmsAddsEachStockNumberOnceAndStampsTheLines()
        Table("INSERT INTO Item (ItemLookupCode, Description, Price, Quantity) VALUES ('KNOWN', 'OLD', 1, 5)")
        Dim form As New Form1
        form.AddInvoiceProduct(2, "KNOWN", "OLD", 1D)
        form.AddInvoiceProduct(3, "NEW", "NEW TITLE", 4.99D)
        form.AddInvoiceProduct(4, "NEW", "NEW TITLE", 4.99D)
        form.ProcessDiamondInvoice()
        ' The second call must not count the lines again: KNOWN goes from 5 to 5 + 2 = 7, and NEW
        ' is added once with 3 + 4 = 7.
        form.ProcessDiamondInvoice()
        Dim items = Table("SELECT ItemLookupCode, Description, Price, Quantity FROM Item ORDER BY ItemLookupCode")
        Assert.Equal({"KNOWN", "OLD", 1D, 7.0}, items.Rows(0).ItemArray)
        Assert.Equal({"NEW", "NEW TITLE", 4.99D, 7.0}, items.Rows(1).ItemArray)
        Assert.Equal(3, Table("SELECT * FROM InvoiceProduct WHERE DateProcessed IS NOT NULL").Rows.Count)
        ' Update RMS, its message closed, then Save must not stage the processed lines again.
        form.Show()
        ' After 100 ms this closes the last form in Application.OpenForms, so that the window left
        ' open by Button4 doesn't hold up the test.
        Dim closeMessage As New Timer With {.Interval = 100, .Enabled = True}
        AddHandler closeMessage.Tick, Sub()
                                          closeMessage.Stop()
                                          Application.OpenForms(Application.OpenForms.Count - 1).Close()
                                      End Sub
        form.Button4.PerformClick()
        form.SaveGridChanges()
        ' No rows remain, so the lines already processed were not staged again by the save.
        Assert.Equal(0, Table("SELECT * FROM InvoiceProduct").Rows.Count)
        form.Close()
    End Sub

    <Fact>
    Sub SaveKeepsExactlyTheRowsLeftInTheGrid()
        Dim form As New Form1
        form.AddInvoiceProduct(1, "A", "KEEP", 1D)
        form.AddInvoiceProduct(2, "B", "DROP", 2D)
        form.Show()
        ' The row is removed from the grid only; the save that follows must carry the removal into
        ' the table.
        form.DataGridView1.Rows.RemoveAt(1)
        form.SaveGridChanges()
        Assert.Equal({1, "A", "KEEP", 1D}, Table("SELECT Quantity, StockNumber, ProductTitle, CoverPrice FROM InvoiceProduct").Rows.Cast(Of DataRow).Single().ItemArray)
        form.Close()
    End Sub

    <Fact>
    Sub DeleteRemovesTheSelectedRowFromTheGridOnly()
        Dim form As New Form1
        form.AddInvoiceProduct(1, "A", "ONE", 1D)
        form.AddInvoiceProduct(2, "B", "TWO", 2D)
        form.AddInvoiceProduct(3, "C", "THREE", 3D)
        form.Show()
        form.DataGridView1.ClearSelection()
        form.DataGridView1.Rows(0).Selected = True
        form.DataGridView1.Rows(2).Selected = True
        form.Button6.PerformClick()
        Assert.Equal("TWO", form.DataGridView1.Rows.Cast(Of DataGridViewRow).Single().Cells(2).Value)
        ' All three lines are still in the table, since Delete only changes the grid.
        Assert.Equal(3, Table("SELECT * FROM InvoiceProduct").Rows.Count)
        form.Close()
    End Sub

    <Fact>
    Sub CloseClosesTheWindow()
        Dim form As New Form1
        form.Show()
        form.Button5.PerformClick()
        ' Closing a form shown without ShowDialog disposes it in WinForms, so IsDisposed shows
        ' that the button closed the window.
        Assert.True(form.IsDisposed)
    End Sub
End Class
