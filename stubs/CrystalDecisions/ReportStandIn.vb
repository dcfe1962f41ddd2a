' Stand-in for the Crystal Reports runtime (CrystalDecisions.CrystalReports.Engine and
' CrystalDecisions.Windows.Forms). It is not a renderer: a report keeps its text objects and
' the table handed to SetDataSource, and the viewer shows the text objects as labels over a
' read-only grid of the rows, so that a person sees what a report job computed.

Namespace CrystalDecisions.CrystalReports.Engine

    Public Class TextObject
        Public Property Name As String
        Public Property Text As String = ""
    End Class

    Public Class ReportObjects
        Private ReadOnly Objects As New List(Of TextObject)

        Friend Sub Add(ByVal Item As TextObject)
            Objects.Add(Item)
        End Sub

        '名稱不在報表中時傳回 Nothing
        Default Public ReadOnly Property Item(ByVal Name As String) As TextObject
            Get
                Return Objects.Find(Function(o) o.Name = Name)
            End Get
        End Property

        Friend ReadOnly Property All As List(Of TextObject)
            Get
                Return Objects
            End Get
        End Property
    End Class

    Public Class ReportDefinition
        Public ReadOnly Property ReportObjects As New ReportObjects
    End Class

    Public Class ReportDocument
        Public ReadOnly Property ReportDefinition As New ReportDefinition
        Friend Property Table As DataTable

        Public Sub SetDataSource(ByVal DataSource As DataTable)
            Table = DataSource
        End Sub

        Public Sub SetDataSource(ByVal DataSource As DataSet)
            ' Only the first table of a DataSet is kept, and an empty DataSet leaves no rows.
            ' Crystal Reports instead binds each table of the set to the report's tables.
            Table = If(DataSource.Tables.Count > 0, DataSource.Tables(0), Nothing)
        End Sub

        '此替代品不連線資料庫: 資料只來自 SetDataSource
        Public Sub SetDatabaseLogon(ByVal User As String, ByVal Password As String)
        End Sub
    End Class

    '型別報表的基底類別: 每個報表宣告它的文字物件名稱
    Public Class ReportClass
        Inherits ReportDocument

        Protected Sub New(ByVal ParamArray TextObjectNames() As String)
            For Each ObjectName In TextObjectNames
                ReportDefinition.ReportObjects.Add(New TextObject With {.Name = ObjectName})
            Next
        End Sub
    End Class

End Namespace

Namespace CrystalDecisions.Windows.Forms

    Public Class CrystalReportViewer
        Inherits UserControl

        Private ReadOnly TextPanel As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        Private ReadOnly Grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True,
            .AllowUserToAddRows = False, .AllowUserToDeleteRows = False}
        Private Source As Object

        Public Sub New()
            Controls.Add(Grid)
            Controls.Add(TextPanel)
        End Sub

        Public Property ActiveViewIndex As Integer
        ''' <summary>
        ''' These formulas are only stored in this stub, and the grid shows every row of the table,
        ''' whereas the Crystal viewer uses them to select records.
        ''' </summary>
        Public Property SelectionFormula As String = ""
        Public Property ViewTimeSelectionFormula As String = ""

        Public Property ReportSource As Object
            Get
                Return Source
            End Get
            Set(ByVal Value As Object)
                Source = Value
                TextPanel.Controls.Clear()
                Dim Report = TryCast(Value, CrystalReports.Engine.ReportDocument)
                If Report Is Nothing Then
                    Grid.DataSource = Nothing
                    Return
                End If
                For Each Item In Report.ReportDefinition.ReportObjects.All
                    TextPanel.Controls.Add(New Label With {.Name = Item.Name, .Text = Item.Text, .AutoSize = True})
                Next
                Grid.DataSource = Report.Table
            End Set
        End Property
    End Class

End Namespace
