'每個報表工作一個測試: 經由 Frm_DeliveryReport2 讀取測試寫入的資料, 檢查檢視器顯示的列與文字物件
Public Class ReportJobTests

    <Fact>
    Public Sub 進貨明細表_shows_one_vendors_receipts()
        Given("Insert Into D011_PurchaseControl_Main (PurchaseControlNo, PurchaseControlDate, CreateDate, FactoryName) Values ('R1', '2024/03/01', '2024/03/01', '大同'), ('R2', '2024/03/02', '2024/03/02', '聲寶'), ('R3', '2025/01/02', '2025/01/02', '大同')",
              "Insert Into D011_PurchaseControl_Details (PurchaseControlNo, ItemNo, MaterialName, Quantity, Unit, UnitPrice, SubTotal) Values ('R1', 1, '螺絲', 10, '個', 2.5, 25), ('R2', 1, '鐵板', 2, '片', 100, 200), ('R3', 1, '螺帽', 1, '個', 1, 1)")
        Dim s = Run(Sub(f) f.列印進貨明細表("2024/01/01", "2024/12/31", "大同"))
        Assert.Equal({"R1"}, s.Column("PurchaseControlNo1"))
        Assert.Equal({"螺絲|10|個|2.5|25"}, s.Rows.Select(Function(r) String.Join("|", r("MaterialName"), r("Quantity"), r("Unit"), r("UnitPrice"), r("SubTotal"))))
        Assert.Equal("測試工業", s.Texts("CompanyText"))
        Assert.Equal("2024/01/01 ~ 2024/12/31廠商: 大同", s.Texts("FindText"))
    End Sub

End Class
