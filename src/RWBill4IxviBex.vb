Imports Fennoren.Web.Help
Imports Fennoren.ShopaidInterfaces
Imports Fennoren.InternalSales.Reports
Imports System.Drawing.Printing
Imports DevExpress.XtraPrinting
Imports Fennoren.Web.Util4ISPrint

Public Class RWBill4IxviBex
    Private TQty As Double = 0
    Private Sub cellQty_AfterPrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles cellQty.AfterPrint
        Try
            ' Val gives 0 for non-numeric text.
            TQty = TQty + Val(cellQty.Text)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Group footer prints after all detail rows, so TQty holds their sum; quantities 2 and 3.5
    ''' show "5.50". TQty then starts again for the next group or rendering.
    ''' </summary>
    Private Sub cellTotalQty_BeforePrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles cellTotalQty.BeforePrint
        Try
            cellTotalQty.Text = Format(TQty, "FIXED")
            TQty = 0
        Catch ex As Exception

        End Try
    End Sub
End Class
