Imports PrintExample
Imports Fennoren.Web.Help

''' <summary>
''' Loads the schema and bills.sql into the test database, and hosts ASP.NET over this folder, as
''' the example does over its own.
''' </summary>
Public Class PrintFixture
    Public ReadOnly Host As PrintHost

    Public Sub New()
        Dim siteDir As String = Path.GetDirectoryName(Path.GetDirectoryName(New Uri(GetType(PrintFixture).Assembly.CodeBase).LocalPath))
        Using con = Helper.GetConnection(), cmd = con.CreateCommand()
            con.Open()
            cmd.CommandText = File.ReadAllText(Path.Combine(siteDir, "..", "src", "schema.sql")) & File.ReadAllText(Path.Combine(siteDir, "bills.sql"))
            cmd.ExecuteNonQuery()
        End Using
        Host = CType(ApplicationHost.CreateApplicationHost(GetType(PrintHost), "/", siteDir), PrintHost)
    End Sub
End Class

Public Class PrintTests
    Implements IClassFixture(Of PrintFixture)

    Private ReadOnly Host As PrintHost

    Public Sub New(ByVal fixture As PrintFixture)
        Host = fixture.Host
    End Sub

    Private Function Print(ByVal storeCode As Integer, ByVal number As Integer) As String
        Return Host.Print(storeCode, #12/1/2026#, "IS", number)
    End Function

    <Fact>
    Public Sub PrintsTheStockTransferInvoice()
        Dim text As String = Print(1, 1)

        Assert.StartsWith("STOCK TRANSFER" & vbLf, text)
        Assert.Contains("Fresh Mart" & vbLf & "Central Store" & vbCrLf & "1 Main Road," & vbCrLf & "Old Town," & vbCrLf & "Kochi - 682001" & vbCrLf & _
            "E-mail : central@example.com" & vbCrLf & "Phone : 0484 111" & vbCrLf & "TIN :  " & vbCrLf & "CST : CST-1" & vbCrLf, text)
        Assert.Contains("NO : IS1 | Date : 01/12/2026", text)
        Assert.Contains("North Store" & vbLf & "North Store" & vbCrLf & "North Road," & vbCrLf & "Aluva - 683101" & vbCrLf & "Fax : 0484 222" & vbCrLf & "TIN : TIN-2" & vbCrLf, text)
        Assert.Contains("Ref.IPONumber : IPO17 | Ref.IPODate : 28/11/2026", text)
        Assert.Contains("1 | P1 | Rice | 2.00 | KG | VAT 5% | 450.00 | 900.00" & vbLf & "2 | P2 | Soap | 3.50 | PCS | VAT 12.5% | 83.20 | 291.20" & vbLf, text)
        Assert.Equal(13, text.Split({vbLf}, StringSplitOptions.None).Count(Function(line) line = " |  |  |  |  |  |  | "))
        Assert.Contains("Total Items : | 2 | Total Qty :     | 5.50 |  | 1250.50", text)
        Assert.Contains("VAT 12.5% = 36.40  VAT 5% = 23.10  ", text)
        Assert.Contains("TAX | 59.50" & vbLf & "ROD | 0.40" & vbLf & "Net Amount | 1250.50", text)
        Assert.Contains("Rupees One Thousand Two Hundred Fifty and Paise Fifty Only.", text)
        Assert.Contains("For Fresh Mart", text)
        Assert.Contains("Shared terms of transfer.", text)
    End Sub

    <Fact>
    Public Sub ReturnTakesItsHeadingAndWithoutReceivingStoreKeepsTheCustomerCellsEmpty()
        Dim text As String = Print(1, 2)

        Assert.StartsWith("STOCK RETURN" & vbLf, text)
        Assert.Contains("NO : IS2 | Date : 01/12/2026" & vbLf & " | " & vbLf & vbLf & vbLf & "Ref.IPONumber :  | Ref.IPODate : " & vbLf, text)
    End Sub

    <Fact>
    Public Sub StoreWithoutOptionsOrBrandTakesDefaultsItsOwnTermsAndItsPrecision()
        Dim text As String = Print(7, 3)

        Assert.StartsWith("TAX / CST INVOICE" & vbLf, text)
        Assert.Contains("Seven Store" & vbLf & "Seven Store" & vbCrLf, text)
        Assert.Contains("1 | P1 | Rice | 2.000 | KG | VAT 5% | 50.00 | 100.00", text)
        Assert.Contains("For Seven Store", text)
        Assert.Contains("Terms of store seven.", text)
        Assert.DoesNotContain("Shared terms", text)
    End Sub

    <Fact>
    Public Sub FailuresNameTheProcedureAndTheStepReached()
        Dim unknownBill = Assert.Throws(Of ApplicationException)(Function() Print(1, 999))
        Assert.Contains("No such bill - ssp_BillCopyHeader4Print - ", unknownBill.Message)
        Assert.EndsWith("Errorcheck - 4", unknownBill.Message)

        Dim badPrecision = Assert.Throws(Of ApplicationException)(Function() Print(8, 1))
        Assert.EndsWith("Errorcheck - 3", badPrecision.Message)

        Dim unknownStore = Assert.Throws(Of ApplicationException)(Function() Print(1, 5))
        Assert.Equal("No store with code 99-ssp_GetStoreDetails4PrintOut Errorcheck - 10", unknownStore.Message)
    End Sub
End Class
