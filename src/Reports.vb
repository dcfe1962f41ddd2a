'報表定義: 每個型別報表宣告呼叫端查詢的文字物件, 版面由報表檢視器顯示
Imports CrystalDecisions.CrystalReports.Engine

''' <summary>
''' Each report class only passes the names of its text objects to the ReportClass constructor. A
''' job that looks up a name not listed here gets no text object for it, and the tests read
''' CompanyText and FindText back from the viewer by these names.
''' </summary>
Public Class P001_CrystalReport
    Inherits ReportClass
    Public Sub New()
        MyBase.New("CompanyText", "FindText")
    End Sub
End Class

Public Class P002_CrystalReport
    Inherits ReportClass
    Public Sub New()
        MyBase.New("CompanyText", "FindText")
    End Sub
End Class

Public Class P003_CrystalReport
    Inherits ReportClass
    Public Sub New()
        MyBase.New("CompanyText", "FindText")
    End Sub
End Class

Public Class P004_CrystalReport
    Inherits ReportClass
    Public Sub New()
        MyBase.New("CompanyText", "FindText")
    End Sub
End Class

Public Class P005_CrystalReport
    Inherits ReportClass
    Public Sub New()
        MyBase.New("CompanyText", "FindText")
    End Sub
End Class

Public Class P006_CrystalReport
    Inherits ReportClass
    Public Sub New()
        MyBase.New("CompanyText", "FindText")
    End Sub
End Class

Public Class P007_CrystalReport
    Inherits ReportClass
    Public Sub New()
        MyBase.New("CompanyText", "FindText")
    End Sub
End Class

Public Class P008_CrystalReport
    Inherits ReportClass
    Public Sub New()
        MyBase.New("CompanyText", "FindText")
    End Sub
End Class

Public Class P009_CrystalReport
    Inherits ReportClass
    Public Sub New()
        MyBase.New("CompanyText", "FindText")
    End Sub
End Class

Public Class P012_CrystalReport
    Inherits ReportClass
    Public Sub New()
        MyBase.New("CompanyText", "FindText")
    End Sub
End Class

Public Class P013_CrystalReport
    Inherits ReportClass
    Public Sub New()
        ' The delivery note lists eight more text objects. Its test expects the consignee,
        ' address, contact and phone/fax of the customer's delivery place in Text1 to Text5, the
        ' customer's full name in CustomerFullName, and the company's address, phone and fax in
        ' the last three.
        MyBase.New("CompanyText", "FindText", "Text1", "Text2", "Text4", "Text5", "CustomerFullName", "AdressLab", "TelLab", "FaxLab")
    End Sub
End Class
