Imports Fennoren.InternalSales.Transaction

Public Class ReportTests
    <Fact>
    Public Sub FooterTotalsTheQuantitiesOfThePrintedRows()
        Dim ds As New DataSet()
        Dim products = ds.Tables.Add("Products")
        products.Columns.Add("QuantityPB")
        products.Rows.Add("2")
        products.Rows.Add("3.5")
        products.Rows.Add()
        Dim report As New RWBill4IxviBex()
        report.DataSource = ds
        report.DataMember = "Products"
        report.cellQty.DataBindings.Add("Text", ds, "Products.QuantityPB")

        For Each rendering In {"preview", "print"}
            Using text As New MemoryStream()
                report.ExportToText(text)
                Assert.Contains("Total Qty :     | 5.50 |", Encoding.UTF8.GetString(text.ToArray()))
            End Using
        Next
    End Sub
End Class
