'共用的測試工具: 清空並寫入資料表, 執行一個報表工作, 在對話框開啟時讀取檢視器所顯示的內容
Imports System.Data.Odbc
Imports System.Reflection
Imports LabReport2

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Shown collects what one Run saw: the viewer's labels and grid rows, plus the text and title of
''' each message box the job opened.
''' </summary>
Public Class Shown
    Public Texts As New Dictionary(Of String, String)            '檢視器顯示的文字物件
    Public Rows As New List(Of Dictionary(Of String, String))    '檢視器表格的每一列
    Public Messages As New List(Of String)                       '工作顯示的訊息框
    Public Captions As New List(Of String)                       '訊息框的標題

    Public Function Column(ByVal Name As String) As String()
        ' Rows use case-insensitive keys, so Column("itemno") and Column("ItemNo") match the same
        ' cell. A name absent from a row throws KeyNotFoundException.
        Return Rows.Select(Function(r) r(Name)).ToArray()
    End Function
End Class

Public Module Fixture
    Public ReadOnly Odbc As String = If(Environment.GetEnvironmentVariable("LABREPORT2_ODBC"),
        "Driver={PostgreSQL Unicode};Server=127.0.0.1;Port=5432;Database=labreport2;Uid=labreport2;Pwd=labreport2;")

    ''' <summary>
    ''' Lazy starts the listener once, on the first Given, on a free port (0). All tests then share
    ''' it, and the port it returns becomes part of SqlServerName.
    ''' </summary>
    Private ReadOnly StandIn As New Lazy(Of Integer)(Function() Global.SqlServerStandIn.SqlServerStandIn.Start(0, Odbc))

    '設定 LabPrint 並清空所有資料表, 再執行 Sqls 寫入測試資料
    Public Sub Given(ByVal ParamArray Sqls() As String)
        LabPrint.SqlVerFlag = True
        LabPrint.PwsSourceString = Odbc
        LabPrint.CompanyName1 = "測試工業"
        LabPrint.CompanyAddres = "台北市測試路1號"
        LabPrint.CompanyTel = "02-1234"
        LabPrint.CompanyFax = "02-5678"
        LabPrint.SqlServerName = "127.0.0.1," & StandIn.Value
        Using Conn As New OdbcConnection(Odbc)
            Conn.Open()
            Dim Tables As New List(Of String)
            Using Cmd As New OdbcCommand("Select tablename From pg_tables Where schemaname = current_schema()", Conn), R = Cmd.ExecuteReader()
                Do While R.Read() : Tables.Add(R.GetString(0)) : Loop
            End Using
            ' Every table in the current schema is emptied first, then the Sqls run in the order
            ' given. Each test therefore sees only the rows it inserts.
            For Each Statement In Tables.Select(Function(t) "Delete From " & t).Concat(Sqls)
                Using Cmd As New OdbcCommand(Statement, Conn)
                    Cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    '執行工作: 讀取並關閉每個訊息框與開啟的報表對話框
    Public Function Run(ByVal Job As Action(Of Frm_DeliveryReport2)) As Shown
        Dim Result As New Shown
        Dim Report As New Frm_DeliveryReport2
        ' Tick is raised by the message loop, which runs only while the job shows a modal form
        ' such as a dialog or message box. Each tick reads the visible forms and closes them,
        ' which lets Job return instead of waiting for a person.
        Dim Ticker As New Timer With {.Interval = 50}
        AddHandler Ticker.Tick,
            Sub()
                For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(o) o.Visible).ToList()
                    If f Is Report Then
                        Read(Report.Controls("CrystalReportViewer1"), Result)
                    Else
                        ' The message text comes from a private field read by reflection. If the
                        ' form's type has no field of that name, Text is Nothing and Nothing is
                        ' recorded in Messages.
                        Dim Text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        Result.Messages.Add(CStr(Text?.GetValue(f)))
                        Result.Captions.Add(f.Text)
                    End If
                    f.Close()
                Next
            End Sub
        Ticker.Start()
        Try
            Job(Report)
        Finally
            Ticker.Stop()
            Report.Dispose()
        End Try
        Return Result
    End Function

    Private Sub Read(ByVal Control As Control, ByVal Result As Shown)
        For Each Child As Control In Control.Controls
            ' A label's Name is the name of its text object, so Texts is keyed by names such as
            ' CompanyText. A later label with the same name overwrites the earlier one.
            If TypeOf Child Is Label Then Result.Texts(Child.Name) = Child.Text
            Dim Grid = TryCast(Child, DataGridView)
            If Grid IsNot Nothing Then
                For Each Row As DataGridViewRow In Grid.Rows
                    ' Each row is keyed by DataPropertyName, the data column name, and compared
                    ' ignoring case, so tests match columns whatever case the database returns.
                    ' Convert.ToString turns DBNull into "", which gives the empty cells expected
                    ' in 應付明細表.
                    Result.Rows.Add(Grid.Columns.Cast(Of DataGridViewColumn)().ToDictionary(
                        Function(c) c.DataPropertyName, Function(c) Convert.ToString(Row.Cells(c.Index).Value), StringComparer.OrdinalIgnoreCase))
                Next
            End If
            ' Recursion reaches labels and grids nested inside panels, not only direct children of
            ' the viewer.
            Read(Child, Result)
        Next
    End Sub
End Module
