' Stands in for the Crystal Reports viewer (CrystalDecisions.Windows.Forms.CrystalReportViewer): only the
' member the client calls. Plain: it shows the report's text objects in text boxes and its rows in a grid.
Namespace CrystalDecisions.Windows.Forms

    Public Class CrystalReportViewer
        Inherits UserControl

        Private objSource As Object

        Public Property ReportSource As Object
            Get
                Return objSource
            End Get
            Set(ByVal value As Object)
                objSource = value
                Controls.Clear()
                Dim rd As CrystalReports.Engine.ReportDocument = TryCast(value, CrystalReports.Engine.ReportDocument)
                If rd Is Nothing Then Return
                Controls.Add(New DataGridView With {.Name = "dgvRecords", .Dock = DockStyle.Fill, .ReadOnly = True,
                    .AllowUserToAddRows = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells, .DataSource = rd.Records()})
                For Each obj As CrystalReports.Engine.TextObject In rd.ReportDefinition.ReportObjects.OfType(Of CrystalReports.Engine.TextObject)().Reverse()
                    Dim txt As New TextBox With {.Name = obj.Name, .Text = obj.Text, .ReadOnly = True, .Multiline = True, .Dock = DockStyle.Top}
                    txt.Height = (txt.Lines.Length + 1) * txt.Font.Height
                    Controls.Add(txt)
                Next
            End Set
        End Property

    End Class

End Namespace
