'每個報表工作一個測試: 經由 Frm_DeliveryReport2 讀取測試寫入的資料, 檢查檢視器顯示的列與文字物件
Public Class ReportJobTests
    ''' <summary>
    ''' P1 and P3 belong to 大同, but P3 falls in 2025 and so lies outside the 2024 ranges used by the
    ''' tests. P2 belongs to another vendor.
    ''' </summary>
    Friend Const 採購 = "Insert Into D010_PurchaseManagement_Main Values ('P1', '大同', '2024/02/01'), ('P2', '聲寶', '2024/02/02'), ('P3', '大同', '2025/02/01')"
    ''' <summary>
    ''' The sixth value is the quantity already received. M01 ordered 10 and received 4; M02 ordered
    ''' 5 and received all 5.
    ''' </summary>
    Friend Const 採購明細 = "Insert Into D010_PurchaseManagement_Details Values ('P1', 'M02', '螺帽', 'M3', 5, 5, '個', 1, 5), ('P1', 'M01', '螺絲', 'M4', 10, 4, '個', 2.5, 25), ('P2', 'M03', '鐵板', '', 1, 0, '片', 9, 9), ('P3', 'M04', '銅線', '', 1, 0, '卷', 9, 9)"
    ''' <summary>
    ''' R1 and R3 are 大同 receipts dated in 2024. R4 is dated 2025/01 and R2 belongs to 聲寶, so
    ''' neither appears in 大同's 2024 results.
    ''' </summary>
    Friend Const 進貨 = "Insert Into D011_PurchaseControl_Main (PurchaseControlNo, PurchaseControlDate, CreateDate, FactoryName, PayingUpMonth, SumTtotal, TaxAmount, SumPayable) Values ('R1', '2024/03/01', '2024/03/01', '大同', '2024/03', 100, 5, 105), ('R2', '2024/03/02', '2024/03/02', '聲寶', '2024/03', 9, 0, 9), ('R3', '2024/04/01', '2024/04/01', '大同', '2024/04', 7, 0, 7), ('R4', '2025/01/02', '2025/01/02', '大同', '2025/01', 1, 0, 1)"
    Friend Const 進貨明細 = "Insert Into D011_PurchaseControl_Details (PurchaseControlNo, ItemNo, MaterialNo, MaterialName, Quantity, Unit, UnitPrice, SubTotal) Values ('R1', 2, 'M02', '螺帽', 10, '個', 7.5, 75), ('R1', 1, 'M01', '螺絲', 10, '個', 2.5, 25), ('R2', 1, 'M03', '鐵板', 1, '片', 9, 9), ('R3', 1, 'M04', '銅線', 1, '卷', 7, 7), ('R4', 1, 'M05', '螺栓', 1, '個', 1, 1)"
    Friend Const 銷貨 = "Insert Into D013_ProducesGoodsManagement_Main Values ('S1', '客戶A', '2024/05/01', '總廠'), ('S2', '客戶B', '2024/05/02', '分廠')"
    Friend Const 銷貨明細 = "Insert Into D013_ProducesGoodsManagement_Details Values ('S1', 2, '產品Y', 1, '個', 4, 4), ('S1', 1, '產品X', 3, '個', 10, 30), ('S2', 1, '產品Z', 2, '箱', 5, 10)"
    ''' <summary>
    ''' K2 stores its type in simplified script as 出库, while the test filters with the traditional
    ''' 出庫.
    ''' </summary>
    Friend Const 產品異動 = "Insert Into D006_ProductStock_Main Values ('K1', '入庫', '2024/06/01'), ('K2', '出库', '2024/06/02'), ('K3', '退貨', '2024/06/03')"
    Friend Const 產品異動明細 = "Insert Into D006_ProductStock_Details Values ('K1', 'A01', '齒輪', 5, '個', 3, '一倉', '新品'), ('K2', 'A02', '軸承', 2, '個', 8, '二倉', '出貨'), ('K3', 'A03', '螺桿', 1, '支', 6, '一倉', '')"
    ''' <summary>
    ''' Only P02, P03 and P04 belong to 客戶A. P04 lies past the range end P03, and P03, whose stock
    ''' is 0, is also absent from the expected rows.
    ''' </summary>
    Friend Const 產品 = "Insert Into D005_ProductManager Values ('P01', '成品', 'C齒輪', '客戶B', 'CB-2', 5, 'A架'), ('P02', '成品', 'B軸承', '客戶A', 'CA-1', 3, 'B架'), ('P03', '成品', 'D螺桿', '客戶A', 'CA-3', 0, 'C架'), ('P04', '成品', 'A墊片', '客戶A', 'CA-5', 8, 'D架')"
    ''' <summary>
    ''' B03 belongs to 廠商B. B04, with zero stock, is absent from the expected rows, and B02 is
    ''' expected before B01.
    ''' </summary>
    Friend Const 物料 = "Insert Into D007_MaterialManagement Values ('B01', '原料', '鋼材', 'Z鋼材', '廠商A', 5, 'kg', '倉1', '甲'), ('B02', '原料', '銅線', 'A銅線', '廠商A', 2, 'm', '倉2', '乙'), ('B03', '原料', '鋁板', 'M鋁板', '廠商B', 4, '片', '倉1', ''), ('B04', '原料', '錫條', 'B錫條', '廠商A', 0, 'kg', '倉3', '')"

    ''' <summary>
    ''' Joins the named columns of each row with "|" in the viewer's row order, so assertions also
    ''' check that order unless the caller sorts the result.
    ''' </summary>
    Public Shared Function Cells(ByVal s As Shown, ByVal ParamArray Names() As String) As String()
        Return s.Rows.Select(Function(r) String.Join("|", Names.Select(Function(n) r(n)))).ToArray()
    End Function

    <Fact>
    Public Sub 採購日報表_shows_one_vendors_order_lines_between_the_dates()
        Given(採購, 採購明細)
        ' The date arguments carry their own single quotes, and FindText shows them exactly as
        ' they were passed.
        Dim s = Run(Sub(f) f.顯示採購日報表("'2024/01/01'", "'2024/12/31'", "大同"))
        Assert.Equal({"1|M01|螺絲|M4|10|個|2.5|25", "2|M02|螺帽|M3|5|個|1|5"}, Cells(s, "ItemNo", "MaterialNo", "MaterialName", "Specification", "Quantity", "Unit", "UnitPrice", "SubTotal"))
        Assert.Equal("測試工業", s.Texts("CompanyText"))
        Assert.Equal("'2024/01/01' ~ '2024/12/31' 廠商: 大同", s.Texts("FindText"))
        Assert.Empty(s.Messages)
    End Sub

    <Fact>
    Public Sub 採購未交明細表_keeps_only_lines_not_yet_received()
        Given(採購, 採購明細)
        Dim s = Run(Sub(f) f.列印採購未交明細表("'2024/01/01'", "'2024/12/31'", "大同"))
        ' Only M01 remains: 10 ordered minus 4 received gives 6 outstanding. M02, with 5 of 5
        ' received, is dropped.
        Assert.Equal({"M01|10|4|6"}, Cells(s, "MaterialNo", "Quantity", "InventoryQuantity", "NotInventoryQuantity"))
        Assert.Equal("測試工業", s.Texts("CompanyText"))
        Assert.Equal("'2024/01/01' ~ '2024/12/31' 廠商: 大同", s.Texts("FindText"))
    End Sub

    <Fact>
    Public Sub 進貨明細表_shows_one_vendors_receipts()
        Given(進貨, 進貨明細)
        Dim s = Run(Sub(f) f.列印進貨明細表("2024/01/01", "2024/12/31", "大同"))
        ' R1's lines are expected by item number (螺絲, item 1, before 螺帽, item 2) even though item
        ' 2 was inserted first. Unlike 651, FindText has no space before 廠商.
        Assert.Equal({"R1|大同|螺絲|10|個|2.5|25", "R1|大同|螺帽|10|個|7.5|75", "R3|大同|銅線|1|卷|7|7"}, Cells(s, "PurchaseControlNo1", "FactoryName", "MaterialName", "Quantity", "Unit", "UnitPrice", "SubTotal"))
        Assert.Equal("測試工業", s.Texts("CompanyText"))
        Assert.Equal("2024/01/01 ~ 2024/12/31廠商: 大同", s.Texts("FindText"))
    End Sub

    <Fact>
    Public Sub 銷貨明細表_shows_one_customers_deliveries()
        Given(銷貨, 銷貨明細)
        Dim s = Run(Sub(f) f.列印銷貨明細表("2024/01/01", "2024/12/31", "客戶A"))
        ' The test sorts the cells, so this assertion does not depend on the order in which the
        ' job returns rows.
        Assert.Equal({"S1|客戶A|產品X|3|10|30", "S1|客戶A|產品Y|1|4|4"}, Cells(s, "DeliveryNo", "CusotmerName", "ProductName", "ApplyQuantity", "UnitPrice", "SubTotal").OrderBy(Function(c) c))
        Assert.Equal("測試工業", s.Texts("CompanyText"))
        Assert.Equal("2024/01/01 ~ 2024/12/31客戶: 客戶A", s.Texts("FindText"))
    End Sub

    <Fact>
    Public Sub 產品出入庫報表_filters_by_type_in_either_script_and_product_range()
        Given(產品異動, 產品異動明細)
        ' Asking for 出庫 finds K2, stored as 出库; K1 (入庫) and K3 (退貨) are dropped. FindText has two
        ' spaces before 類別.
        Dim s = Run(Sub(f) f.列印產品出入庫報表("'2024/01/01'", "'2024/12/31'", "出庫", "A01", "A05", 0))
        Assert.Equal({"1|出库|K2|A02|軸承|2|個|8|二倉|出貨"}, Cells(s, "ItemNo", "StockType", "ProductStockNo", "MaterielNo", "Pname", "Amount", "Unit", "UnitPrice", "StockPlace", "Explain"))
        Assert.Equal("測試工業", s.Texts("CompanyText"))
        Assert.Equal("'2024/01/01' ~ '2024/12/31'  類別: 出庫", s.Texts("FindText"))
    End Sub

    <Fact>
    Public Sub 產品庫存餘額表_shows_one_customers_products_in_stock_in_the_range()
        Given(產品)
        Dim s = Run(Sub(f) f.列印產品庫存餘額表("客戶A", "P01", "P03", "品號", False, 1))
        ' Of the range P01 to P03 for 客戶A, only P02 with stock 3 is expected.
        Assert.Equal({"P02|成品|B軸承|客戶A|CA-1|3|B架"}, Cells(s, "ProductNo", "ProductType", "ProductName", "CustomerName", "MaterialCode", "StockSurplusQuantity", "KeepsStockRack"))
        Assert.Equal("測試工業", s.Texts("CompanyText"))
        Assert.Equal("客戶: 客戶A 品號: P01 ~ P03", s.Texts("FindText"))
    End Sub

    <Fact>
    Public Sub 標準送貨單_shows_the_note_with_the_customers_delivery_details()
        Given(銷貨, 銷貨明細,
              "Insert Into D003_CustomerManagement_Main Values ('客戶A', '客戶A股份有限公司'), ('客戶B', '客戶B企業社')",
              "Insert Into D003_CustomerManagement_Details Values ('客戶A', '分廠', '李四', '台中市2號', '林小姐', '04-777'), ('客戶A', '總廠', '王小明', '新竹市1號', '陳先生', '03-555')")
        Dim s = Run(Sub(f) f.列印標準送貨單("S1"))
        ' S1's two lines are numbered 1 and 2 in item order, and S2, the other delivery, does not
        ' appear.
        Assert.Equal({"1|S1|產品X|3|10|30", "2|S1|產品Y|1|4|4"}, Cells(s, "ItemNo", "DeliveryNo", "ProductName", "ApplyQuantity", "UnitPrice", "SubTotal"))
        ' Text1 to Text5 come from the 總廠 row, the place stored with S1, not from 客戶A's 分廠 row.
        ' TelLab has no space after the colon, but FaxLab has one.
        Assert.Equal({"測試工業", "王小明", "新竹市1號", "陳先生", "03-555", "客戶A股份有限公司", "台北市測試路1號", "Tel:02-1234", "Fax: 02-5678"},
                     {"CompanyText", "Text1", "Text2", "Text4", "Text5", "CustomerFullName", "AdressLab", "TelLab", "FaxLab"}.Select(Function(n) s.Texts(n)))
    End Sub

    <Fact>
    Public Sub 物料出入庫報表_filters_by_type_and_material_range()
        Given("Insert Into D008_MaterialStock_Main Values ('W1', '入库', '2024/07/01'), ('W2', '报废', '2024/07/02'), ('W3', '报废', '2024/07/03')",
              "Insert Into D008_MaterialStock_Details Values ('W1', 'B02', '銅線', 3, 'm', 2, '倉2', '進料'), ('W2', 'B02', '銅線', 1, 'm', 2, '倉2', '損壞'), ('W3', 'B03', '鋁板', 1, '片', 5, '倉1', '')")
        ' Asking for 報廢 finds rows stored as 报废. W3 is also 报废, but its material B03 lies past the
        ' upper bound B02; the lower bound is the empty string.
        Dim s = Run(Sub(f) f.列印物料出入庫報表("'2024/01/01'", "'2024/12/31'", "報廢", "", "B02", 0))
        Assert.Equal({"1|W2|报废|B02|銅線|1|m|2|倉2|損壞"}, Cells(s, "ItemTs", "MaterialStockNo", "StockType", "MaterialNo", "MaterialName", "Quantity", "Unit", "UnitPrice", "StockPlace", "Explain1"))
        Assert.Equal("測試工業", s.Texts("CompanyText"))
        Assert.Equal("'2024/01/01' ~ '2024/12/31'  類別: 報廢", s.Texts("FindText"))
    End Sub

    <Fact>
    Public Sub 物料庫存餘額表_shows_one_vendors_materials_in_stock_by_name()
        Given(物料)
        Dim s = Run(Sub(f) f.列印物料庫存餘額表("廠商A", "B01", "B04", "物料名稱", False, 1))
        ' B02 (銅線) comes before B01 (鋼材) when sorted by 物料名稱.
        Assert.Equal({"B02|原料|銅線|2|m|倉2|乙", "B01|原料|鋼材|5|kg|倉1|甲"}, Cells(s, "MaterialNo", "MaterialType", "MaterialName", "MaterialRemainingSum", "Unit", "StockPlace", "Explain"))
        Assert.Equal("測試工業", s.Texts("CompanyText"))
        Assert.Equal("廠商: 廠商A 物料代號: B01 ~ B04", s.Texts("FindText"))
    End Sub

    <Fact>
    Public Sub 應付明細表_shows_each_receipt_then_its_detail_rows()
        Given(進貨, 進貨明細)
        Dim s = Run(Sub(f) f.列印應付明細表("2024/01", "2024/12", "大同"))
        ' Each 大同 receipt row (items 1 and 4) carries its totals, for example 100 + 5 tax = 105,
        ' with 0 remaining and empty detail columns. Its detail rows (2, 3, 5) repeat only
        ' FactoryName. ItemNo counts across both kinds of row, and R4 (2025/01) falls outside the
        ' months.
        Assert.Equal({"1|R1|大同|100|5|105|0|||||", "2||大同|||||M01|螺絲|10|2.5|25", "3||大同|||||M02|螺帽|10|7.5|75", "4|R3|大同|7|0|7|0|||||", "5||大同|||||M04|銅線|1|7|7"},
                     Cells(s, "ItemNo", "PurchaseControlNo1", "FactoryName", "SumTtotal", "TaxAmount", "SumPayable", "ReversesRemainingSum", "MaterialNo", "MaterialName", "Quantity", "UnitPrice", "SubTotal"))
        Assert.Equal("測試工業", s.Texts("CompanyText"))
        Assert.Equal("月份: 2024/01 ~ 2024/12", s.Texts("FindText"))
    End Sub

    <Fact>
    Public Sub 應付明細表1_shows_one_joined_row_per_detail_line()
        ' The added R3 line has no UnitPrice or SubTotal, and the expected row shows both as 0.
        Given(進貨, 進貨明細, "Insert Into D011_PurchaseControl_Details (PurchaseControlNo, ItemNo, MaterialNo, MaterialName, Quantity) Values ('R3', 2, 'M09', '樣品', 1)")
        Dim s = Run(Sub(f) f.列印應付明細表1("2024/01", "2024/12", "大同"))
        Assert.Equal({"R1|大同|105|M01|螺絲|10|2.5|25", "R1|大同|105|M02|螺帽|10|7.5|75", "R3|大同|7|M04|銅線|1|7|7", "R3|大同|7|M09|樣品|1|0|0"},
                     Cells(s, "PurchaseControlNo", "FactoryName", "SumPayable", "MaterialNo", "MaterialName", "Quantity", "UnitPrice", "SubTotal").OrderBy(Function(c) c))
        Assert.Equal("測試工業", s.Texts("CompanyText"))
        Assert.Equal("月份: 2024/01 ~ 2024/12", s.Texts("FindText"))
    End Sub

    <Fact>
    Public Sub CreateDataView_shows_and_returns_the_rows_of_the_callers_SQL()
        Given(採購, 採購明細)
        Dim View As DataView = Nothing
        ' CreateDataView runs the caller's SQL through SqlServerName, which Given pointed at the
        ' local listener. The rows shown in the viewer must equal those in the returned view.
        Dim s = Run(Sub(f) View = f.CreateDataView("Select PurchaseNo, MaterialNo, Quantity From D010_PurchaseManagement_Details Where PurchaseNo = 'P1' Order By MaterialNo", "明細"))
        Assert.Equal({"P1|M01|10", "P1|M02|5"}, Cells(s, "PurchaseNo", "MaterialNo", "Quantity"))
        Assert.Equal({"P1|M01|10", "P1|M02|5"}, View.Cast(Of DataRowView)().Select(Function(r) String.Join("|", r.Row.ItemArray)))
        ' Quantity comes back as Decimal, not as text, so numeric columns keep their type on the
        ' way through the listener.
        Assert.Equal(GetType(Decimal), View.Table.Columns("Quantity").DataType)
    End Sub
End Class
