'呼叫程式設定的公司資料與資料庫連結, 以及報表共用的查詢
Public Module LabPrint
    Public SqlVerFlag As Boolean                    'True: 以 ODBC 讀取; False: 以 Jet OLE DB 讀取 Access 檔
    Public PwsSourceString As String = ""           'ODBC 連結字串, 或 Access 檔的路徑
    Public SqlServerName As String = "dbserver.example\SQLEXPRESS"    'CreateDataView 的 SQL Server
    Public CompanyName1 As String = ""
    Public CompanyAddres As String = ""
    Public CompanyTel As String = ""
    Public CompanyFax As String = ""

    '資料庫的值轉為字串, DBNull 或 Nothing 為 ""
    Public Function NoNull(ByVal Value As Object) As String
        ' IsDBNull covers the database nulls that GetValues puts into a row, so a null
        ' ConsigneeName becomes "" rather than "System.DBNull"-style text or an exception.
        If Value Is Nothing OrElse IsDBNull(Value) Then Return ""
        Return Value.ToString()
    End Function

    '取得客戶在送貨地點 Add1 的收貨人、地址、聯絡人與電話傳真; 該地點不在資料中時傳回 False
    Public Function 取得送貨資訊(ByVal CusotmerName As String, ByVal Add1 As String, ByRef PName As String, ByRef Add2 As String, ByRef Connection As String, ByRef TelFax As String) As Boolean
        ' Both OdbcCommand and OleDbCommand bind "?" markers by position, so the same SQL serves
        ' either provider. The values must follow the order of the markers: CusotmerName, then
        ' Add1.
        Dim Row = 讀取一筆("Select ConsigneeName, DeliveryAddress, Contact, TelFax From D003_CustomerManagement_Details Where CusotmerName = ? And DeliveryPlace = ?", CusotmerName, Add1)
        ' When no row matches, the ByRef outputs are left as the caller passed them.
        If Row Is Nothing Then Return False
        PName = NoNull(Row(0))
        Add2 = NoNull(Row(1))
        Connection = NoNull(Row(2))
        TelFax = NoNull(Row(3))
        Return True
    End Function

    '取得客戶全銜; 客戶不在資料中時傳回 ""
    Public Function 取得客戶全銜(ByVal CusotmerName As String) As String
        Dim Row = 讀取一筆("Select CustomerFullName From D003_CustomerManagement_Main Where CusotmerName = ?", CusotmerName)
        If Row Is Nothing Then Return ""
        Return NoNull(Row(0))
    End Function

    '依 SqlVerFlag 開啟與報表相同的資料庫連結, 以參數執行查詢, 傳回第一筆資料或 Nothing
    Private Function 讀取一筆(ByVal Sql As String, ByVal ParamArray Values() As String) As Object()
        ' The provider is chosen on every call from the current SqlVerFlag, so changing the flag
        ' affects the next lookup.
        Dim MyConn As IDbConnection
        If SqlVerFlag Then
            MyConn = New OdbcConnection(PwsSourceString)
        Else
            Dim strProvider As New System.Data.OleDb.OleDbConnectionStringBuilder
            strProvider.Provider = "Microsoft.Jet.OLEDB.4.0"
            strProvider.DataSource = PwsSourceString
            MyConn = New System.Data.OleDb.OleDbConnection(strProvider.ConnectionString)
        End If
        ' Using closes the connection on every exit, including the early Return Nothing and any
        ' exception from Open or ExecuteReader.
        Using MyConn
            MyConn.Open()
            Dim MyCommand = MyConn.CreateCommand()
            MyCommand.CommandText = Sql
            For Each Value In Values
                Dim Parameter = MyCommand.CreateParameter()
                ' Only Value is set, so the provider infers each parameter's type from the string
                ' it is given.
                Parameter.Value = Value
                MyCommand.Parameters.Add(Parameter)
            Next
            Using MyReader = MyCommand.ExecuteReader()
                ' Only the first row is read. With no Order By, duplicate matches, such as one
                ' customer listing the same delivery place twice, yield whichever row the database
                ' returns first.
                If Not MyReader.Read() Then Return Nothing
                Dim Row(MyReader.FieldCount - 1) As Object
                MyReader.GetValues(Row)
                Return Row
            End Using
        End Using
    End Function
End Module
