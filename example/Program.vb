'LabReport2 的範例: 由設定檔設定 LabPrint, 以命令列第一個字呼叫 Frm_DeliveryReport2 的同名方法
'例: mono LabReport2Example.exe 列印進貨明細表 2024/01/01 2024/12/31 大同
Imports System.Configuration
Imports LabReport2

Module Program
    Sub Main(ByVal args() As String)
        ' LabPrint keeps these values in module fields shared by every caller, so they must be set
        ' before the first report method runs. 讀取一筆 reads SqlVerFlag and PwsSourceString again
        ' each time it opens a connection.
        Dim Settings = ConfigurationManager.AppSettings
        LabPrint.SqlVerFlag = CBool(Settings("SqlVerFlag"))
        LabPrint.PwsSourceString = Settings("PwsSourceString")
        LabPrint.SqlServerName = Settings("SqlServerName")
        LabPrint.CompanyName1 = Settings("CompanyName1")
        LabPrint.CompanyAddres = Settings("CompanyAddres")
        LabPrint.CompanyTel = Settings("CompanyTel")
        LabPrint.CompanyFax = Settings("CompanyFax")

        Dim Report As New Frm_DeliveryReport2
        ' An empty argument list gives "" and ends in Case Else. Each case reads args by index, so
        ' too few words for the chosen method throws IndexOutOfRangeException before the report
        ' starts. For example, 列印產品庫存餘額表 needs the name plus six more words, and CInt or CBool
        ' throws InvalidCastException on text it cannot convert.
        Select Case If(args.Length > 0, args(0), "")
            Case "顯示採購日報表" : Report.顯示採購日報表(args(1), args(2), args(3))
            Case "列印採購未交明細表" : Report.列印採購未交明細表(args(1), args(2), args(3))
            Case "列印進貨明細表" : Report.列印進貨明細表(args(1), args(2), args(3))
            Case "列印銷貨明細表" : Report.列印銷貨明細表(args(1), args(2), args(3))
            Case "列印產品出入庫報表" : Report.列印產品出入庫報表(args(1), args(2), args(3), args(4), args(5), CInt(args(6)))
            Case "列印產品庫存餘額表" : Report.列印產品庫存餘額表(args(1), args(2), args(3), args(4), CBool(args(5)), CInt(args(6)))
            Case "列印標準送貨單" : Report.列印標準送貨單(args(1))
            Case "列印物料出入庫報表" : Report.列印物料出入庫報表(args(1), args(2), args(3), args(4), args(5), CInt(args(6)))
            Case "列印物料庫存餘額表" : Report.列印物料庫存餘額表(args(1), args(2), args(3), args(4), CBool(args(5)), CInt(args(6)))
            Case "列印應付明細表" : Report.列印應付明細表(args(1), args(2), args(3))
            Case "列印應付明細表1" : Report.列印應付明細表1(args(1), args(2), args(3))
            Case "CreateDataView" : Report.CreateDataView(args(1), args(2))
            Case Else
                Console.Error.WriteLine("用法: LabReport2Example 方法名稱 參數...  (見 README)")
                ' Exit code 2 separates a usage error from a normal run, which ends with 0.
                Environment.Exit(2)
        End Select
    End Sub
End Module
