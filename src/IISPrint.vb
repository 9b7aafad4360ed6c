Namespace Global.Fennoren.Shopaid.Interfaces
    ''' <summary>
    ''' A print of the web application. The host sets the bill's keys, then calls CreatePrint for
    ''' the report.
    ''' </summary>
    Public Interface IISPrint
        Function CreatePrint() As Object
        Property FilePath() As String
        Property Mode() As String
        Property StoreCode() As Integer
        Property TerminalNumber() As Integer
        Property TransactionDate() As Date
        Property TransactionNumber() As Integer
        Property TransactionSeries() As String
        Property [Type]() As String
    End Interface
End Namespace
