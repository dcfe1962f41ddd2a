'報表工作所依據的規則、分支與錯誤路徑
Imports LabReport2.Tests.ReportJobTests

Public Class RuleTests

    <Fact>
    Public Sub An_empty_vendor_or_customer_name_does_not_filter()
        Given(進貨, 進貨明細, 銷貨, 銷貨明細)
        ' The third argument is blank, yet the expected rows hold both the 大同 and 聲寶 factories, so
        ' an empty name keeps every vendor. R1 appears twice because each detail line becomes its
        ' own row.
        Dim s = Run(Sub(f) f.列印進貨明細表("2024/01/01", "2024/12/31", ""))
        Assert.Equal({"R1|大同", "R1|大同", "R2|聲寶", "R3|大同"}, Cells(s, "PurchaseControlNo1", "FactoryName"))
        s = Run(Sub(f) f.列印銷貨明細表("2024/01/01", "2024/12/31", ""))
        Assert.Equal({"S1|客戶A", "S1|客戶A", "S2|客戶B"}, Cells(s, "DeliveryNo", "CusotmerName"))
    End Sub

    <Fact>
    Public Sub Only_one_bound_of_a_range_takes_the_other_too()
        Given(產品異動, 產品異動明細, 產品)
        ' Only the upper bound A02 is given. The result holds just A02, so the blank bound takes
        ' the value of the filled one.
        Dim s = Run(Sub(f) f.列印產品出入庫報表("'2024/01/01'", "'2024/12/31'", "", "A02", "", 0))
        Assert.Equal({"A02"}, s.Column("MaterielNo"))
        s = Run(Sub(f) f.列印產品庫存餘額表("", "", "P04", "品號", False, 1))
        Assert.Equal({"P04"}, s.Column("ProductNo"))
        ' The header text shows P04 ~ P04, which confirms that the missing lower bound was filled
        ' from the upper one.
        Assert.Equal("客戶:  品號: P04 ~ P04", s.Texts("FindText"))
    End Sub

    <Fact>
    Public Sub Stock_type_matches_either_script_and_an_unknown_one_does_not_filter()
        Given(產品異動, 產品異動明細)
        ' The simplified-script 入库 still matches K1, which is stored as traditional 入庫.
        Dim s = Run(Sub(f) f.列印產品出入庫報表("'2024/01/01'", "'2024/12/31'", "入库", "", "", 0))
        Assert.Equal({"K1|入庫"}, Cells(s, "ProductStockNo", "StockType"))
        ' 盤點 is not a known stock type, so all three movements K1 to K3 come back.
        s = Run(Sub(f) f.列印產品出入庫報表("'2024/01/01'", "'2024/12/31'", "盤點", "", "", 0))
        Assert.Equal({"K1", "K2", "K3"}, s.Column("ProductStockNo"))
    End Sub

    <Fact>
    Public Sub Each_sort_order_and_an_unknown_one()
        Given(產品, 物料)
        ' Sorted runs the product balance report with no filters and FunctionA 0, changing only
        ' the sort string.
        Dim Sorted = Function(SortString As String) Run(Sub(f) f.列印產品庫存餘額表("", "", "", SortString, False, 0)).Column("ProductNo")
        Assert.Equal({"P01", "P02", "P04"}, Sorted("品號"))
        Assert.Equal({"P02", "P04", "P01"}, Sorted("客户料号"))
        Assert.Equal({"P04", "P02", "P01"}, Sorted("客戶"))
        ' An unknown sort key gives the same order as 品號.
        Assert.Equal({"P01", "P02", "P04"}, Sorted("其他"))
        Dim s = Run(Sub(f) f.列印物料庫存餘額表("", "", "", "其他", False, 0))
        Assert.Equal({"B01", "B02", "B03"}, s.Column("MaterialNo"))
        ' With FunctionA 0, the material report header reads as the all-vendors text.
        Assert.Equal("查詢全部廠商", s.Texts("FindText"))
    End Sub

    <Fact>
    Public Sub FunctionA_0_ignores_the_filters_and_only_IncZo_True_lists_zero_stock()
        Given(產品, 物料)
        ' A customer and a P01 range are passed, but FunctionA 0 still lists every product.
        Dim s = Run(Sub(f) f.列印產品庫存餘額表("客戶A", "P01", "P01", "品號", False, 0))
        Assert.Equal({"P01", "P02", "P04"}, s.Column("ProductNo"))
        Assert.Equal("查詢全部客戶", s.Texts("FindText"))
        ' P03 appears only in this IncZo True run and drops out in the False run below, and B04
        ' behaves the same way for materials.
        Assert.Equal({"P02", "P03", "P04"}, Run(Sub(f) f.列印產品庫存餘額表("客戶A", "", "", "品號", True, 1)).Column("ProductNo"))
        Assert.Equal({"P02", "P04"}, Run(Sub(f) f.列印產品庫存餘額表("客戶A", "", "", "品號", False, 1)).Column("ProductNo"))
        Assert.Equal({"B01", "B02", "B04"}, Run(Sub(f) f.列印物料庫存餘額表("廠商A", "", "", "物料代號", True, 1)).Column("MaterialNo"))
        Assert.Equal({"B01", "B02"}, Run(Sub(f) f.列印物料庫存餘額表("廠商A", "", "", "物料代號", False, 1)).Column("MaterialNo"))
    End Sub

    <Fact>
    Public Sub 標準送貨單_leaves_the_delivery_details_blank_when_the_place_is_not_on_file()
        ' Only the customer's main record is inserted for 客戶B, so the delivery-place lookup finds
        ' nothing.
        Given(銷貨, 銷貨明細, "Insert Into D003_CustomerManagement_Main Values ('客戶B', '客戶B企業社')")
        Dim s = Run(Sub(f) f.列印標準送貨單("S2"))
        Assert.Equal({"S2|產品Z"}, Cells(s, "DeliveryNo", "ProductName"))
        Assert.Equal({"", "", "", "", "客戶B企業社", "台北市測試路1號"}, {"Text1", "Text2", "Text4", "Text5", "CustomerFullName", "AdressLab"}.Select(Function(n) s.Texts(n)))
    End Sub

    <Fact>
    Public Sub A_database_that_cannot_be_reached_ends_in_the_load_message()
        Given(進貨, 進貨明細)
        ' Changing the port to 1 makes the connection fail. The report then shows exactly one
        ' message and sets no texts.
        LabPrint.PwsSourceString = Odbc.Replace("Port=5432", "Port=1")
        Dim s = Run(Sub(f) f.列印進貨明細表("2024/01/01", "2024/12/31", "大同"))
        Assert.Single(s.Messages)
        Assert.EndsWith("/載入資料。", s.Messages(0))
        Assert.Empty(s.Texts)
    End Sub

    <Fact>
    Public Sub CreateDataView_shows_the_exception_and_returns_nothing_when_the_SQL_is_refused()
        Given()
        ' View starts as a real object, so the Null check proves that CreateDataView returned
        ' Nothing.
        Dim View As DataView = New DataView
        Dim s = Run(Sub(f) View = f.CreateDataView("Select * From NoSuchTable", "T"))
        Assert.Null(View)
        Assert.Equal({"例外資訊"}, s.Captions)
        Assert.Contains("nosuchtable", s.Messages(0))
    End Sub
End Class
