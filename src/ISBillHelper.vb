Imports Fennoren.Web.Help

Namespace Global.Fennoren.Web.Util4ISPrint
    ''' <summary>
    ''' Reads a bill for printing. The keys are BDate, BSeries, BNumber and SCode; each reply is the
    ''' procedure's XML, or its error text.
    ''' </summary>
    Public Class ISBillHelper
        Public Shared Function GetBillCopyHeader4Print(ByVal con As DbConnection, ByVal params As Hashtable) As String
            Return GetReply(con, params, "ssp_BillCopyHeader4Print")
        End Function

        ''' <summary>
        ''' Each product's Rate and QuantityPB come formatted with the given Format patterns, such
        ''' as "0.00".
        ''' </summary>
        Public Shared Function GetBillCopyDetail4Print(ByVal con As DbConnection, ByVal params As Hashtable, ByVal ratePrecision As String, ByVal quantityPrecision As String) As String
            Dim reply As String = GetReply(con, params, "ssp_BillCopyDetail4Print")
            If Not reply.Contains("<BillInfo>") Then Return reply

            Dim details As New XmlDocument()
            details.LoadXml(reply)
            For Each product As XmlElement In details.SelectNodes("//BillInfo/Products")
                product.SetAttribute("Rate", Format(Val(product.GetAttribute("Rate")), ratePrecision))
                product.SetAttribute("QuantityPB", Format(Val(product.GetAttribute("QuantityPB")), quantityPrecision))
            Next
            Return details.OuterXml
        End Function

        Private Shared Function GetReply(ByVal con As DbConnection, ByVal params As Hashtable, ByVal procedureName As String) As String
            Dim ds As New DataSet()
            Helper.GetResult(con, params, procedureName, True, Nothing, ds, Nothing, Nothing)
            Return Convert.ToString(ds.Tables(0).Rows(0)(0))
        End Function
    End Class
End Namespace
