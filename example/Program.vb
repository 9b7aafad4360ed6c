Imports DevExpress.XtraReports.UI
Imports Fennoren.InternalSales.Transaction
Imports Fennoren.Shopaid.Interfaces

''' <summary>
''' Plays the web application that loads the print: hosts ASP.NET over this folder (web.config,
''' bin/ and the terms files) and writes one bill's invoice as text.
''' Arguments: store code, bill date (yyyy-MM-dd), series, number.
''' </summary>
Public Module Program
    Public Sub Main(ByVal args As String())
        Dim siteDir As String = Path.GetDirectoryName(AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar))
        Dim host = CType(ApplicationHost.CreateApplicationHost(GetType(PrintHost), "/", siteDir), PrintHost)
        Console.Write(host.Print(CInt(args(0)), Date.Parse(args(1)), args(2), CInt(args(3))))
    End Sub
End Module

''' <summary>Runs in the web site's application domain.</summary>
Public Class PrintHost
    Inherits MarshalByRefObject

    ''' <summary>Prints the bill inside a request and returns the report's text.</summary>
    Public Function Print(ByVal storeCode As Integer, ByVal billDate As Date, ByVal series As String, ByVal number As Integer) As String
        HttpContext.Current = New HttpContext(New SimpleWorkerRequest("print.aspx", "", New StringWriter()))
        Dim plugin As IISPrint = New IxviBex()
        plugin.StoreCode = storeCode
        plugin.TransactionDate = billDate
        plugin.TransactionSeries = series
        plugin.TransactionNumber = number
        Dim report = CType(plugin.CreatePrint(), XtraReport)
        Using text As New MemoryStream()
            report.ExportToText(text)
            Return Encoding.UTF8.GetString(text.ToArray())
        End Using
    End Function
End Class
