Imports System.Data.OleDb
Imports LabReport2.LabPrint

''' <summary>
''' Dialog form that hosts CrystalReportViewer1 and exposes one public routine per printed report.
''' Each report routine follows the same steps: define a DataTable schema, build a SQL string from
''' its arguments, and read the rows. It reads through ODBC when SqlVerFlag is set and through the
''' Jet OLE DB provider otherwise. It then binds a typed Crystal report, writes the header text
''' objects and shows this form modally. The routines keep no state between calls beyond the viewer
''' and the form cursor, so any one of them can be called without calling another first.
''' </summary>
Public Class Frm_DeliveryReport2

    Private Sub Frm_DeliveryReport2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub CrystalReportViewer1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CrystalReportViewer1.Load

    End Sub

    '將字串中的單引號加倍，以便放入 SQL 字串常值
    Private Shared Function SqlQuote(ByVal Value As String) As String
        ' Example: the input a'b becomes a''b, which a quoted SQL literal reads back as a'b. Only
        ' single quotes are touched. The result is meant to sit between a pair of quotes the
        ' caller writes around it. Text spliced into SQL without surrounding quotes, such as the
        ' CreateDate bounds in several routines below, does not pass through this function.
        Return Replace(Value, "'", "''")
    End Function

    ''' <summary>
    ''' Lists purchase lines from the joined D010 main and detail tables whose CreateDate lies
    ''' between D1 and d2, optionally for one FactoryName, and shows them in P001_CrystalReport. D1
    ''' and d2 are pasted into the WHERE clause with no quotes added. The caller must therefore pass
    ''' literals already written in a form the active back end accepts, and those same strings
    ''' appear verbatim in the FindText header.
    ''' </summary>
    Public Sub 顯示採購日報表(ByVal D1 As String, ByVal d2 As String, ByVal FactoryName As String)
        Dim mys As String = ""
        ' Ts is the running row counter written into ItemNo, the column that carries the unique
        ' constraint. It starts at zero on every call, so printed numbering runs 1, 2, 3 in the
        ' order the query returns rows.
        Dim Ts As Integer = 0
        Dim SearchS As String = ""
        ' The wait cursor is put back to Default just before ShowDialog on success, and again in
        ' the Catch block of this routine, so the user does not keep a busy cursor over the viewer
        ' or after an error message.
        Me.Cursor = Cursors.WaitCursor
        '建立DataTable來存放datagrid的內容
        Dim myDataTable As New DataTable("採購日報表")

        Dim myDataColumn As DataColumn


        ' 建立DataColumn物件
        myDataColumn = myDataTable.Columns.Add("ItemNo", Type.GetType("System.String"))
        ' ItemNo is declared String but receives the Integer Ts, which the DataTable converts, so
        ' 1 is stored as "1". Unique together with AllowDBNull False makes a repeated or missing
        ' number throw on Rows.Add, and the Catch block turns that into a message and closes the
        ' form.
        myDataColumn.AllowDBNull = False
        myDataColumn.Unique = True

        myDataTable.Columns.Add("MaterialNo", Type.GetType("System.String"))
        myDataTable.Columns.Add("MaterialName", Type.GetType("System.String"))

        myDataTable.Columns.Add("Specification", Type.GetType("System.String"))
        ' Quantity, UnitPrice and SubTotal are Double so the report can total and format them. The
        ' values are produced by Val further down, which returns a number and never DBNull, so
        ' these cells are filled on every row that gets added.
        myDataTable.Columns.Add("Quantity", Type.GetType("System.Double"))

        myDataTable.Columns.Add("Unit", Type.GetType("System.String"))
        myDataTable.Columns.Add("UnitPrice", Type.GetType("System.Double"))

        myDataTable.Columns.Add("SubTotal", Type.GetType("System.Double"))
        ' A non-empty vendor name produces a fragment that ends in AND so it can be placed
        ' directly in front of the join condition. Example: FactoryName a'b gives
        ' (FactoryName='a''b') AND. An empty name leaves the fragment empty, and the date range is
        ' then followed directly by the join.
        If FactoryName <> "" Then
            SearchS = "(FactoryName='" & SqlQuote(FactoryName) & "') AND "
        Else
            SearchS = ""
        End If
        ' Both tables are listed in FROM and joined in WHERE on PurchaseNo. Selecting Main.* and
        ' Details.* yields PurchaseNo twice, and the PurchaseNo1 alias gives it one unambiguous
        ' name. NotInventoryQuantity is the quantity difference computed by the database. Rows
        ' come back ordered by the detail MaterialNo, which is therefore the order of the ItemNo
        ' numbers.
        mys = "Select D010_PurchaseManagement_Main.PurchaseNo AS  PurchaseNo1," & _
        "  (Quantity-InventoryQuantity) AS NotInventoryQuantity, " & _
        "D010_PurchaseManagement_Main.*,D010_PurchaseManagement_Details.* " & _
            "From D010_PurchaseManagement_Main,D010_PurchaseManagement_Details " & _
             " Where ( CreateDate >= " & D1 & " And " & " CreateDate <= " & d2 & ") And " + SearchS & "(D010_PurchaseManagement_Main.PurchaseNo=D010_PurchaseManagement_Details.PurchaseNo ) Order By D010_PurchaseManagement_Details.MaterialNo"
        ' Connecting, querying, copying rows, looking up report objects and showing the dialog all
        ' happen inside this Try, so any of them failing ends in the Catch block. The method then
        ' returns normally, and the caller receives no result that tells success from failure.
        Try
            '1 資料庫連結字串。亦可參考其他資料庫連結字串(Connection String)範例。
            If SqlVerFlag Then
                ' With SqlVerFlag set, PwsSourceString is used whole as an ODBC connection string.
                ' In the Else branch the same value is placed in the Data Source of a Jet
                ' connection string, where it is read as a database file name. The flag and the
                ' content of PwsSourceString must therefore match each other.
                Using MyConn As New OdbcConnection(LabPrint.PwsSourceString)
                    MyConn.Open()
                    Dim MyCommand As New OdbcCommand(mys, MyConn)
                    MyCommand.ExecuteNonQuery()
                    Dim MyReader As OdbcDataReader = MyCommand.ExecuteReader

                    Dim myDataRow As DataRow
                    ' Read returns False once the rows are exhausted. A query that matches nothing
                    ' therefore still yields an empty table and a report with no detail lines
                    ' rather than an exception.
                    Do While MyReader.Read()
                        myDataRow = myDataTable.NewRow()
                        Ts = Ts + 1
                        myDataRow("ItemNo") = Ts
                        ' Text fields pass through LabPrint.NoNull before being stored. The
                        ' DataTable therefore holds whatever that helper returns for a database
                        ' null instead of the raw reader value, and the report formulas see that
                        ' value rather than DBNull.
                        myDataRow("MaterialNo") = LabPrint.NoNull(MyReader.Item("MaterialNo"))
                        myDataRow("MaterialName") = LabPrint.NoNull(MyReader.Item("MaterialName"))
                        myDataRow("Specification") = LabPrint.NoNull(MyReader.Item("Specification"))
                        ' Val reads leading numeric characters and stops at the first it cannot
                        ' use: "12.5" gives 12.5, "1,234" gives 1, and an empty string gives 0. It
                        ' treats a period as the decimal point whatever the regional settings, so
                        ' stored text with a comma decimal separator would be cut short.
                        myDataRow("Quantity") = Val(LabPrint.NoNull(MyReader.Item("Quantity")))
                        myDataRow("Unit") = LabPrint.NoNull(MyReader.Item("Unit"))
                        myDataRow("UnitPrice") = Val(LabPrint.NoNull(MyReader.Item("UnitPrice")))
                        ' SubTotal is copied from the stored detail column rather than recomputed
                        ' from Quantity times UnitPrice. The report therefore prints the stored
                        ' amount even where it differs from the product of the two.
                        myDataRow("SubTotal") = Val(LabPrint.NoNull(MyReader.Item("SubTotal")))




                        myDataTable.Rows.Add(myDataRow)


                    Loop
                    ' P001_CrystalReport has to define text objects named CompanyText and
                    ' FindText. The objects are looked up by name, and a report without one of
                    ' them makes this code fail and land in the Catch block before any data is
                    ' shown.
                    Dim myRReport As New P001_CrystalReport
                    Dim txt As CrystalDecisions.CrystalReports.Engine.TextObject = myRReport.ReportDefinition.ReportObjects("CompanyText")
                    txt.Text = LabPrint.CompanyName1 'CompanyName

                    txt = myRReport.ReportDefinition.ReportObjects("FindText")
                    ' The header echoes the raw D1 and d2 arguments, including any delimiters the
                    ' caller added for SQL, followed by the vendor label and the FactoryName
                    ' passed in. That name is shown unescaped and may be empty.
                    txt.Text = D1 + " ~ " + d2 + " 廠商: " + FactoryName
                    ' SetDataSource binds the filled table after the header texts are written. The
                    ' report reads its fields by column name, so renaming a column in the schema
                    ' above also requires the matching change in the report design.
                    myRReport.SetDataSource(myDataTable)
                    Me.CrystalReportViewer1.ReportSource = myRReport
                    ' The cursor is reset before ShowDialog because ShowDialog blocks until the
                    ' user closes the viewer. Resetting it afterwards would leave the wait cursor
                    ' showing over the whole report.
                    Me.Cursor = Cursors.Default
                    ' ShowDialog runs inside the Using block, so the connection and the open
                    ' reader are released only after the user closes the viewer and End Using
                    ' disposes the connection.
                    Me.ShowDialog()
                End Using

            Else

                Dim strProvider As New System.Data.OleDb.OleDbConnectionStringBuilder    '宣告一個內容為空的字串
                ' Jet 4.0 is available only as a 32-bit provider, so this branch needs the process
                ' to run as 32-bit.
                strProvider.Provider = "Microsoft.Jet.OLEDB.4.0"                                '指定所須連結之資料庫類型
                ' Here PwsSourceString is treated as a file path. The connection string builder
                ' places it in the Data Source key and takes care of any quoting the path needs.
                strProvider.DataSource = PwsSourceString            '指定資料庫之檔名

                ' This branch repeats the ODBC steps with OLE DB classes: open, run mys, copy each
                ' row with the same conversions, bind P001_CrystalReport and show the dialog. A
                ' change to columns, conversions or header text has to be made in both branches.
                Using myConnection As New OleDbConnection(strProvider.ConnectionString)         '連結資料庫
                    myConnection.Open()                                                             '開啟資料庫連結
                    Dim myCommand As New OleDbCommand(mys, myConnection)                            '命令(查詢)
                    myCommand.ExecuteNonQuery()                                                     '執行命令(查詢)
                    Dim myReader As OleDbDataReader = myCommand.ExecuteReader                       '資料指標
                    Dim myDataRow As DataRow
                    Do While myReader.Read()
                        myDataRow = myDataTable.NewRow()
                        Ts = Ts + 1
                        myDataRow("ItemNo") = Ts
                        myDataRow("MaterialNo") = LabPrint.NoNull(myReader.Item("MaterialNo"))
                        myDataRow("MaterialName") = LabPrint.NoNull(myReader.Item("MaterialName"))
                        myDataRow("Specification") = LabPrint.NoNull(myReader.Item("Specification"))
                        myDataRow("Quantity") = Val(LabPrint.NoNull(myReader.Item("Quantity")))
                        myDataRow("Unit") = LabPrint.NoNull(myReader.Item("Unit"))
                        myDataRow("UnitPrice") = Val(LabPrint.NoNull(myReader.Item("UnitPrice")))
                        myDataRow("SubTotal") = Val(LabPrint.NoNull(myReader.Item("SubTotal")))


                        myDataTable.Rows.Add(myDataRow)

                    Loop
                    Dim myRReport As New P001_CrystalReport
                    Dim txt As CrystalDecisions.CrystalReports.Engine.TextObject = myRReport.ReportDefinition.ReportObjects("CompanyText")
                    txt.Text = LabPrint.CompanyName1 'CompanyName

                    txt = myRReport.ReportDefinition.ReportObjects("FindText")
                    txt.Text = D1 + " ~ " + d2 + " 廠商: " + FactoryName
                    myRReport.SetDataSource(myDataTable)
                    Me.CrystalReportViewer1.ReportSource = myRReport
                    Me.Cursor = Cursors.Default
                    Me.ShowDialog()
                End Using

            End If
            ' Execution reaches this line only after ShowDialog has returned, that is, after the
            ' user has closed the viewer.
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' The exception text is shown with a fixed suffix and the form is closed. Nothing is
            ' rethrown, so the caller continues as though the call had ended normally.
            MsgBox(ex.Message & "/載入資料。")
            Me.Close()

        End Try
    End Sub
    ''' <summary>
    ''' Variant of 顯示採購日報表 that keeps only detail lines still outstanding, meaning lines where
    ''' Quantity minus InventoryQuantity is above zero. It adds InventoryQuantity and
    ''' NotInventoryQuantity to the table and binds P002_CrystalReport. The vendor filter, date
    ''' handling, numbering and error handling are the same as in that routine.
    ''' </summary>
    Public Sub 列印採購未交明細表(ByVal D1 As String, ByVal d2 As String, ByVal FactoryName As String)
        Dim mys As String = ""
        Dim Ts As Integer = 0
        Dim SearchS As String = ""
        Me.Cursor = Cursors.WaitCursor
        '建立DataTable來存放datagrid的內容
        Dim myDataTable As New DataTable("採購日報表")

        Dim myDataColumn As DataColumn


        ' 建立DataColumn物件
        myDataColumn = myDataTable.Columns.Add("ItemNo", Type.GetType("System.String"))
        myDataColumn.AllowDBNull = False
        myDataColumn.Unique = True

        myDataTable.Columns.Add("MaterialNo", Type.GetType("System.String"))
        myDataTable.Columns.Add("MaterialName", Type.GetType("System.String"))

        myDataTable.Columns.Add("Specification", Type.GetType("System.String"))
        myDataTable.Columns.Add("Quantity", Type.GetType("System.Double"))

        myDataTable.Columns.Add("Unit", Type.GetType("System.String"))
        myDataTable.Columns.Add("UnitPrice", Type.GetType("System.Double"))

        myDataTable.Columns.Add("SubTotal", Type.GetType("System.Double"))
        ' These two extra columns carry the received quantity and the outstanding quantity
        ' computed in SQL. Both are Double and are filled through Val, like the other numeric
        ' fields.
        myDataTable.Columns.Add("InventoryQuantity", Type.GetType("System.Double"))
        myDataTable.Columns.Add("NotInventoryQuantity", Type.GetType("System.Double"))

        If FactoryName <> "" Then
            SearchS = "(FactoryName='" & SqlQuote(FactoryName) & "') AND "
        Else
            SearchS = ""
        End If
        ' Example: Quantity 100 and InventoryQuantity 60 give NotInventoryQuantity 40, and the
        ' line is kept. Quantity 100 and InventoryQuantity 100 give 0, and the line is dropped. If
        ' either operand is NULL the difference is NULL, the > 0 test is not true, and the line is
        ' dropped as well.
        mys = "Select D010_PurchaseManagement_Main.PurchaseNo AS  PurchaseNo1," & _
        "  (Quantity-InventoryQuantity) AS NotInventoryQuantity, D010_PurchaseManagement_Main.*,D010_PurchaseManagement_Details.* From D010_PurchaseManagement_Main,D010_PurchaseManagement_Details " & _
        " Where ( CreateDate >= " & D1 & " And CreateDate <= " & d2 & ") And " + SearchS & "((Quantity-InventoryQuantity) > 0 ) AND (D010_PurchaseManagement_Main.PurchaseNo=D010_PurchaseManagement_Details.PurchaseNo ) Order By D010_PurchaseManagement_Details.MaterialNo"
        ' mys is complete before the Try starts. A malformed D1 or d2 therefore only surfaces when
        ' the back end parses the statement, which happens inside the Try, and it is reported by
        ' the Catch block.
        Try
            '1 資料庫連結字串。亦可參考其他資料庫連結字串(Connection String)範例。
            If SqlVerFlag Then
                Using MyConn As New OdbcConnection(LabPrint.PwsSourceString)
                    '建立連線
                    MyConn.Open()
                    '2 結構化查詢語句(Structured Query Language)。
                    Dim MyCommand As New OdbcCommand(mys, MyConn)                            '命令(查詢)
                    MyCommand.ExecuteNonQuery()                                                     '執行命令(查詢)
                    Dim MyReader As OdbcDataReader = MyCommand.ExecuteReader                       '資料指標
                    Dim myDataRow As DataRow
                    Do While MyReader.Read()
                        myDataRow = myDataTable.NewRow()
                        Ts = Ts + 1
                        myDataRow("ItemNo") = Ts
                        myDataRow("MaterialNo") = LabPrint.NoNull(MyReader.Item("MaterialNo"))
                        myDataRow("MaterialName") = LabPrint.NoNull(MyReader.Item("MaterialName"))
                        myDataRow("Specification") = LabPrint.NoNull(MyReader.Item("Specification"))
                        myDataRow("Quantity") = Val(LabPrint.NoNull(MyReader.Item("Quantity")))
                        myDataRow("Unit") = LabPrint.NoNull(MyReader.Item("Unit"))
                        myDataRow("UnitPrice") = Val(LabPrint.NoNull(MyReader.Item("UnitPrice")))
                        myDataRow("SubTotal") = Val(LabPrint.NoNull(MyReader.Item("SubTotal")))

                        myDataRow("InventoryQuantity") = Val(LabPrint.NoNull(MyReader.Item("InventoryQuantity")))
                        ' NotInventoryQuantity is read by its SQL alias. The alias in mys, the
                        ' reader lookup and the DataTable column name must stay spelled
                        ' identically, or the lookup fails at the first row.
                        myDataRow("NotInventoryQuantity") = Val(LabPrint.NoNull(MyReader.Item("NotInventoryQuantity")))
                        myDataTable.Rows.Add(myDataRow)


                    Loop

                    ' P002_CrystalReport must expose the same CompanyText and FindText objects as
                    ' the other reports, because the header code below addresses them by name.
                    Dim myRReport As New P002_CrystalReport
                    Dim txt As CrystalDecisions.CrystalReports.Engine.TextObject = myRReport.ReportDefinition.ReportObjects("CompanyText")
                    txt.Text = LabPrint.CompanyName1 'CompanyName

                    txt = myRReport.ReportDefinition.ReportObjects("FindText")
                    txt.Text = D1 + " ~ " + d2 + " 廠商: " + FactoryName
                    myRReport.SetDataSource(myDataTable)
                    Me.CrystalReportViewer1.ReportSource = myRReport
                    Me.Cursor = Cursors.Default
                    Me.ShowDialog()
                End Using

            Else

                Dim strProvider As New System.Data.OleDb.OleDbConnectionStringBuilder    '宣告一個內容為空的字串
                strProvider.Provider = "Microsoft.Jet.OLEDB.4.0"                                '指定所須連結之資料庫類型
                strProvider.DataSource = PwsSourceString            '指定資料庫之檔名

                Using myConnection As New OleDbConnection(strProvider.ConnectionString)         '連結資料庫
                    myConnection.Open()                                                             '開啟資料庫連結
                    Dim myCommand As New OleDbCommand(mys, myConnection)                            '命令(查詢)
                    myCommand.ExecuteNonQuery()                                                     '執行命令(查詢)
                    Dim myReader As OleDbDataReader = myCommand.ExecuteReader                       '資料指標
                    Dim myDataRow As DataRow
                    Do While myReader.Read()
                        myDataRow = myDataTable.NewRow()
                        Ts = Ts + 1
                        myDataRow("ItemNo") = Ts
                        myDataRow("MaterialNo") = LabPrint.NoNull(myReader.Item("MaterialNo"))
                        myDataRow("MaterialName") = LabPrint.NoNull(myReader.Item("MaterialName"))
                        myDataRow("Specification") = LabPrint.NoNull(myReader.Item("Specification"))
                        myDataRow("Quantity") = Val(LabPrint.NoNull(myReader.Item("Quantity")))
                        myDataRow("Unit") = LabPrint.NoNull(myReader.Item("Unit"))
                        myDataRow("UnitPrice") = Val(LabPrint.NoNull(myReader.Item("UnitPrice")))
                        myDataRow("SubTotal") = Val(LabPrint.NoNull(myReader.Item("SubTotal")))

                        myDataRow("InventoryQuantity") = Val(LabPrint.NoNull(myReader.Item("InventoryQuantity")))
                        myDataRow("NotInventoryQuantity") = Val(LabPrint.NoNull(myReader.Item("NotInventoryQuantity")))
                        myDataTable.Rows.Add(myDataRow)

                    Loop

                    Dim myRReport As New P002_CrystalReport
                    Dim txt As CrystalDecisions.CrystalReports.Engine.TextObject = myRReport.ReportDefinition.ReportObjects("CompanyText")
                    txt.Text = LabPrint.CompanyName1 'CompanyName

                    txt = myRReport.ReportDefinition.ReportObjects("FindText")
                    txt.Text = D1 + " ~ " + d2 + " 廠商: " + FactoryName
                    myRReport.SetDataSource(myDataTable)
                    Me.CrystalReportViewer1.ReportSource = myRReport
                    Me.Cursor = Cursors.Default
                    Me.ShowDialog()
                End Using

            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.WaitCursor
            MsgBox(ex.Message & "/載入資料。")
            Me.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Lists lines from the joined D011_PurchaseControl main and detail tables whose
    ''' PurchaseControlDate lies between D1 and d2, optionally for one FactoryName, and shows them
    ''' in P003_CrystalReport. Unlike the D010 routines, here D1 and d2 pass through SqlQuote and
    ''' sit inside quotes, so the bounds are compared as text.
    ''' </summary>
    Public Sub 列印進貨明細表(ByVal D1 As String, ByVal d2 As String, ByVal FactoryName As String)
        Dim mys As String = ""
        Dim Ts As Integer = 0
        Dim SearchS As String
        Me.Cursor = Cursors.WaitCursor
        '建立DataTable來存放datagrid的內容
        Dim myDataTable As New DataTable("進貨明細表")

        Dim myDataColumn As DataColumn


        ' 建立DataColumn物件
        myDataColumn = myDataTable.Columns.Add("ItemNo", Type.GetType("System.String"))
        myDataColumn.AllowDBNull = False
        myDataColumn.Unique = True

        ' PurchaseControlNo1 matches the alias in the SELECT. The alias exists because Main.* and
        ' Details.* both return a PurchaseControlNo column.
        myDataTable.Columns.Add("PurchaseControlNo1", Type.GetType("System.String"))
        myDataTable.Columns.Add("PurchaseControlDate", Type.GetType("System.String"))
        myDataTable.Columns.Add("FactoryName", Type.GetType("System.String"))
        myDataTable.Columns.Add("MaterialName", Type.GetType("System.String"))

        myDataTable.Columns.Add("Quantity", Type.GetType("System.Double"))

        myDataTable.Columns.Add("Unit", Type.GetType("System.String"))
        myDataTable.Columns.Add("UnitPrice", Type.GetType("System.Double"))

        myDataTable.Columns.Add("SubTotal", Type.GetType("System.Double"))


        If FactoryName <> "" Then
            ' Here the vendor fragment starts with AND and is appended after the join condition.
            ' In the D010 routines the fragment instead ends with AND and precedes the join.
            ' Either placement keeps the WHERE clause well formed as long as the fragment and its
            ' position are changed together.
            SearchS = " AND ( FactoryName ='" & SqlQuote(FactoryName) & "' )"
        Else
            SearchS = ""
        End If
        ' Quoted bounds make the range a character-by-character comparison. A month written with
        ' one digit sorts after a two-digit month starting with 1, so text order and calendar
        ' order agree only when the stored values and the arguments use the same fixed-width,
        ' zero-padded format. Rows come back by CreateDate and then ItemNo. Those two columns
        ' decide the order only and are not copied into the table.
        mys = "Select D011_PurchaseControl_Main.PurchaseControlNo as " & _
                " PurchaseControlNo1, D011_PurchaseControl_Details.Explain as Explain1 ,D011_PurchaseControl_Main.*,D011_PurchaseControl_Details.* " & _
        "From D011_PurchaseControl_Main,D011_PurchaseControl_Details" & _
        " Where ( PurchaseControlDate >= '" & SqlQuote(D1) & "') And " & _
        "( PurchaseControlDate <= '" & SqlQuote(d2) & _
        "') And (D011_PurchaseControl_Main.PurchaseControlNo=D011_PurchaseControl_Details.PurchaseControlNo ) " & _
        SearchS & "Order By CreateDate,ItemNo"
        Try
            '1 資料庫連結字串。亦可參考其他資料庫連結字串(Connection String)範例。
            If SqlVerFlag Then
                Using MyConn As New OdbcConnection(LabPrint.PwsSourceString)
                    '建立連線
                    MyConn.Open()
                    '2 結構化查詢語句(Structured Query Language)。
                    Dim MyCommand As New OdbcCommand(mys, MyConn)                            '命令(查詢)
                    MyCommand.ExecuteNonQuery()                                                     '執行命令(查詢)
                    Dim MyReader As OdbcDataReader = MyCommand.ExecuteReader                       '資料指標
                    Dim myDataRow As DataRow
                    Do While MyReader.Read()
                        myDataRow = myDataTable.NewRow()
                        Ts = Ts + 1
                        ' ItemNo here is renumbered 1..n in the order the query returns rows. The
                        ' printed number is a position in this report, not the line number stored
                        ' in the database.
                        myDataRow("ItemNo") = Ts
                        myDataRow("PurchaseControlNo1") = LabPrint.NoNull(MyReader.Item("PurchaseControlNo1"))
                        myDataRow("PurchaseControlDate") = LabPrint.NoNull(MyReader.Item("PurchaseControlDate"))
                        myDataRow("FactoryName") = LabPrint.NoNull(MyReader.Item("FactoryName"))
                        myDataRow("MaterialName") = LabPrint.NoNull(MyReader.Item("MaterialName"))
                        myDataRow("Quantity") = Val(LabPrint.NoNull(MyReader.Item("Quantity")))
                        myDataRow("Unit") = LabPrint.NoNull(MyReader.Item("Unit"))
                        myDataRow("UnitPrice") = Val(LabPrint.NoNull(MyReader.Item("UnitPrice")))
                        myDataRow("SubTotal") = Val(LabPrint.NoNull(MyReader.Item("SubTotal")))
                        myDataTable.Rows.Add(myDataRow)
                    Loop
                    Dim myRReport As New P003_CrystalReport
                    Dim txt As CrystalDecisions.CrystalReports.Engine.TextObject = myRReport.ReportDefinition.ReportObjects("CompanyText")
                    txt.Text = LabPrint.CompanyName1

                    txt = myRReport.ReportDefinition.ReportObjects("FindText")
                    ' FactoryName is appended even when it is empty, in which case the header ends
                    ' with the vendor label alone.
                    txt.Text = D1 + " ~ " + d2 + "廠商: " + FactoryName
                    myRReport.SetDataSource(myDataTable)
                    Me.CrystalReportViewer1.ReportSource = myRReport
                    Me.Cursor = Cursors.Default
                    ' The connection is closed and disposed before ShowDialog, because all rows
                    ' are already copied into myDataTable and the report needs nothing more from
                    ' the database. End Using later disposes the connection a second time, which
                    ' has no further effect.
                    MyConn.Close()

                    MyConn.Dispose()
                    Me.ShowDialog()
                End Using
            Else
                Dim strProvider As New System.Data.OleDb.OleDbConnectionStringBuilder    '宣告一個內容為空的字串
                strProvider.Provider = "Microsoft.Jet.OLEDB.4.0"                                '指定所須連結之資料庫類型
                strProvider.DataSource = PwsSourceString                                        '指定資料庫之檔名
                ' The Jet branch mirrors the ODBC branch step for step, including closing the
                ' connection before the dialog, so edits to either branch need to be repeated in
                ' the other.
                Using myConnection As New OleDbConnection(strProvider.ConnectionString)         '連結資料庫
                    myConnection.Open()                                                             '開啟資料庫連結
                    Dim myCommand As New OleDbCommand(mys, myConnection)                            '命令(查詢)
                    myCommand.ExecuteNonQuery()                                                     '執行命令(查詢)
                    Dim myReader As OleDbDataReader = myCommand.ExecuteReader                       '資料指標
                    Dim myDataRow As DataRow
                    Do While myReader.Read()
                        myDataRow = myDataTable.NewRow()
                        Ts = Ts + 1
                        myDataRow("ItemNo") = Ts
                        myDataRow("PurchaseControlNo1") = LabPrint.NoNull(myReader.Item("PurchaseControlNo1"))
                        myDataRow("PurchaseControlDate") = LabPrint.NoNull(myReader.Item("PurchaseControlDate"))
                        myDataRow("FactoryName") = LabPrint.NoNull(myReader.Item("FactoryName"))
                        myDataRow("MaterialName") = LabPrint.NoNull(myReader.Item("MaterialName"))
                        myDataRow("Quantity") = Val(LabPrint.NoNull(myReader.Item("Quantity")))
                        myDataRow("Unit") = LabPrint.NoNull(myReader.Item("Unit"))
                        myDataRow("UnitPrice") = Val(LabPrint.NoNull(myReader.Item("UnitPrice")))
                        myDataRow("SubTotal") = Val(LabPrint.NoNull(myReader.Item("SubTotal")))
                        myDataTable.Rows.Add(myDataRow)
                    Loop
                    Dim myRReport As New P003_CrystalReport
                    Dim txt As CrystalDecisions.CrystalReports.Engine.TextObject = myRReport.ReportDefinition.ReportObjects("CompanyText")
                    txt.Text = LabPrint.CompanyName1

                    txt = myRReport.ReportDefinition.ReportObjects("FindText")
                    txt.Text = D1 + " ~ " + d2 + "廠商: " + FactoryName
                    myRReport.SetDataSource(myDataTable)
                    Me.CrystalReportViewer1.ReportSource = myRReport
                    Me.Cursor = Cursors.Default
                    myConnection.Close()
                    myConnection.Dispose()
                    Me.ShowDialog()
                End Using
            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.WaitCursor
            MsgBox(ex.Message & "/載入資料。")
            Me.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Runs SQLcmd on the SQL Server named in LabPrint.SqlServerName and fills a DataSet table
    ''' called TableName. It shows the DataSet through P001_CrystalReport modally and, once the user
    ''' closes the viewer, returns that table's DefaultView. On any exception it shows the message
    ''' in a box and returns Nothing, so callers must test the result for Nothing before using it.
    ''' </summary>
    Public Function CreateDataView(ByVal SQLcmd As String, ByVal TableName As String) As DataView
        Try
            '設定連結資料庫所需的 Connection String
            Dim strBuilder = New System.Data.SqlClient.SqlConnectionStringBuilder()
            strBuilder.DataSource = LabPrint.SqlServerName
            ' With IntegratedSecurity False, the UserID and Password set below are the credentials
            ' presented to the server, rather than the Windows account of the process.
            strBuilder.IntegratedSecurity = False
            ' Open waits up to 60 seconds for the server before throwing, and the Catch block
            ' below reports that as an ordinary message.
            strBuilder.ConnectTimeout = 60
            strBuilder.UserID = "YOUR_DB_USER"
            strBuilder.Password = "YOUR_DB_PASSWORD"

            Using Myconn As New System.Data.SqlClient.SqlConnection(strBuilder.ConnectionString)
                ' Because the connection is opened explicitly, Fill leaves it open afterwards. A
                ' DataAdapter opens and closes the connection by itself only when it finds the
                ' connection closed.
                Myconn.Open() ' 開啟資料庫連線

                ' 使用DataAdapter連結資料庫和DataSet（資料集）
                Dim myDataAdapter = New System.Data.SqlClient.SqlDataAdapter(SQLcmd, Myconn)

                ' When SQLcmd returns a result set with no rows, Fill still creates the TableName
                ' table with its columns, and the DefaultView returned at the end is simply empty.
                Dim myDataSet As New DataSet

                '把DataTable加入DataSet裡面
                myDataAdapter.Fill(myDataSet, TableName)

                Dim rpt As New P001_CrystalReport

                ' The whole DataSet is bound to the report rather than the single table. The
                ' report therefore works from the table names present in the DataSet, of which
                ' TableName is the one Fill added.
                rpt.SetDataSource(myDataSet)
                CrystalReportViewer1.ReportSource = rpt


                ' ShowDialog blocks here, so the DataView is returned only after the user closes
                ' the viewer. The connection stays open for that whole time.
                ShowDialog()

                ' The explicit Close happens only on the normal path. If an exception is thrown
                ' earlier, End Using still disposes the connection on the way to the Catch block.
                Myconn.Close() '關閉連接庫
                myDataAdapter.Dispose() '釋放對象

                '傳回一個已建立索引的資料視圖
                Return myDataSet.Tables(TableName).DefaultView
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "例外資訊")
            ' Returning Nothing after the message box is the only sign of failure the caller
            ' receives.
            Return Nothing
        End Try
    End Function

    Private Sub P001_CrystalReport1_InitReport(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
    ''' <summary>
    ''' Lists D013 delivery lines whose main PCreateDate lies between D1 and d2, optionally for one
    ''' customer. The lines are sorted by customer name and shown in P004_CrystalReport. The date
    ''' bounds and the customer name are quoted, so both comparisons are text comparisons.
    ''' </summary>
    Public Sub 列印銷貨明細表(ByVal D1 As String, ByVal d2 As String, ByVal CustomerName As String)
        Dim mys As String = ""
        Dim Ts As Integer = 0
        Dim SearchS As String
        Me.Cursor = Cursors.WaitCursor
        '建立DataTable來存放datagrid的內容
        Dim myDataTable As New DataTable("銷貨明細表")

        Dim myDataColumn As DataColumn


        ' 建立DataColumn物件
        myDataColumn = myDataTable.Columns.Add("ItemNo", Type.GetType("System.String"))
        myDataColumn.AllowDBNull = False
        myDataColumn.Unique = True

        myDataTable.Columns.Add("DeliveryNo", Type.GetType("System.String"))

        myDataTable.Columns.Add("CreateDate", Type.GetType("System.String"))

        ' The column keeps the spelling CusotmerName used by the database query. The DataTable,
        ' the SQL fragments and the report fields must all use that identical spelling for the
        ' value to reach the page.
        myDataTable.Columns.Add("CusotmerName", Type.GetType("System.String"))
        myDataTable.Columns.Add("ProductName", Type.GetType("System.String"))
        myDataTable.Columns.Add("ApplyQuantity", Type.GetType("System.Double"))

        myDataTable.Columns.Add("Unit", Type.GetType("System.String"))
        myDataTable.Columns.Add("UnitPrice", Type.GetType("System.Double"))
        myDataTable.Columns.Add("SubTotal", Type.GetType("System.Double"))
        If CustomerName <> "" Then
            SearchS = " AND ( CusotmerName ='" & SqlQuote(CustomerName) & "' )"
        Else
            SearchS = ""
        End If
        ' Main and detail rows are joined on DeliveryNo, and the main DeliveryNo is re-exported as
        ' DeliveryNo1 because the join returns two DeliveryNo columns. The customer fragment, when
        ' present, follows the join condition and begins with AND.
        mys = "Select D013_ProducesGoodsManagement_Main.DeliveryNo AS DeliveryNo1, D013_ProducesGoodsManagement_Main.*,D013_ProducesGoodsManagement_Details.* " & _
        "From D013_ProducesGoodsManagement_Main  ,D013_ProducesGoodsManagement_Details " & _
        " Where (D013_ProducesGoodsManagement_Main.PCreateDate >= '" & SqlQuote(D1) & "' ) And (D013_ProducesGoodsManagement_Main.PCreateDate <= '" & SqlQuote(d2) & "' ) And (D013_ProducesGoodsManagement_Main.DeliveryNo=D013_ProducesGoodsManagement_Details.DeliveryNo) " & _
        SearchS & "Order By D013_ProducesGoodsManagement_Main.CusotmerName"
        Try
            '1 資料庫連結字串。亦可參考其他資料庫連結字串(Connection String)範例。
            If SqlVerFlag Then
                Using MyConn As New OdbcConnection(LabPrint.PwsSourceString)
                    '建立連線
                    MyConn.Open()
                    '2 結構化查詢語句(Structured Query Language)。
                    Dim MyCommand As New OdbcCommand(mys, MyConn)                            '命令(查詢)
                    MyCommand.ExecuteNonQuery()                                                     '執行命令(查詢)
                    Dim MyReader As OdbcDataReader = MyCommand.ExecuteReader                       '資料指標
                    Dim myDataRow As DataRow
                    Do While MyReader.Read()
                        myDataRow = myDataTable.NewRow()
                        Ts = Ts + 1
                        myDataRow("ItemNo") = Ts
                        ' DeliveryNo is read through the DeliveryNo1 alias, which always names the
                        ' main table's column whatever order the two copies appear in.
                        myDataRow("DeliveryNo") = LabPrint.NoNull(MyReader.Item("DeliveryNo1"))
                        ' The table column CreateDate is filled from PCreateDate, the same field
                        ' the date filter uses. The printed date therefore lies within the
                        ' requested text range.
                        myDataRow("CreateDate") = LabPrint.NoNull(MyReader.Item("PCreateDate"))
                        myDataRow("CusotmerName") = LabPrint.NoNull(MyReader.Item("CusotmerName"))
                        myDataRow("ProductName") = LabPrint.NoNull(MyReader.Item("ProductName"))
                        myDataRow("ApplyQuantity") = Val(LabPrint.NoNull(MyReader.Item("ApplyQuantity")))
                        myDataRow("Unit") = LabPrint.NoNull(MyReader.Item("Unit"))
                        myDataRow("UnitPrice") = Val(LabPrint.NoNull(MyReader.Item("UnitPrice")))
                        myDataRow("SubTotal") = Val(LabPrint.NoNull(MyReader.Item("SubTotal")))
                        myDataTable.Rows.Add(myDataRow)
                    Loop
                    Dim myRReport As New P004_CrystalReport
                    Dim txt As CrystalDecisions.CrystalReports.Engine.TextObject = myRReport.ReportDefinition.ReportObjects("CompanyText")
                    txt.Text = LabPrint.CompanyName1

                    txt = myRReport.ReportDefinition.ReportObjects("FindText")
                    ' The header echoes D1, d2 and the customer label followed by CustomerName,
                    ' which is empty when no customer filter was given.
                    txt.Text = D1 + " ~ " + d2 + "客戶: " + CustomerName
                    myRReport.SetDataSource(myDataTable)
                    Me.CrystalReportViewer1.ReportSource = myRReport
                    Me.Cursor = Cursors.Default
                    MyConn.Close()
                    MyConn.Dispose()
                    Me.ShowDialog()
                End Using
            Else
                Dim strProvider As New System.Data.OleDb.OleDbConnectionStringBuilder    '宣告一個內容為空的字串
                strProvider.Provider = "Microsoft.Jet.OLEDB.4.0"                                '指定所須連結之資料庫類型
                strProvider.DataSource = PwsSourceString                                        '指定資料庫之檔名
                Using myConnection As New OleDbConnection(strProvider.ConnectionString)         '連結資料庫
                    myConnection.Open()                                                             '開啟資料庫連結
                    Dim myCommand As New OleDbCommand(mys, myConnection)                            '命令(查詢)
                    myCommand.ExecuteNonQuery()                                                     '執行命令(查詢)
                    Dim myReader As OleDbDataReader = myCommand.ExecuteReader                       '資料指標
                    Dim myDataRow As DataRow
                    Do While myReader.Read()
                        myDataRow = myDataTable.NewRow()
                        Ts = Ts + 1
                        myDataRow("ItemNo") = Ts
                        myDataRow("DeliveryNo") = LabPrint.NoNull(myReader.Item("DeliveryNo1"))
                        myDataRow("CreateDate") = LabPrint.NoNull(myReader.Item("PCreateDate"))
                        myDataRow("CusotmerName") = LabPrint.NoNull(myReader.Item("CusotmerName"))
                        myDataRow("ProductName") = LabPrint.NoNull(myReader.Item("ProductName"))
                        myDataRow("ApplyQuantity") = Val(LabPrint.NoNull(myReader.Item("ApplyQuantity")))
                        myDataRow("Unit") = LabPrint.NoNull(myReader.Item("Unit"))
                        myDataRow("UnitPrice") = Val(LabPrint.NoNull(myReader.Item("UnitPrice")))
                        myDataRow("SubTotal") = Val(LabPrint.NoNull(myReader.Item("SubTotal")))

                        myDataTable.Rows.Add(myDataRow)
                    Loop
                    Dim myRReport As New P004_CrystalReport
                    Dim txt As CrystalDecisions.CrystalReports.Engine.TextObject = myRReport.ReportDefinition.ReportObjects("CompanyText")
                    txt.Text = LabPrint.CompanyName1

                    txt = myRReport.ReportDefinition.ReportObjects("FindText")
                    txt.Text = D1 + " ~ " + d2 + "客戶: " + CustomerName
                    myRReport.SetDataSource(myDataTable)
                    Me.CrystalReportViewer1.ReportSource = myRReport
                    Me.Cursor = Cursors.Default
                    myConnection.Close()
                    myConnection.Dispose()
                    Me.ShowDialog()
                End Using

            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.WaitCursor
            MsgBox(ex.Message & "/載入資料。")
            Me.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Lists D006 product stock movements created between D1 and d2, ordered by detail MaterielNo,
    ''' in P005_CrystalReport. With FunctionA equal to 0 the query also applies the StockType filter
    ''' and the P1..P2 MaterielNo range. With any other value those two fragments are still built
    ''' but are left out of the SQL, so only the date range applies.
    ''' </summary>
    Public Sub 列印產品出入庫報表(ByVal D1 As String, ByVal d2 As String, ByVal StockType As String, ByVal P1 As String, ByVal P2 As String, ByVal FunctionA As Integer)
        Dim mys As String
        Dim Ts As Integer = 0
        Dim SerachCondition As String = ""
        Dim SerachCondition1 As String = ""

        '建立DataTable來存放datagrid的內容
        Me.Cursor = Cursors.WaitCursor
        Dim myDataTable As New DataTable("產品出入庫明細表")

        Dim myDataColumn As DataColumn

        ' 建立DataColumn物件
        myDataColumn = myDataTable.Columns.Add("ItemNo", Type.GetType("System.String"))
        myDataColumn.AllowDBNull = False
        myDataColumn.Unique = True

        myDataTable.Columns.Add("StockType", Type.GetType("System.String"))

        myDataTable.Columns.Add("CreateDate", Type.GetType("System.String"))

        myDataTable.Columns.Add("ProductStockNo", Type.GetType("System.String"))
        myDataTable.Columns.Add("MaterielNo", Type.GetType("System.String"))
        myDataTable.Columns.Add("Pname", Type.GetType("System.String"))
        myDataTable.Columns.Add("Amount", Type.GetType("System.Double"))

        myDataTable.Columns.Add("Unit", Type.GetType("System.String"))
        myDataTable.Columns.Add("UnitPrice", Type.GetType("System.Double"))
        myDataTable.Columns.Add("StockPlace", Type.GetType("System.String"))
        myDataTable.Columns.Add("Explain", Type.GetType("System.String"))
        ' A single bound is widened into a one-value range. P1 "M10" with an empty P2 becomes
        ' M10..M10, which matches that code exactly, and the same applies the other way round.
        ' When both are empty the range fragment stays empty.
        If P1 <> "" And P2 = "" Then
            P2 = P1
        ElseIf P2 <> "" And P1 = "" Then
            P1 = P2
        End If

        If P1 <> "" And P2 <> "" Then
            ' The range is compared as text, so "A2" sorts after "A10" and falls outside A1..A10
            ' even though 2 is below 10. Codes compare numerically only when they share a fixed
            ' width.
            SerachCondition1 = " (MaterielNo >='" & SqlQuote(P1) & "' AND MaterielNo <='" & SqlQuote(P2) & "') AND "
        End If
        If StockType <> "" Then
            ' The traditional and simplified spellings of each type select the same filter, and
            ' that filter accepts both spellings in the data, so records stored under either
            ' script are found. Any other non-empty text gives no type filter at all, and all
            ' types are listed.
            Select Case StockType
                Case "入庫", "入库"
                    SerachCondition = " ( StockType ='入庫' or StockType ='入库' ) AND "
                Case "出庫", "出库"
                    SerachCondition = " ( StockType ='出庫' or StockType ='出库' ) AND "
                Case "退貨", "退货"
                    SerachCondition = " ( StockType ='退貨' or StockType ='退货' ) AND "
                Case "報廢", "报废"
                    SerachCondition = " ( StockType ='報廢' or StockType ='报废' ) AND "
                Case Else
                    SerachCondition = ""
            End Select

        Else
            SerachCondition = ""
        End If
        ' FunctionA decides whether SerachCondition and SerachCondition1 enter the WHERE clause.
        ' Both SQL variants keep the same date range, join and ORDER BY.
        If FunctionA = 0 Then
            mys = "Select D006_ProductStock_Main.ProductStockNo as ProductStockNo1, D006_ProductStock_Main.*,D006_ProductStock_Details.*,D006_ProductStock_Details.Explain as Explain1 " & _
            "From D006_ProductStock_Main,D006_ProductStock_Details" & _
            " Where(CreateDate >= " & D1 & ") AND " & _
              "(CreateDate <= " & d2 & ") AND " & _
              SerachCondition & _
              SerachCondition1 & _
            "(D006_ProductStock_Main.ProductStockNo=D006_ProductStock_Details.ProductStockNo) Order By D006_ProductStock_Details.MaterielNo"
        Else
            ' This variant joins on ProductStockNo with only the date range, so the type and
            ' code-range arguments have no effect on the rows returned when FunctionA is not 0.
            mys = "Select D006_ProductStock_Main.ProductStockNo as ProductStockNo1,D006_ProductStock_Main.*,D006_ProductStock_Details.*,D006_ProductStock_Details.Explain as Explain1 " & _
            "From D006_ProductStock_Main,D006_ProductStock_Details" & _
            " Where(CreateDate >= " & D1 & ") AND " & _
              "(CreateDate <= " & d2 & ") AND (D006_ProductStock_Main.ProductStockNo=D006_ProductStock_Details.ProductStockNo) Order By D006_ProductStock_Details.MaterielNo"
        End If
        Try
            '1 資料庫連結字串。亦可參考其他資料庫連結字串(Connection String)範例。
            If SqlVerFlag Then
                Using MyConn As New OdbcConnection(LabPrint.PwsSourceString)
                    '建立連線
                    MyConn.Open()
                    '2 結構化查詢語句(Structured Query Language)。
                    Dim MyCommand As New OdbcCommand(mys, MyConn)                            '命令(查詢)
                    MyCommand.ExecuteNonQuery()                                                     '執行命令(查詢)
                    Dim MyReader As OdbcDataReader = MyCommand.ExecuteReader                       '資料指標
                    Dim myDataRow As DataRow
                    Do While MyReader.Read()
                        myDataRow = myDataTable.NewRow()
                        Ts = Ts + 1
                        myDataRow("ItemNo") = Ts

                        myDataRow("StockType") = LabPrint.NoNull(MyReader.Item("StockType"))
                        myDataRow("CreateDate") = LabPrint.NoNull(MyReader.Item("CreateDate"))
                        ' ProductStockNo is read through the ProductStockNo1 alias, which names
                        ' the main table's copy, because the join returns the column from both
                        ' tables.
                        myDataRow("ProductStockNo") = LabPrint.NoNull(MyReader.Item("ProductStockNo1"))


                        myDataRow("MaterielNo") = LabPrint.NoNull(MyReader.Item("MaterielNo"))
                        myDataRow("Pname") = LabPrint.NoNull(MyReader.Item("Pname"))
                        myDataRow("Amount") = Val(LabPrint.NoNull(MyReader.Item("Amount")))
                        myDataRow("Unit") = LabPrint.NoNull(MyReader.Item("Unit"))
                        myDataRow("UnitPrice") = Val(LabPrint.NoNull(MyReader.Item("UnitPrice")))
                        myDataRow("StockPlace") = LabPrint.NoNull(MyReader.Item("StockPlace"))
                        myDataRow("Explain") = LabPrint.NoNull(MyReader.Item("Explain1"))


                        myDataTable.Rows.Add(myDataRow)
                    Loop
                    Dim myRReport As New P005_CrystalReport
                    Dim txt As CrystalDecisions.CrystalReports.Engine.TextObject = myRReport.ReportDefinition.ReportObjects("CompanyText")
                    txt.Text = LabPrint.CompanyName1

                    txt = myRReport.ReportDefinition.ReportObjects("FindText")
                    ' The header shows the StockType argument as it was passed. That includes the
                    ' cases where the SQL did not use it, because FunctionA was not 0 or the value
                    ' matched no Case.
                    txt.Text = D1 + " ~ " + d2 + "  類別: " + StockType
                    myRReport.SetDataSource(myDataTable)
                    Me.CrystalReportViewer1.ReportSource = myRReport
                    Me.Cursor = Cursors.Default
                    MyConn.Close()
                    MyConn.Dispose()
                    Me.ShowDialog()
                End Using
            Else
                Dim strProvider As New System.Data.OleDb.OleDbConnectionStringBuilder    '宣告一個內容為空的字串
                strProvider.Provider = "Microsoft.Jet.OLEDB.4.0"                                '指定所須連結之資料庫類型
                strProvider.DataSource = PwsSourceString                                        '指定資料庫之檔名
                Using myConnection As New OleDbConnection(strProvider.ConnectionString)         '連結資料庫
                    myConnection.Open()                                                             '開啟資料庫連結
                    Dim myCommand As New OleDbCommand(mys, myConnection)                            '命令(查詢)
                    myCommand.ExecuteNonQuery()                                                     '執行命令(查詢)
                    Dim myReader As OleDbDataReader = myCommand.ExecuteReader                       '資料指標
                    Dim myDataRow As DataRow
                    Do While myReader.Read()
                        myDataRow = myDataTable.NewRow()
                        Ts = Ts + 1
                        myDataRow("ItemNo") = Ts
                        myDataRow("StockType") = LabPrint.NoNull(myReader.Item("StockType"))
                        myDataRow("CreateDate") = LabPrint.NoNull(myReader.Item("CreateDate"))
                        myDataRow("ProductStockNo") = LabPrint.NoNull(myReader.Item("ProductStockNo1"))

                        myDataRow("MaterielNo") = LabPrint.NoNull(myReader.Item("MaterielNo"))
                        myDataRow("Pname") = LabPrint.NoNull(myReader.Item("Pname"))
                        myDataRow("Amount") = Val(LabPrint.NoNull(myReader.Item("Amount")))
                        myDataRow("Unit") = LabPrint.NoNull(myReader.Item("Unit"))
                        myDataRow("UnitPrice") = Val(LabPrint.NoNull(myReader.Item("UnitPrice")))
                        myDataRow("StockPlace") = LabPrint.NoNull(myReader.Item("StockPlace"))
                        myDataRow("Explain") = LabPrint.NoNull(myReader.Item("Explain1"))

                        myDataTable.Rows.Add(myDataRow)

                    Loop
                    Dim myRReport As New P005_CrystalReport
                    Dim txt As CrystalDecisions.CrystalReports.Engine.TextObject = myRReport.ReportDefinition.ReportObjects("CompanyText")
                    txt.Text = LabPrint.CompanyName1

                    txt = myRReport.ReportDefinition.ReportObjects("FindText")
                    txt.Text = D1 + " ~ " + d2 + "  類別: " + StockType
                    myRReport.SetDataSource(myDataTable)
                    Me.CrystalReportViewer1.ReportSource = myRReport
                    Me.Cursor = Cursors.Default
                    myConnection.Close()
                    myConnection.Dispose()
                    Me.ShowDialog()
                End Using

            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MsgBox(ex.Message & "/載入資料。")
            Me.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Lists D005_ProductManager rows with their StockSurplusQuantity in P006_CrystalReport. With
    ''' FunctionA 0 the routine ignores CustomerName, the product range and IncZo, and lists only
    ''' quantities above zero. Any other value applies the optional customer and ProductNo range
    ''' filters and lets IncZo decide whether zero and negative quantities are included. SortString
    ''' picks the ORDER BY in both cases.
    ''' </summary>
    Public Sub 列印產品庫存餘額表(ByVal CustomerName As String, ByVal PNo1 As String, ByVal PNo2 As String, ByVal SortString As String, ByVal IncZo As Boolean, ByVal FunctionA As Integer)
        Dim mys As String
        Dim SerachCondition2 As String = ""
        Dim SerachCondition1 As String = ""
        Dim SortCondition As String = ""
        Dim SerachCondition3 As String = ""
        '建立DataTable來存放datagrid的內容

        Me.Cursor = Cursors.WaitCursor
        Dim myDataTable As New DataTable("產品出入庫明細表")

        Dim myDataColumn As DataColumn

        ' 建立DataColumn物件
        myDataColumn = myDataTable.Columns.Add("ProductNo", Type.GetType("System.String"))
        myDataColumn.AllowDBNull = False
        myDataColumn.Unique = True

        myDataTable.Columns.Add("ProductType", Type.GetType("System.String"))
        myDataTable.Columns.Add("ProductName", Type.GetType("System.String"))
        myDataTable.Columns.Add("CustomerName", Type.GetType("System.String"))
        myDataTable.Columns.Add("MaterialCode", Type.GetType("System.String"))

        myDataTable.Columns.Add("StockSurplusQuantity", Type.GetType("System.Double"))
        myDataTable.Columns.Add("KeepsStockRack", Type.GetType("System.String"))
        ' An empty or unrecognised SortString falls back to ordering by ProductNo. Traditional and
        ' simplified spellings of each choice give the same ORDER BY.
        Select Case SortString
            Case "品號", "品号"
                SortCondition = " Order by ProductNo"
            Case "客戶料號", "客户料号"
                SortCondition = " Order by CustomerName,MaterialCode"
            Case "客戶", "客户"
                SortCondition = " Order by CustomerName,ProductName,MaterialCode"


            Case Else
                SortCondition = " Order by ProductNo"
        End Select

        ' Example with quantities 5, 0, -2 and NULL: with IncZo False only 5 is listed; with IncZo
        ' True, 5, 0 and -2 are listed. The NULL row is dropped in both cases by the IS NOT NULL
        ' test that ends the WHERE clause.
        If IncZo Then 'True Include Zero
            SerachCondition3 = ""
        Else
            SerachCondition3 = " ( StockSurplusQuantity > 0 AND StockSurplusQuantity IS NOT NULL ) AND "

        End If
        If FunctionA = 0 Then
            ' This fixed query is the FunctionA 0 case. In both connection branches below, its
            ' header text is 查詢全部客戶 instead of the filter values.
            mys = "Select D005_ProductManager.* From D005_ProductManager " & _
             " Where (StockSurplusQuantity > 0 And StockSurplusQuantity Is Not Null) " & SortCondition
        Else

            If CustomerName <> "" Then
                SerachCondition2 = "(CustomerName ='" + SqlQuote(CustomerName) + "') AND "

            Else
                SerachCondition2 = ""
            End If

            ' A lone bound is copied to the other side, so one product number selects exactly that
            ' product. The two If blocks cannot both fire, because the first one leaves both
            ' bounds non-empty.
            If PNo1 <> "" And PNo2 = "" Then
                PNo2 = PNo1
            End If


            If PNo2 <> "" And PNo1 = "" Then
                PNo1 = PNo2
            End If

            If PNo1 <> "" And PNo2 <> "" Then
                SerachCondition1 = " (ProductNo >='" & SqlQuote(PNo1) & "' AND ProductNo <='" & SqlQuote(PNo2) & "') AND "
            Else
                SerachCondition1 = ""
            End If

            ' Every optional fragment ends in AND, so whichever subset is present, the clause
            ' still finishes on the IS NOT NULL test and stays well formed. With all fragments
            ' empty it reads Where (StockSurplusQuantity Is Not Null).
            mys = "Select D005_ProductManager.* From D005_ProductManager " & _
            " Where " & SerachCondition2 & _
              SerachCondition1 & _
              SerachCondition3 & _
            " (StockSurplusQuantity Is Not Null) " & _
            SortCondition

        End If
        Try
            '1 資料庫連結字串。亦可參考其他資料庫連結字串(Connection String)範例。
            If SqlVerFlag Then
                Using MyConn As New OdbcConnection(LabPrint.PwsSourceString)
                    '建立連線
                    MyConn.Open()
                    '2 結構化查詢語句(Structured Query Language)。
                    Dim MyCommand As New OdbcCommand(mys, MyConn)                            '命令(查詢)
                    MyCommand.ExecuteNonQuery()                                                     '執行命令(查詢)
                    Dim MyReader As OdbcDataReader = MyCommand.ExecuteReader                       '資料指標
                    Dim myDataRow As DataRow
                    Do While MyReader.Read()
                        myDataRow = myDataTable.NewRow()
                        ' No counter is used in this routine; ProductNo from the row is the key
                        ' column, and the report lists rows in the order chosen by SortCondition.
                        myDataRow("ProductNo") = LabPrint.NoNull(MyReader.Item("ProductNo"))
                        myDataRow("ProductType") = LabPrint.NoNull(MyReader.Item("ProductType"))
                        myDataRow("ProductName") = LabPrint.NoNull(MyReader.Item("ProductName"))
                        myDataRow("MaterialCode") = LabPrint.NoNull(MyReader.Item("MaterialCode"))
                        myDataRow("CustomerName") = LabPrint.NoNull(MyReader.Item("CustomerName"))
                        myDataRow("StockSurplusQuantity") = Val(LabPrint.NoNull(MyReader.Item("StockSurplusQuantity")))
                        myDataRow("KeepsStockRack") = LabPrint.NoNull(MyReader.Item("KeepsStockRack"))

                        myDataTable.Rows.Add(myDataRow)
                    Loop
                    Dim myRReport As New P006_CrystalReport
                    Dim txt As CrystalDecisions.CrystalReports.Engine.TextObject = myRReport.ReportDefinition.ReportObjects("CompanyText")
                    txt.Text = LabPrint.CompanyName1

                    txt = myRReport.ReportDefinition.ReportObjects("FindText")
                    ' The header depends on FunctionA in the same way the SQL does: a fixed text
                    ' for the 0 case, otherwise the customer and the product range after widening.
                    If FunctionA = 0 Then
                        txt.Text = "查詢全部客戶"
                    Else
                        txt.Text = "客戶: " + CustomerName + " 品號: " + PNo1 + " ~ " + PNo2
                    End If
                    myRReport.SetDataSource(myDataTable)
                    Me.CrystalReportViewer1.ReportSource = myRReport
                    Me.Cursor = Cursors.Default
                    MyConn.Close()
                    MyConn.Dispose()
                    Me.ShowDialog()
                End Using
            Else
                Dim strProvider As New System.Data.OleDb.OleDbConnectionStringBuilder    '宣告一個內容為空的字串
                strProvider.Provider = "Microsoft.Jet.OLEDB.4.0"                                '指定所須連結之資料庫類型
                strProvider.DataSource = PwsSourceString                                        '指定資料庫之檔名
                Using myConnection As New OleDbConnection(strProvider.ConnectionString)         '連結資料庫
                    myConnection.Open()                                                             '開啟資料庫連結
                    Dim myCommand As New OleDbCommand(mys, myConnection)                            '命令(查詢)
                    myCommand.ExecuteNonQuery()                                                     '執行命令(查詢)
                    Dim myReader As OleDbDataReader = myCommand.ExecuteReader                       '資料指標
                    Dim myDataRow As DataRow
                    Do While myReader.Read()
                        myDataRow = myDataTable.NewRow()
                        myDataRow("ProductNo") = LabPrint.NoNull(myReader.Item("ProductNo"))
                        myDataRow("ProductType") = LabPrint.NoNull(myReader.Item("ProductType"))
                        myDataRow("ProductName") = LabPrint.NoNull(myReader.Item("ProductName"))
                        myDataRow("MaterialCode") = LabPrint.NoNull(myReader.Item("MaterialCode"))
                        myDataRow("CustomerName") = LabPrint.NoNull(myReader.Item("CustomerName"))
                        myDataRow("StockSurplusQuantity") = Val(LabPrint.NoNull(myReader.Item("StockSurplusQuantity")))
                        myDataRow("KeepsStockRack") = LabPrint.NoNull(myReader.Item("KeepsStockRack"))

                        myDataTable.Rows.Add(myDataRow)

                    Loop
                    Dim myRReport As New P006_CrystalReport
                    Dim txt As CrystalDecisions.CrystalReports.Engine.TextObject = myRReport.ReportDefinition.ReportObjects("CompanyText")
                    txt.Text = LabPrint.CompanyName1

                    txt = myRReport.ReportDefinition.ReportObjects("FindText")
                    If FunctionA = 0 Then
                        txt.Text = "查詢全部客戶"
                    Else
                        txt.Text = "客戶: " + CustomerName + " 品號: " + PNo1 + " ~ " + PNo2
                    End If
                    myRReport.SetDataSource(myDataTable)
                    Me.CrystalReportViewer1.ReportSource = myRReport
                    Me.Cursor = Cursors.Default
                    myConnection.Close()
                    myConnection.Dispose()
                    Me.ShowDialog()
                End Using

            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MsgBox(ex.Message & "/載入資料。")
            Me.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Prints one delivery document for number MYID with P013_CrystalReport. It copies the joined
    ''' D013 main and detail lines into the table, then fills extra header objects from
    ''' LabPrint.取得送貨資訊 when that returns True. It also fills the customer title from
    ''' LabPrint.取得客戶全銜 and writes the company address, telephone and fax. In the OLE DB branch, and
    ''' on any exception, the application is told to exit after the dialog or message.
    ''' </summary>
    Public Sub 列印標準送貨單(ByVal MYID As String)

        Dim mys As String
        ' These locals collect values from the rows and are handed to the LabPrint lookups after
        ' the loop. They start as empty strings, so a delivery number with no rows passes empty
        ' values to those lookups.
        Dim CusotmerName As String = ""
        Dim Ts As Integer = 0
        Dim SerachCondition As String
        Dim Add1 As String = ""
        Dim Add2 As String = ""
        Dim Connection As String = ""
        Dim TelFax As String = ""
        Dim PName As String = ""

        '建立DataTable來存放datagrid的內容
        Me.Cursor = Cursors.WaitCursor

        Dim myDataTable As New DataTable("銷貨明細表")

        Dim myDataColumn As DataColumn

        ' 建立DataColumn物件      
        myDataColumn = myDataTable.Columns.Add("Ts", Type.GetType("System.String"))
        myDataColumn.AllowDBNull = False
        myDataColumn.Unique = True

        myDataTable.Columns.Add("ItemNo", Type.GetType("System.String"))


        myDataTable.Columns.Add("DeliveryNo", Type.GetType("System.String"))

        myDataTable.Columns.Add("CreateDate", Type.GetType("System.String"))

        myDataTable.Columns.Add("CusotmerName", Type.GetType("System.String"))
        myDataTable.Columns.Add("ProductName", Type.GetType("System.String"))
        myDataTable.Columns.Add("ApplyQuantity", Type.GetType("System.Double"))

        myDataTable.Columns.Add("Unit", Type.GetType("System.String"))
        myDataTable.Columns.Add("UnitPrice", Type.GetType("System.Double"))
        myDataTable.Columns.Add("SubTotal", Type.GetType("System.Double"))



        ' MYID is quoted and matched exactly against the main DeliveryNo. An unknown number yields
        ' no rows and a report whose detail section is empty.
        SerachCondition = " AND " & "D013_ProducesGoodsManagement_Main.DeliveryNo " & "='" & SqlQuote(MYID) & "' "

        ' Rows are ordered by customer name and then ItemNo, and the join condition comes first,
        ' followed by the DeliveryNo fragment that begins with AND.
        mys = "Select D013_ProducesGoodsManagement_Main.DeliveryNo AS DeliveryNo1, D013_ProducesGoodsManagement_Main.*,D013_ProducesGoodsManagement_Details.* " & _
        "From D013_ProducesGoodsManagement_Main  ,D013_ProducesGoodsManagement_Details " & _
        " Where (D013_ProducesGoodsManagement_Main.DeliveryNo=D013_ProducesGoodsManagement_Details.DeliveryNo) " & _
        SerachCondition & "Order By D013_ProducesGoodsManagement_Main.CusotmerName,ItemNo"

        Try
            '1 資料庫連結字串。亦可參考其他資料庫連結字串(Connection String)範例。
            If SqlVerFlag Then
                Using MyConn As New OdbcConnection(LabPrint.PwsSourceString)
                    '建立連線
                    MyConn.Open()
                    '2 結構化查詢語句(Structured Query Language)。
                    Dim MyCommand As New OdbcCommand(mys, MyConn)                            '命令(查詢)
                    MyCommand.ExecuteNonQuery()                                                     '執行命令(查詢)
                    Dim MyReader As OdbcDataReader = MyCommand.ExecuteReader                       '資料指標
                    Dim myDataRow As DataRow
                    Do While MyReader.Read()

                        ' Add1 and CusotmerName are overwritten on every row read. After the loop
                        ' they hold the values of the last row, and those are what the lookups
                        ' below receive.
                        Add1 = LabPrint.NoNull(MyReader.Item("DeliveryPlace"))
                        CusotmerName = LabPrint.NoNull(MyReader.Item("CusotmerName"))

                        myDataRow = myDataTable.NewRow()
                        Ts = Ts + 1
                        ' The column was added as Ts but is addressed here as ts. DataRow lookups
                        ' by name ignore case when only one column fits, so both names refer to
                        ' the same column.
                        myDataRow("ts") = Ts
                        ' In this branch ItemNo takes the line number stored with the detail row,
                        ' so the printed numbers follow the database values.
                        myDataRow("ItemNo") = LabPrint.NoNull(MyReader.Item("ItemNo"))
                        myDataRow("DeliveryNo") = LabPrint.NoNull(MyReader.Item("DeliveryNo1"))
                        myDataRow("CreateDate") = LabPrint.NoNull(MyReader.Item("PCreateDate"))

                        myDataRow("CusotmerName") = LabPrint.NoNull(MyReader.Item("CusotmerName"))

                        myDataRow("ProductName") = LabPrint.NoNull(MyReader.Item("ProductName"))
                        myDataRow("ApplyQuantity") = Val(LabPrint.NoNull(MyReader.Item("ApplyQuantity")))
                        myDataRow("Unit") = LabPrint.NoNull(MyReader.Item("Unit"))
                        myDataRow("UnitPrice") = Val(LabPrint.NoNull(MyReader.Item("UnitPrice")))
                        myDataRow("SubTotal") = Val(LabPrint.NoNull(MyReader.Item("SubTotal")))

                        myDataTable.Rows.Add(myDataRow)
                    Loop
                    Dim myRReport As New P013_CrystalReport
                    Dim txt As CrystalDecisions.CrystalReports.Engine.TextObject = myRReport.ReportDefinition.ReportObjects("CompanyText")
                    txt.Text = LabPrint.CompanyName1

                    ' CusotmerName and Add1 from the last row are passed together with PName,
                    ' Add2, Connection and TelFax. Only when the call returns True are those four
                    ' values written to Text1, Text2, Text4 and Text5. When it returns False,
                    ' those objects keep the text from the report design.
                    If LabPrint.取得送貨資訊(CusotmerName, Add1, PName, Add2, Connection, TelFax) Then
                        txt = myRReport.ReportDefinition.ReportObjects("Text1")
                        txt.Text = PName
                        txt = myRReport.ReportDefinition.ReportObjects("Text2")
                        txt.Text = Add2
                        txt = myRReport.ReportDefinition.ReportObjects("Text4")
                        txt.Text = Connection
                        txt = myRReport.ReportDefinition.ReportObjects("Text5")
                        txt.Text = TelFax
                    End If


                    txt = myRReport.ReportDefinition.ReportObjects("CustomerFullName")
                    ' The full customer title is looked up from the last row's CusotmerName. With
                    ' no rows it is looked up with an empty string.
                    txt.Text = LabPrint.取得客戶全銜(CusotmerName)
                    txt = myRReport.ReportDefinition.ReportObjects("AdressLab")
                    txt.Text = CompanyAddres
                    txt = myRReport.ReportDefinition.ReportObjects("TelLab")
                    txt.Text = "Tel:" & CompanyTel
                    txt = myRReport.ReportDefinition.ReportObjects("FaxLab")
                    txt.Text = "Fax: " & CompanyFax

                    myRReport.SetDataSource(myDataTable)

                    Me.CrystalReportViewer1.ReportSource = myRReport
                    Me.Cursor = Cursors.Default
                    MyConn.Close()
                    MyConn.Dispose()
                    Me.ShowDialog()
                End Using
            Else
                Dim strProvider As New System.Data.OleDb.OleDbConnectionStringBuilder    '宣告一個內容為空的字串
                strProvider.Provider = "Microsoft.Jet.OLEDB.4.0"                                '指定所須連結之資料庫類型
                strProvider.DataSource = PwsSourceString                                        '指定資料庫之檔名
                Using myConnection As New OleDbConnection(strProvider.ConnectionString)         '連結資料庫
                    myConnection.Open()                                                             '開啟資料庫連結
                    Dim myCommand As New OleDbCommand(mys, myConnection)                            '命令(查詢)
                    myCommand.ExecuteNonQuery()                                                     '執行命令(查詢)
                    Dim myReader As OleDbDataReader = myCommand.ExecuteReader                       '資料指標

                    Dim myDataRow As DataRow
                    Do While myReader.Read()
                        Add1 = LabPrint.NoNull(myReader.Item("DeliveryPlace"))
                        CusotmerName = LabPrint.NoNull(myReader.Item("CusotmerName"))

                        myDataRow = myDataTable.NewRow()
                        Ts = Ts + 1
                        myDataRow("ts") = Ts
                        ' ItemNo here is set to the same counter as ts, so the printed line
                        ' numbers run 1..n in the order the query returns rows.
                        myDataRow("ItemNo") = Ts
                        myDataRow("DeliveryNo") = LabPrint.NoNull(myReader.Item("DeliveryNo1"))
                        myDataRow("CreateDate") = LabPrint.NoNull(myReader.Item("PCreateDate"))

                        myDataRow("CusotmerName") = LabPrint.NoNull(myReader.Item("CusotmerName"))

                        myDataRow("ProductName") = LabPrint.NoNull(myReader.Item("ProductName"))
                        myDataRow("ApplyQuantity") = Val(LabPrint.NoNull(myReader.Item("ApplyQuantity")))
                        myDataRow("Unit") = LabPrint.NoNull(myReader.Item("Unit"))
                        myDataRow("UnitPrice") = Val(LabPrint.NoNull(myReader.Item("UnitPrice")))
                        myDataRow("SubTotal") = Val(LabPrint.NoNull(myReader.Item("SubTotal")))

                        myDataTable.Rows.Add(myDataRow)

                    Loop

                    Dim myRReport As New P013_CrystalReport
                    Dim txt As CrystalDecisions.CrystalReports.Engine.TextObject = myRReport.ReportDefinition.ReportObjects("CompanyText")
                    txt.Text = LabPrint.CompanyName1

                    If LabPrint.取得送貨資訊(CusotmerName, Add1, PName, Add2, Connection, TelFax) Then
                        txt = myRReport.ReportDefinition.ReportObjects("Text1")
                        txt.Text = PName
                        txt = myRReport.ReportDefinition.ReportObjects("Text2")
                        txt.Text = Add2
                        txt = myRReport.ReportDefinition.ReportObjects("Text4")
                        txt.Text = Connection
                        txt = myRReport.ReportDefinition.ReportObjects("Text5")
                        txt.Text = TelFax
                    End If
                    txt = myRReport.ReportDefinition.ReportObjects("CustomerFullName")
                    txt.Text = LabPrint.取得客戶全銜(CusotmerName)
                    txt = myRReport.ReportDefinition.ReportObjects("AdressLab")
                    txt.Text = CompanyAddres
                    txt = myRReport.ReportDefinition.ReportObjects("TelLab")
                    txt.Text = "Tel:" & CompanyTel
                    txt = myRReport.ReportDefinition.ReportObjects("FaxLab")
                    txt.Text = "Fax: " & CompanyFax
                    myRReport.SetDataSource(myDataTable)
                    Me.CrystalReportViewer1.ReportSource = myRReport
                    Me.Cursor = Cursors.Default
                    myConnection.Close()
                    myConnection.Dispose()
                    Me.ShowDialog()

                    ' After the modal viewer closes, Application.Exit asks every message loop of
                    ' the application to end, so printing a delivery through this branch is
                    ' followed by shutdown.
                    System.Windows.Forms.Application.Exit()

                End Using

            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.WaitCursor
            MsgBox(ex.Message & "/載入資料。")
            ' After the message, this routine also asks the application to exit and then closes
            ' the form, so a failure here ends the program's message loops.
            System.Windows.Forms.Application.Exit()
            Me.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Material counterpart of 列印產品出入庫報表. It reads D008 material stock movements created between D1
    ''' and d2 and orders them by detail MaterialNo. It applies the StockType filter and the P1..P2
    ''' MaterialNo range only when FunctionA is 0, and shows the rows in P007_CrystalReport.
    ''' </summary>
    Public Sub 列印物料出入庫報表(ByVal D1 As String, ByVal d2 As String, ByVal StockType As String, ByVal P1 As String, ByVal P2 As String, ByVal FunctionA As Integer)
        Dim mys As String
        Dim Ts As Integer = 0
        Dim SerachCondition As String = ""
        Dim SerachCondition1 As String = ""
        Me.Cursor = Cursors.WaitCursor
        '建立DataTable來存放datagrid的內容
        Dim myDataTable As New DataTable("物料出入庫明細表")

        Dim myDataColumn As DataColumn

        ' 建立DataColumn物件
        myDataColumn = myDataTable.Columns.Add("ItemTs", Type.GetType("System.String"))
        myDataColumn.AllowDBNull = False
        myDataColumn.Unique = True

        myDataTable.Columns.Add("MaterialStockNo", Type.GetType("System.String"))
        myDataTable.Columns.Add("StockType", Type.GetType("System.String"))

        myDataTable.Columns.Add("CreateDate", Type.GetType("System.String"))

        myDataTable.Columns.Add("MaterialNo", Type.GetType("System.String"))
        myDataTable.Columns.Add("MaterialName", Type.GetType("System.String"))
        myDataTable.Columns.Add("Quantity", Type.GetType("System.Double"))

        myDataTable.Columns.Add("Unit", Type.GetType("System.String"))
        myDataTable.Columns.Add("UnitPrice", Type.GetType("System.Double"))
        myDataTable.Columns.Add("StockPlace", Type.GetType("System.String"))
        ' The column is named Explain1, the same as the SQL alias for the detail Explain. The
        ' reader value is stored under the name it is read by.
        myDataTable.Columns.Add("Explain1", Type.GetType("System.String"))
        If P1 <> "" And P2 = "" Then
            P2 = P1
        ElseIf P2 <> "" And P1 = "" Then
            P1 = P2
        End If

        If P1 <> "" And P2 <> "" Then
            SerachCondition1 = " (MaterialNo >='" & SqlQuote(P1) & "' AND MaterialNo <='" & SqlQuote(P2) & "') AND "
        End If
        If StockType <> "" Then
            Select Case StockType
                Case "入庫", "入库"
                    SerachCondition = " ( StockType ='入庫' or StockType ='入库' ) AND "
                Case "出庫", "出库"
                    SerachCondition = " ( StockType ='出庫' or StockType ='出库' ) AND "
                Case "退貨", "退货"
                    SerachCondition = " ( StockType ='退貨' or StockType ='退货' ) AND "
                Case "報廢", "报废"
                    SerachCondition = " ( StockType ='報廢' or StockType ='报废' ) AND "
                Case Else
                    SerachCondition = ""
            End Select

        Else
            SerachCondition = ""
        End If

        ' With FunctionA 0 the type and MaterialNo range fragments sit between the date range and
        ' the join condition. Each of them ends in AND and may be empty.
        If FunctionA = 0 Then
            mys = "Select D008_MaterialStock_Main.MaterialStockNo as MaterialStockNo1,D008_MaterialStock_Main.*,D008_MaterialStock_Details.*,D008_MaterialStock_Details.Explain as Explain1 " & _
            "From D008_MaterialStock_Main,D008_MaterialStock_Details" & _
            " Where(CreateDate >= " & D1 & ") AND " & _
              "(CreateDate <= " & d2 & ") AND " & _
              SerachCondition & _
              SerachCondition1 & _
            "(D008_MaterialStock_Main.MaterialStockNo=D008_MaterialStock_Details.MaterialStockNo) Order By D008_MaterialStock_Details.MaterialNo"
        Else
            mys = "Select D008_MaterialStock_Main.MaterialStockNo as MaterialStockNo1,D008_MaterialStock_Main.*,D008_MaterialStock_Details.*,D008_MaterialStock_Details.Explain as Explain1 " & _
            "From D008_MaterialStock_Main,D008_MaterialStock_Details" & _
            " Where(CreateDate >= " & D1 & ") AND " & _
              "(CreateDate <= " & d2 & ") AND (D008_MaterialStock_Main.MaterialStockNo=D008_MaterialStock_Details.MaterialStockNo) Order By D008_MaterialStock_Details.MaterialNo"
        End If
        Try
            '1 資料庫連結字串。亦可參考其他資料庫連結字串(Connection String)範例。
            If SqlVerFlag Then
                Using MyConn As New OdbcConnection(LabPrint.PwsSourceString)
                    '建立連線
                    MyConn.Open()
                    '2 結構化查詢語句(Structured Query Language)。
                    Dim MyCommand As New OdbcCommand(mys, MyConn)                            '命令(查詢)
                    MyCommand.ExecuteNonQuery()                                                     '執行命令(查詢)
                    Dim MyReader As OdbcDataReader = MyCommand.ExecuteReader                       '資料指標
                    Dim myDataRow As DataRow
                    Do While MyReader.Read()
                        myDataRow = myDataTable.NewRow()
                        Ts = Ts + 1
                        myDataRow("ItemTs") = Ts
                        myDataRow("StockType") = LabPrint.NoNull(MyReader.Item("StockType"))
                        myDataRow("CreateDate") = LabPrint.NoNull(MyReader.Item("CreateDate"))
                        myDataRow("MaterialStockNo") = LabPrint.NoNull(MyReader.Item("MaterialStockNo1"))


                        myDataRow("MaterialNo") = LabPrint.NoNull(MyReader.Item("MaterialNo"))
                        myDataRow("MaterialName") = LabPrint.NoNull(MyReader.Item("MaterialName"))
                        myDataRow("Quantity") = Val(LabPrint.NoNull(MyReader.Item("Quantity")))
                        myDataRow("Unit") = LabPrint.NoNull(MyReader.Item("Unit"))
                        myDataRow("UnitPrice") = Val(LabPrint.NoNull(MyReader.Item("UnitPrice")))
                        myDataRow("StockPlace") = LabPrint.NoNull(MyReader.Item("StockPlace"))
                        myDataRow("Explain1") = LabPrint.NoNull(MyReader.Item("Explain1"))


                        myDataTable.Rows.Add(myDataRow)
                    Loop
                    Dim myRReport As New P007_CrystalReport
                    Dim txt As CrystalDecisions.CrystalReports.Engine.TextObject = myRReport.ReportDefinition.ReportObjects("CompanyText")
                    txt.Text = LabPrint.CompanyName1

                    txt = myRReport.ReportDefinition.ReportObjects("FindText")
                    txt.Text = D1 + " ~ " + d2 + "  類別: " + StockType
                    myRReport.SetDataSource(myDataTable)
                    Me.CrystalReportViewer1.ReportSource = myRReport
                    Me.Cursor = Cursors.Default
                    MyConn.Close()
                    MyConn.Dispose()
                    Me.ShowDialog()
                End Using
            Else
                Dim strProvider As New System.Data.OleDb.OleDbConnectionStringBuilder    '宣告一個內容為空的字串
                strProvider.Provider = "Microsoft.Jet.OLEDB.4.0"                                '指定所須連結之資料庫類型
                strProvider.DataSource = PwsSourceString                                        '指定資料庫之檔名
                Using myConnection As New OleDbConnection(strProvider.ConnectionString)         '連結資料庫
                    myConnection.Open()                                                             '開啟資料庫連結
                    Dim myCommand As New OleDbCommand(mys, myConnection)                            '命令(查詢)
                    myCommand.ExecuteNonQuery()                                                     '執行命令(查詢)
                    Dim myReader As OleDbDataReader = myCommand.ExecuteReader                       '資料指標
                    Dim myDataRow As DataRow
                    Do While myReader.Read()
                        myDataRow = myDataTable.NewRow()
                        Ts = Ts + 1
                        myDataRow("ItemTs") = Ts
                        myDataRow("StockType") = LabPrint.NoNull(myReader.Item("StockType"))
                        myDataRow("CreateDate") = LabPrint.NoNull(myReader.Item("CreateDate"))
                        myDataRow("MaterialStockNo") = LabPrint.NoNull(myReader.Item("MaterialStockNo1"))
                        myDataRow("MaterialNo") = LabPrint.NoNull(myReader.Item("MaterialNo"))
                        myDataRow("MaterialName") = LabPrint.NoNull(myReader.Item("MaterialName"))
                        myDataRow("Quantity") = Val(LabPrint.NoNull(myReader.Item("Quantity")))
                        myDataRow("Unit") = LabPrint.NoNull(myReader.Item("Unit"))
                        myDataRow("UnitPrice") = Val(LabPrint.NoNull(myReader.Item("UnitPrice")))
                        myDataRow("StockPlace") = LabPrint.NoNull(myReader.Item("StockPlace"))
                        myDataRow("Explain1") = LabPrint.NoNull(myReader.Item("Explain1"))

                        myDataTable.Rows.Add(myDataRow)

                    Loop
                    Dim myRReport As New P007_CrystalReport
                    Dim txt As CrystalDecisions.CrystalReports.Engine.TextObject = myRReport.ReportDefinition.ReportObjects("CompanyText")
                    txt.Text = LabPrint.CompanyName1

                    txt = myRReport.ReportDefinition.ReportObjects("FindText")
                    txt.Text = D1 + " ~ " + d2 + "  類別: " + StockType
                    myRReport.SetDataSource(myDataTable)
                    Me.CrystalReportViewer1.ReportSource = myRReport
                    Me.Cursor = Cursors.Default
                    myConnection.Close()
                    myConnection.Dispose()
                    Me.ShowDialog()

                End Using

            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MsgBox(ex.Message & "/載入資料。")
            Me.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Lists D007_MaterialManagement rows with MaterialRemainingSum in P008_CrystalReport. With
    ''' FunctionA 0 it ignores CustomerName, the code range and IncZo, and lists every non-zero
    ''' remainder. Any other value applies the optional CustomerName and MaterialNo range filters
    ''' and lets IncZo decide whether non-positive remainders are included.
    ''' </summary>
    Public Sub 列印物料庫存餘額表(ByVal CustomerName As String, ByVal PNo1 As String, ByVal PNo2 As String, ByVal SortString As String, ByVal IncZo As Boolean, ByVal FunctionA As Integer)
        Dim mys As String
        Dim SerachCondition As String = ""
        Dim SerachCondition1 As String = ""
        Dim SerachCondition3 As String = ""
        Dim SortCondition As String = ""

        '建立DataTable來存放datagrid的內容
        Me.Cursor = Cursors.WaitCursor
        Dim myDataTable As New DataTable("物料庫存餘額表")

        Dim myDataColumn As DataColumn

        ' 建立DataColumn物件
        myDataColumn = myDataTable.Columns.Add("MaterialNo", Type.GetType("System.String"))
        myDataColumn.AllowDBNull = False
        myDataColumn.Unique = True

        myDataTable.Columns.Add("MaterialType", Type.GetType("System.String"))
        myDataTable.Columns.Add("MaterialName", Type.GetType("System.String"))

        myDataTable.Columns.Add("MaterialRemainingSum", Type.GetType("System.Double"))

        myDataTable.Columns.Add("Unit", Type.GetType("System.String"))
        myDataTable.Columns.Add("StockPlace", Type.GetType("System.String"))
        myDataTable.Columns.Add("Explain", Type.GetType("System.String"))
        Select Case SortString
            Case "物料代號", "物料代号"
                SortCondition = " Order by MaterialNo"
            Case "物料名稱", "物料名称"
                ' Sorting by name orders on a column called CMaterialName, with MaterialNo as
                ' tie-breaker. That column must exist in D007_MaterialManagement for this choice
                ' to run, even though the table below copies MaterialName.
                SortCondition = " Order by CMaterialName,MaterialNo"
            Case Else
                SortCondition = " Order by MaterialNo"
        End Select
        If IncZo Then 'True Include Zero
            SerachCondition3 = ""
        Else
            SerachCondition3 = " ( MaterialRemainingSum > 0 AND MaterialRemainingSum IS NOT NULL ) AND "

        End If


        If FunctionA = 0 Then
            ' This fixed query tests <> 0, so negative remainders are listed too. Remainders 3, 0
            ' and -1 give 3 and -1.
            mys = "Select D007_MaterialManagement.* From D007_MaterialManagement " & _
             " Where (MaterialRemainingSum <> 0 And MaterialRemainingSum Is Not Null) " & SortCondition
        Else
            If CustomerName <> "" Then
                SerachCondition = "(CustomerName ='" + SqlQuote(CustomerName) + "') AND "

            Else
                SerachCondition = ""
            End If

            If PNo1 <> "" And PNo2 = "" Then
                PNo2 = PNo1
            End If


            If PNo2 <> "" And PNo1 = "" Then
                PNo1 = PNo2
            End If

            ' As in the product routine, a lone bound has already been copied to the other side at
            ' this point. One code therefore selects exactly that material, compared as text.
            If PNo1 <> "" And PNo2 <> "" Then
                SerachCondition1 = " (MaterialNo >='" & SqlQuote(PNo1) & "' AND MaterialNo <='" & SqlQuote(PNo2) & "') AND "
            Else
                SerachCondition1 = ""
            End If

            ' Each fragment ends in AND and the clause finishes with the IS NOT NULL test. With
            ' IncZo True, zero and negative remainders stay in the list; with IncZo False, only
            ' positive ones do.
            mys = "Select D007_MaterialManagement.* From D007_MaterialManagement " & _
          " Where " & SerachCondition & _
            SerachCondition1 & _
            SerachCondition3 & _
          " (MaterialRemainingSum Is Not Null) " & SortCondition
        End If
        Try
            '1 資料庫連結字串。亦可參考其他資料庫連結字串(Connection String)範例。
            If SqlVerFlag Then
                Using MyConn As New OdbcConnection(LabPrint.PwsSourceString)
                    '建立連線
                    MyConn.Open()
                    '2 結構化查詢語句(Structured Query Language)。
                    Dim MyCommand As New OdbcCommand(mys, MyConn)                            '命令(查詢)
                    MyCommand.ExecuteNonQuery()                                                     '執行命令(查詢)
                    Dim MyReader As OdbcDataReader = MyCommand.ExecuteReader                       '資料指標
                    Dim myDataRow As DataRow

                    Do While MyReader.Read()
                        myDataRow = myDataTable.NewRow()
                        myDataRow("MaterialNo") = LabPrint.NoNull(MyReader.Item("MaterialNo"))
                        myDataRow("MaterialType") = LabPrint.NoNull(MyReader.Item("MaterialType"))
                        myDataRow("MaterialName") = LabPrint.NoNull(MyReader.Item("MaterialName"))
                        ' A non-numeric stored remainder becomes 0 through Val. The number printed
                        ' can therefore differ from the filter's view of the same row, since the
                        ' filter ran on the database value.
                        myDataRow("MaterialRemainingSum") = Val(LabPrint.NoNull(MyReader.Item("MaterialRemainingSum")))
                        myDataRow("Unit") = LabPrint.NoNull(MyReader.Item("Unit"))

                        myDataRow("StockPlace") = LabPrint.NoNull(MyReader.Item("StockPlace"))
                        myDataRow("Explain") = LabPrint.NoNull(MyReader.Item("Explain"))

                        myDataTable.Rows.Add(myDataRow)
                    Loop
                    Dim myRReport As New P008_CrystalReport
                    Dim txt As CrystalDecisions.CrystalReports.Engine.TextObject = myRReport.ReportDefinition.ReportObjects("CompanyText")
                    txt.Text = LabPrint.CompanyName1

                    txt = myRReport.ReportDefinition.ReportObjects("FindText")
                    If FunctionA = 0 Then
                        ' The header follows FunctionA: a fixed text for the 0 case, otherwise the
                        ' CustomerName and the widened MaterialNo range.
                        txt.Text = "查詢全部廠商"
                    Else
                        txt.Text = "廠商: " + CustomerName + " 物料代號: " + PNo1 + " ~ " + PNo2
                    End If
                    myRReport.SetDataSource(myDataTable)
                    Me.CrystalReportViewer1.ReportSource = myRReport
                    Me.Cursor = Cursors.Default
                    MyConn.Close()
                    MyConn.Dispose()
                    Me.ShowDialog()
                End Using

            Else
                Dim strProvider As New System.Data.OleDb.OleDbConnectionStringBuilder    '宣告一個內容為空的字串
                strProvider.Provider = "Microsoft.Jet.OLEDB.4.0"                                '指定所須連結之資料庫類型
                strProvider.DataSource = PwsSourceString                                        '指定資料庫之檔名
                Using myConnection As New OleDbConnection(strProvider.ConnectionString)         '連結資料庫
                    myConnection.Open()                                                             '開啟資料庫連結
                    Dim myCommand As New OleDbCommand(mys, myConnection)                            '命令(查詢)
                    myCommand.ExecuteNonQuery()                                                     '執行命令(查詢)
                    Dim myReader As OleDbDataReader = myCommand.ExecuteReader                       '資料指標
                    Dim myDataRow As DataRow
                    Do While myReader.Read()
                        myDataRow = myDataTable.NewRow()
                        myDataRow("MaterialNo") = LabPrint.NoNull(myReader.Item("MaterialNo"))
                        myDataRow("MaterialType") = LabPrint.NoNull(myReader.Item("MaterialType"))
                        myDataRow("MaterialName") = LabPrint.NoNull(myReader.Item("MaterialName"))
                        myDataRow("MaterialRemainingSum") = Val(LabPrint.NoNull(myReader.Item("MaterialRemainingSum")))
                        myDataRow("Unit") = LabPrint.NoNull(myReader.Item("Unit"))
                        myDataRow("StockPlace") = LabPrint.NoNull(myReader.Item("StockPlace"))
                        myDataRow("Explain") = LabPrint.NoNull(myReader.Item("Explain"))

                        myDataTable.Rows.Add(myDataRow)

                    Loop
                    Dim myRReport As New P008_CrystalReport
                    Dim txt As CrystalDecisions.CrystalReports.Engine.TextObject = myRReport.ReportDefinition.ReportObjects("CompanyText")
                    txt.Text = LabPrint.CompanyName1

                    txt = myRReport.ReportDefinition.ReportObjects("FindText")
                    If FunctionA = 0 Then
                        txt.Text = "查詢全部廠商"
                    Else
                        txt.Text = "廠商: " + CustomerName + " 物料代號: " + PNo1 + " ~ " + PNo2
                    End If
                    myRReport.SetDataSource(myDataTable)
                    Me.CrystalReportViewer1.ReportSource = myRReport
                    Me.Cursor = Cursors.Default
                    myConnection.Close()
                    myConnection.Dispose()
                    Me.ShowDialog()
                End Using

            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MsgBox(ex.Message & "/載入資料。")
            Me.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Builds a two-level list for D011 purchase control documents whose PayingUpMonth lies between
    ''' D1 and d2. For each main row it adds a header row with the document totals, followed by one
    ''' row per detail line. All rows go into one table with a shared running ItemNo, which is shown
    ''' in P009_CrystalReport.
    ''' </summary>
    Public Sub 列印應付明細表(ByVal D1 As String, ByVal d2 As String, ByVal FactoryName As String)
        Dim mys As String = ""
        Dim mys1 As String = ""
        Dim Ts As Integer = 0
        Dim SearchS As String
        Me.Cursor = Cursors.WaitCursor
        '建立DataTable來存放datagrid的內容
        Dim myDataTable As New DataTable("進貨明細表")
        Dim myDataColumn As DataColumn


        ' 建立DataColumn物件
        myDataColumn = myDataTable.Columns.Add("ItemNo", Type.GetType("System.String"))
        myDataColumn.AllowDBNull = False
        myDataColumn.Unique = True

        myDataTable.Columns.Add("PurchaseControlNo1", Type.GetType("System.String"))
        myDataTable.Columns.Add("PurchaseControlDate", Type.GetType("System.String"))
        ' SumTtotal keeps the column spelling used by the database. The reader lookups and the
        ' report field rely on exactly that name.
        myDataTable.Columns.Add("SumTtotal", Type.GetType("System.Double"))
        myDataTable.Columns.Add("TaxAmount", Type.GetType("System.Double"))
        myDataTable.Columns.Add("SumPayable", Type.GetType("System.Double"))
        myDataTable.Columns.Add("ReversesRemainingSum", Type.GetType("System.Double"))
        myDataTable.Columns.Add("FactoryName", Type.GetType("System.String"))

        myDataTable.Columns.Add("MaterialNo", Type.GetType("System.String"))
        myDataTable.Columns.Add("MaterialName", Type.GetType("System.String"))

        myDataTable.Columns.Add("Quantity", Type.GetType("System.Double"))

        myDataTable.Columns.Add("Unit", Type.GetType("System.String"))
        myDataTable.Columns.Add("UnitPrice", Type.GetType("System.Double"))

        myDataTable.Columns.Add("SubTotal", Type.GetType("System.Double"))


        If FactoryName <> "" Then
            SearchS = " AND ( FactoryName ='" & SqlQuote(FactoryName) & "' )"
        Else
            SearchS = ""
        End If
        ' Only the main table is queried here; the detail lines are fetched per document inside
        ' the loop. PayingUpMonth bounds are quoted and therefore compared as text, and documents
        ' come back by PurchaseControlNo and then CreateDate.
        mys = "SELECT D011_PurchaseControl_Main.* From D011_PurchaseControl_Main " & _
       "Where ( PayingUpMonth >= '" & SqlQuote(D1) & "') And ( PayingUpMonth <= '" & SqlQuote(d2) & "')  " & _
        SearchS & "Order By PurchaseControlNo ,CreateDate"

        Try
            '1 資料庫連結字串。亦可參考其他資料庫連結字串(Connection String)範例。
            If SqlVerFlag Then
                Using MyConn As New OdbcConnection(LabPrint.PwsSourceString)
                    '建立連線
                    MyConn.Open()
                    '2 結構化查詢語句(Structured Query Language)。
                    Dim MyCommand As New OdbcCommand(mys, MyConn)                            '命令(查詢)
                    MyCommand.ExecuteNonQuery()                                                     '執行命令(查詢)
                    Dim MyReader As OdbcDataReader = MyCommand.ExecuteReader                       '資料指標

                    Dim myDataRow As DataRow
                    Do While MyReader.Read()

                        myDataRow = myDataTable.NewRow()
                        Ts = Ts + 1
                        ' Header rows fill the document and total columns and leave MaterialNo,
                        ' Quantity and the other line columns as DBNull; detail rows do the
                        ' reverse. Example: two documents with 2 and 1 lines produce ItemNo 1
                        ' (header), 2 and 3 (lines), 4 (header) and 5 (line).
                        myDataRow("ItemNo") = Ts
                        myDataRow("PurchaseControlNo1") = LabPrint.NoNull(MyReader.Item("PurchaseControlNo"))
                        myDataRow("PurchaseControlDate") = LabPrint.NoNull(MyReader.Item("PurchaseControlDate"))
                        myDataRow("FactoryName") = LabPrint.NoNull(MyReader.Item("FactoryName"))
                        myDataRow("SumTtotal") = Val(LabPrint.NoNull(MyReader.Item("SumTtotal")))
                        myDataRow("TaxAmount") = Val(LabPrint.NoNull(MyReader.Item("TaxAmount")))
                        myDataRow("SumPayable") = Val(LabPrint.NoNull(MyReader.Item("SumPayable")))
                        myDataRow("ReversesRemainingSum") = Val(LabPrint.NoNull(MyReader.Item("ReversesRemainingSum")))

                        myDataTable.Rows.Add(myDataRow)
                        ' The detail query is rebuilt for each header row from that row's
                        ' PurchaseControlNo, quoted with SqlQuote. It returns the joined main and
                        ' detail columns in ItemNo order.
                        mys1 = "SELECT T0.* ,T1.*  From D011_PurchaseControl_main AS T0  inner join D011_PurchaseControl_Details AS T1  ON T0.PurchaseControlNo =T1.PurchaseControlNo WHERE ( T0.PurchaseControlNo= '" & SqlQuote(LabPrint.NoNull(MyReader.Item("PurchaseControlNo"))) & "') " & " Order By ItemNo"
                        ' A second connection is opened because the first one is still occupied by
                        ' MyReader, which stays open while this loop runs. One extra connection is
                        ' opened and disposed for every document listed.
                        Using MyConn1 As New OdbcConnection(LabPrint.PwsSourceString)
                            '建立連線
                            MyConn1.Open()
                            '2 結構化查詢語句(Structured Query Language)。
                            Dim MyCommand1 As New OdbcCommand(mys1, MyConn1)                            '命令(查詢)
                            MyCommand1.ExecuteNonQuery()                                                     '執行命令(查詢)
                            Dim MyReader1 As OdbcDataReader = MyCommand1.ExecuteReader                       '資料指標

                            Dim myDataRow1 As DataRow
                            Do While MyReader1.Read()
                                myDataRow1 = myDataTable.NewRow()
                                Ts = Ts + 1
                                myDataRow1("ItemNo") = Ts
                                ' Detail rows carry empty strings for document number and date, so
                                ' those values appear only on the document's header row in the
                                ' report.
                                myDataRow1("PurchaseControlNo1") = ""
                                myDataRow1("PurchaseControlDate") = ""
                                myDataRow1("FactoryName") = LabPrint.NoNull(MyReader1.Item("FactoryName"))
                                myDataRow1("MaterialNo") = LabPrint.NoNull(MyReader1.Item("MaterialNo"))
                                myDataRow1("MaterialName") = LabPrint.NoNull(MyReader1.Item("MaterialName"))
                                myDataRow1("Quantity") = Val(LabPrint.NoNull(MyReader1.Item("Quantity")))
                                myDataRow1("Unit") = LabPrint.NoNull(MyReader1.Item("Unit"))
                                myDataRow1("UnitPrice") = Val(LabPrint.NoNull(MyReader1.Item("UnitPrice")))
                                myDataRow1("SubTotal") = Val(LabPrint.NoNull(MyReader1.Item("SubTotal")))
                                myDataTable.Rows.Add(myDataRow1)
                            Loop
                            MyConn1.Close()
                        End Using
                    Loop

                    Dim myRReport As New P009_CrystalReport
                    Dim txt As CrystalDecisions.CrystalReports.Engine.TextObject = myRReport.ReportDefinition.ReportObjects("CompanyText")
                    txt.Text = LabPrint.CompanyName1 'CompanyName
                    txt = myRReport.ReportDefinition.ReportObjects("FindText")
                    ' The header shows the month bounds as passed. This report has no vendor label
                    ' even when FactoryName filtered the rows.
                    txt.Text = "月份: " + D1 + " ~ " + d2
                    myRReport.SetDataSource(myDataTable)
                    Me.CrystalReportViewer1.ReportSource = myRReport
                    Me.Cursor = Cursors.Default


                    MyConn.Close()
                    MyConn.Dispose()
                    Me.ShowDialog()
                End Using
            Else


                Dim strProvider As New System.Data.OleDb.OleDbConnectionStringBuilder    '宣告一個內容為空的字串
                strProvider.Provider = "Microsoft.Jet.OLEDB.4.0"                                '指定所須連結之資料庫類型
                strProvider.DataSource = PwsSourceString                   '指定資料庫之檔名
                Using myConnection As New OleDbConnection(strProvider.ConnectionString)         '連結資料庫
                    myConnection.Open()                                                             '開啟資料庫連結

                    Dim myCommand As New OleDbCommand(mys, myConnection)                            '命令(查詢)
                    myCommand.ExecuteNonQuery()                                                     '執行命令(查詢)
                    Dim myReader As OleDbDataReader = myCommand.ExecuteReader                       '資料指標
                    Dim myDataRow As DataRow
                    Do While myReader.Read()
                        myDataRow = myDataTable.NewRow()
                        Ts = Ts + 1
                        myDataRow("ItemNo") = Ts
                        myDataRow("PurchaseControlNo1") = LabPrint.NoNull(myReader.Item("PurchaseControlNo"))
                        myDataRow("PurchaseControlDate") = LabPrint.NoNull(myReader.Item("PurchaseControlDate"))
                        myDataRow("FactoryName") = LabPrint.NoNull(myReader.Item("FactoryName"))
                        myDataRow("SumTtotal") = Val(LabPrint.NoNull(myReader.Item("SumTtotal")))
                        myDataRow("TaxAmount") = Val(LabPrint.NoNull(myReader.Item("TaxAmount")))
                        myDataRow("SumPayable") = Val(LabPrint.NoNull(myReader.Item("SumPayable")))
                        myDataRow("ReversesRemainingSum") = Val(LabPrint.NoNull(myReader.Item("ReversesRemainingSum")))


                        myDataTable.Rows.Add(myDataRow)
                        mys1 = "SELECT T0.* ,T1.*  From D011_PurchaseControl_main AS T0  inner join D011_PurchaseControl_Details AS T1  ON T0.PurchaseControlNo =T1.PurchaseControlNo WHERE ( T0.PurchaseControlNo= '" & SqlQuote(LabPrint.NoNull(myReader.Item("PurchaseControlNo"))) & "') " & " Order By ItemNo"
                        ' The nested OLE DB connection is built from the same connection string as
                        ' the outer one. It is needed because myReader keeps the outer connection
                        ' busy until the loop ends.
                        Using MyConn1 As New OleDbConnection(strProvider.ConnectionString)         '連結資料庫
                            '建立連線
                            MyConn1.Open()
                            '2 結構化查詢語句(Structured Query Language)。
                            Dim MyCommand1 As New OleDbCommand(mys1, MyConn1)                            '命令(查詢)
                            MyCommand1.ExecuteNonQuery()                                                     '執行命令(查詢)
                            Dim MyReader1 As OleDbDataReader = MyCommand1.ExecuteReader                       '資料指標

                            Dim myDataRow1 As DataRow
                            Do While MyReader1.Read()
                                myDataRow1 = myDataTable.NewRow()
                                Ts = Ts + 1
                                myDataRow1("ItemNo") = Ts
                                myDataRow1("PurchaseControlNo1") = ""
                                myDataRow1("PurchaseControlDate") = ""
                                myDataRow1("FactoryName") = LabPrint.NoNull(MyReader1.Item("FactoryName"))
                                myDataRow1("MaterialNo") = LabPrint.NoNull(MyReader1.Item("MaterialNo"))
                                myDataRow1("MaterialName") = LabPrint.NoNull(MyReader1.Item("MaterialName"))
                                myDataRow1("Quantity") = Val(LabPrint.NoNull(MyReader1.Item("Quantity")))
                                myDataRow1("Unit") = LabPrint.NoNull(MyReader1.Item("Unit"))
                                myDataRow1("UnitPrice") = Val(LabPrint.NoNull(MyReader1.Item("UnitPrice")))
                                myDataRow1("SubTotal") = Val(LabPrint.NoNull(MyReader1.Item("SubTotal")))
                                myDataTable.Rows.Add(myDataRow1)
                            Loop
                            MyConn1.Close()
                        End Using

                    Loop

                    Dim myRReport As New P009_CrystalReport
                    Dim txt As CrystalDecisions.CrystalReports.Engine.TextObject = myRReport.ReportDefinition.ReportObjects("CompanyText")
                    txt.Text = LabPrint.CompanyName1 'CompanyName
                    txt = myRReport.ReportDefinition.ReportObjects("FindText")
                    txt.Text = "月份: " + D1 + " ~ " + d2
                    myRReport.SetDataSource(myDataTable)
                    Me.CrystalReportViewer1.ReportSource = myRReport
                    Me.Cursor = Cursors.Default

                    myConnection.Close()
                    myConnection.Dispose()
                    Me.ShowDialog()
                End Using

            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.WaitCursor
            MsgBox(ex.Message & "/載入資料。")
            Me.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Flat variant of 列印應付明細表: one row per detail line joined to its document, with each row
    ''' repeating the document totals. Rows are ordered by FactoryName and then document number and
    ''' shown in P012_CrystalReport. The SQL is chosen inside the Try because the two back ends
    ''' receive differently written statements.
    ''' </summary>
    Public Sub 列印應付明細表1(ByVal D1 As String, ByVal d2 As String, ByVal FactoryName As String)
        Dim mys As String = ""
        Dim Ts As Integer = 0
        Dim SearchS As String
        Me.Cursor = Cursors.WaitCursor
        '建立DataTable來存放datagrid的內容
        Dim myDataTable As New DataTable("進貨明細表")

        Dim myDataColumn As DataColumn


        ' 建立DataColumn物件
        myDataColumn = myDataTable.Columns.Add("ItemNo", Type.GetType("System.String"))
        myDataColumn.AllowDBNull = False
        myDataColumn.Unique = True

        ' Here the column is called PurchaseControlNo. It is filled from the SQL alias
        ' PurchaseControlNo1, which the report sees under the table column name.
        myDataTable.Columns.Add("PurchaseControlNo", Type.GetType("System.String"))
        myDataTable.Columns.Add("PurchaseControlDate", Type.GetType("System.String"))
        myDataTable.Columns.Add("SumTtotal", Type.GetType("System.Double"))
        myDataTable.Columns.Add("TaxAmount", Type.GetType("System.Double"))
        myDataTable.Columns.Add("SumPayable", Type.GetType("System.Double"))
        myDataTable.Columns.Add("ReversesRemainingSum", Type.GetType("System.Double"))
        myDataTable.Columns.Add("FactoryName", Type.GetType("System.String"))

        myDataTable.Columns.Add("MaterialNo", Type.GetType("System.String"))
        myDataTable.Columns.Add("MaterialName", Type.GetType("System.String"))

        myDataTable.Columns.Add("Quantity", Type.GetType("System.Double"))

        myDataTable.Columns.Add("Unit", Type.GetType("System.String"))
        myDataTable.Columns.Add("UnitPrice", Type.GetType("System.Double"))

        myDataTable.Columns.Add("SubTotal", Type.GetType("System.Double"))


        If FactoryName <> "" Then
            SearchS = " AND ( FactoryName ='" & SqlQuote(FactoryName) & "' )"
        Else
            SearchS = ""
        End If

        Try
            '1 資料庫連結字串。亦可參考其他資料庫連結字串(Connection String)範例。
            If SqlVerFlag Then
                ' This statement leaves most main-table columns unqualified, while the Jet
                ' statement below prefixes them with the table name. Both alias the tables to
                ' their own names in FROM, so the qualified references remain valid. The vendor
                ' fragment, when present, begins with AND and precedes ORDER BY.
                mys = " SELECT D011_PurchaseControl_Main.PurchaseControlNo AS PurchaseControlNo1 , PurchaseControlDate,SumTtotal,TaxAmount,SumPayable, FactoryName, PurchaseType,PayingUpMonth, InvoiceAmount,MaterialNo,D011_PurchaseControl_Details.MaterialName,D011_PurchaseControl_Details.Quantity,D011_PurchaseControl_Details.Unit,D011_PurchaseControl_Details.UnitPrice,D011_PurchaseControl_Details.SubTotal FROM D011_PurchaseControl_Main D011_PurchaseControl_Main INNER JOIN D011_PurchaseControl_Details D011_PurchaseControl_Details ON D011_PurchaseControl_Main.PurchaseControlNo=D011_PurchaseControl_Details.PurchaseControlNo WHERE  ( PayingUpMonth >= '" & SqlQuote(D1) & "') And ( PayingUpMonth <= '" & SqlQuote(d2) & "')  " & SearchS & " ORDER BY FactoryName, D011_PurchaseControl_Main.PurchaseControlNo"

                Using MyConn As New OdbcConnection(LabPrint.PwsSourceString)
                    '建立連線
                    MyConn.Open()
                    '2 結構化查詢語句(Structured Query Language)。
                    Dim MyCommand As New OdbcCommand(mys, MyConn)                            '命令(查詢)
                    MyCommand.ExecuteNonQuery()                                                     '執行命令(查詢)
                    Dim MyReader As OdbcDataReader = MyCommand.ExecuteReader                       '資料指標
                    Dim myDataRow As DataRow
                    Do While MyReader.Read()
                        myDataRow = myDataTable.NewRow()
                        Ts = Ts + 1
                        myDataRow("ItemNo") = Ts
                        myDataRow("PurchaseControlNo") = LabPrint.NoNull(MyReader.Item("PurchaseControlNo1"))
                        myDataRow("PurchaseControlDate") = LabPrint.NoNull(MyReader.Item("PurchaseControlDate"))
                        myDataRow("FactoryName") = LabPrint.NoNull(MyReader.Item("FactoryName"))
                        myDataRow("MaterialNo") = LabPrint.NoNull(MyReader.Item("MaterialNo"))
                        myDataRow("MaterialName") = LabPrint.NoNull(MyReader.Item("MaterialName"))
                        myDataRow("Quantity") = Val(LabPrint.NoNull(MyReader.Item("Quantity")))
                        myDataRow("Unit") = LabPrint.NoNull(MyReader.Item("Unit"))
                        myDataRow("UnitPrice") = Val(LabPrint.NoNull(MyReader.Item("UnitPrice")))
                        myDataRow("SubTotal") = Val(LabPrint.NoNull(MyReader.Item("SubTotal")))
                        ' Document totals come from the main row and repeat on every line of that
                        ' document. Summing SumPayable across lines counts a document once per
                        ' line: a document of 300 with three lines would add up to 900.
                        myDataRow("SumTtotal") = Val(LabPrint.NoNull(MyReader.Item("SumTtotal")))
                        myDataRow("TaxAmount") = Val(LabPrint.NoNull(MyReader.Item("TaxAmount")))
                        myDataRow("SumPayable") = Val(LabPrint.NoNull(MyReader.Item("SumPayable")))

                        myDataTable.Rows.Add(myDataRow)
                    Loop
                    Dim myRReport As New P012_CrystalReport

                    myRReport.SetDatabaseLogon("YOUR_DB_USER", "YOUR_DB_PASSWORD")
                    Dim txt As CrystalDecisions.CrystalReports.Engine.TextObject = myRReport.ReportDefinition.ReportObjects("CompanyText")
                    txt.Text = LabPrint.CompanyName1 'CompanyName
                    txt = myRReport.ReportDefinition.ReportObjects("FindText")
                    txt.Text = "月份: " + D1 + " ~ " + d2
                    myRReport.SetDataSource(myDataTable)
                    Me.CrystalReportViewer1.ReportSource = myRReport
                    Me.Cursor = Cursors.Default
                    MyConn.Close()
                    MyConn.Dispose()
                    Me.ShowDialog()
                End Using
            Else
                ' The Jet text qualifies every column that can come from either table, and it
                ' orders by the main table's FactoryName and document number, the same order as
                ' the ODBC statement.
                mys = " SELECT D011_PurchaseControl_Main.PurchaseControlNo AS PurchaseControlNo1 , D011_PurchaseControl_Main.PurchaseControlDate,SumTtotal,TaxAmount,SumPayable, D011_PurchaseControl_Main.FactoryName, D011_PurchaseControl_Main.PurchaseType, D011_PurchaseControl_Main.PayingUpMonth, D011_PurchaseControl_Main.InvoiceAmount,D011_PurchaseControl_Details.MaterialNo,D011_PurchaseControl_Details.MaterialName,D011_PurchaseControl_Details.Quantity,D011_PurchaseControl_Details.Unit,D011_PurchaseControl_Details.UnitPrice,D011_PurchaseControl_Details.SubTotal FROM D011_PurchaseControl_Main D011_PurchaseControl_Main INNER JOIN D011_PurchaseControl_Details D011_PurchaseControl_Details ON D011_PurchaseControl_Main.PurchaseControlNo=D011_PurchaseControl_Details.PurchaseControlNo WHERE  ( PayingUpMonth >= '" & SqlQuote(D1) & "') And ( PayingUpMonth <= '" & SqlQuote(d2) & "')  " & SearchS & " ORDER BY D011_PurchaseControl_Main.FactoryName, D011_PurchaseControl_Main.PurchaseControlNo"

                Dim strProvider As New System.Data.OleDb.OleDbConnectionStringBuilder    '宣告一個內容為空的字串
                strProvider.Provider = "Microsoft.Jet.OLEDB.4.0"                                '指定所須連結之資料庫類型
                strProvider.DataSource = PwsSourceString                                        '指定資料庫之檔名
                Using myConnection As New OleDbConnection(strProvider.ConnectionString)         '連結資料庫
                    myConnection.Open()                                                             '開啟資料庫連結
                    Dim myCommand As New OleDbCommand(mys, myConnection)                            '命令(查詢)
                    myCommand.ExecuteNonQuery()                                                     '執行命令(查詢)
                    Dim myReader As OleDbDataReader = myCommand.ExecuteReader                       '資料指標
                    Dim myDataRow As DataRow
                    Do While myReader.Read()
                        myDataRow = myDataTable.NewRow()
                        Ts = Ts + 1
                        myDataRow("ItemNo") = Ts
                        myDataRow("PurchaseControlNo") = LabPrint.NoNull(myReader.Item("PurchaseControlNo1"))
                        myDataRow("PurchaseControlDate") = LabPrint.NoNull(myReader.Item("PurchaseControlDate"))
                        myDataRow("FactoryName") = LabPrint.NoNull(myReader.Item("FactoryName"))
                        myDataRow("MaterialNo") = LabPrint.NoNull(myReader.Item("MaterialNo"))
                        myDataRow("MaterialName") = LabPrint.NoNull(myReader.Item("MaterialName"))
                        myDataRow("Quantity") = Val(LabPrint.NoNull(myReader.Item("Quantity")))
                        myDataRow("Unit") = LabPrint.NoNull(myReader.Item("Unit"))
                        myDataRow("UnitPrice") = Val(LabPrint.NoNull(myReader.Item("UnitPrice")))
                        myDataRow("SubTotal") = Val(LabPrint.NoNull(myReader.Item("SubTotal")))
                        myDataRow("SumTtotal") = Val(LabPrint.NoNull(myReader.Item("SumTtotal")))
                        myDataRow("TaxAmount") = Val(LabPrint.NoNull(myReader.Item("TaxAmount")))
                        myDataRow("SumPayable") = Val(LabPrint.NoNull(myReader.Item("SumPayable")))

                        myDataTable.Rows.Add(myDataRow)

                    Loop
                    Dim myRReport As New P012_CrystalReport
                    Dim txt As CrystalDecisions.CrystalReports.Engine.TextObject = myRReport.ReportDefinition.ReportObjects("CompanyText")
                    txt.Text = LabPrint.CompanyName1 'CompanyName
                    txt = myRReport.ReportDefinition.ReportObjects("FindText")
                    txt.Text = "月份: " + D1 + " ~ " + d2
                    myRReport.SetDataSource(myDataTable)
                    Me.CrystalReportViewer1.ReportSource = myRReport
                    Me.Cursor = Cursors.Default

                    myConnection.Close()
                    myConnection.Dispose()
                    Me.ShowDialog()
                End Using

            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.WaitCursor
            MsgBox(ex.Message & "/載入資料。")
            Me.Close()
        End Try
    End Sub
End Class
