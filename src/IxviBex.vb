' Assembles a printable invoice as an RWBill4IxviBex report from bill header, line detail, tax
' breakup and store records fetched from the database. CreatePrint reads only the store code,
' transaction date, series and number held in the Print_* fields. It opens one shared connection,
' fetches the header and detail XML and checks that each is well formed, then looks up the issuing
' store and, when the header carries a nonzero customer code, the receiving store. It fills the
' report's text cells and totals, binds the detail DataSet as the row source, and loads a terms
' RTF file from the web application's folder. Any failure is rethrown with the last stage marker
' reached, and the connection and parameter table are released either way.
Imports Fennoren.Web.Help
Imports Fennoren.Shopaid.Interfaces
Imports Fennoren.Web.Util4ISPrint
Imports System.Data.Common
Imports System.Text
Imports System.Xml
Imports System.IO
Imports Image = System.Drawing.Image
Imports Fennoren.Shopaid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI

''' <summary>
''' Builds the stock transfer invoice as a RWBill4IxviBex report. The caller sets the interface
''' properties first, then calls CreatePrint.
''' </summary>
Public Class IxviBex
    Implements IISPrint

#Region "Private Variables"

#Region "Print Interface Variables"
    ''' <summary>
    ''' Backing fields for the IISPrint properties below. CreatePrint reads only the store code,
    ''' date, number and series.
    ''' </summary>
    Private Print_StoreCode As Integer
    Private Print_TerminalNumber As Integer
    Private Print_TransactionDate As Date
    Private Print_TransactionNumber As Integer
    Private Print_TransactionSeries As String
    Private Print_Type As String
    Private Print_FilePath As String
    Private Print_Mode As String
    Private Print_ImagePath As String
#End Region

    ''' <summary>
    ''' Opened at the start of CreatePrint and closed in its Finally block, so it is open only for
    ''' the length of one call.
    ''' </summary>
    Private Con As DbConnection
    ''' <summary>
    ''' Rebuilt before each database call and cleared in Finally. A fresh Hashtable is needed each
    ''' time because Hashtable.Add throws on a key that is already present.
    ''' </summary>
    Private ParamTable As Hashtable
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Function to CreatePrint
    ''' </summary>
    ''' <returns>Object</returns>
    ''' <remarks></remarks>
    Public Function CreatePrint() As Object Implements IISPrint.CreatePrint
        ' Stage marker that is raised as the method advances. The Catch block appends it to the
        ' rethrown message, so a failure after stage 8 reads "... Errorcheck - 8". The values jump
        ' from 12 to 15.
        Dim strErrorCheck As String = "1"
        Try
            Con = Helper.GetConnection()
            If Con.State <> ConnectionState.Open Then Con.Open()

            strErrorCheck = "2"
            Dim storeAddress As New StringBuilder()
            Dim costumerAddress As New StringBuilder()
            Dim strIPONo As String
            Dim strStoreBrandName As String
            Dim strCustomerBrandName As String
            Dim strStatoryMessage As String = ""

            ParamTable = New Hashtable
            ParamTable.Add("BDate", Print_TransactionDate)
            ParamTable.Add("BSeries", Print_TransactionSeries)
            ParamTable.Add("BNumber", Print_TransactionNumber)
            ParamTable.Add("SCode", Print_StoreCode)

            ' The series and number are joined without a separator, so series "A" and number 125
            ' give "A125". The result is shown later as the document number.
            Dim BillNo As String = Print_TransactionSeries & Print_TransactionNumber
            ' The header is returned as a string. A successful result contains a BillInfo element;
            ' otherwise the text is treated as an error message and checked further down.
            strStatoryMessage = ISBillHelper.GetBillCopyHeader4Print(Con, ParamTable)


            strErrorCheck = "3"
            ParamTable = New Hashtable
            ParamTable.Add("BDate", Print_TransactionDate)
            ParamTable.Add("BSeries", Print_TransactionSeries)
            ParamTable.Add("BNumber", Print_TransactionNumber)
            ParamTable.Add("SCode", Print_StoreCode)

            Dim strquantityprecision As String
            Dim strrateprecision As String

            ' Precision options are read per store and turned into format strings for the rate and
            ' quantity columns. When the helper returns Nothing, a precision of 2 is used instead.
            strquantityprecision = Helper.GetPrecision4FormatFnc(CInt(Helper.GetOptionValue4ParamKey("Precision4Quantity", Print_StoreCode, Con, Nothing)))
            If strquantityprecision Is Nothing Then
                strquantityprecision = Helper.GetPrecision4FormatFnc(2)
            End If

            strrateprecision = Helper.GetPrecision4FormatFnc(CInt(Helper.GetOptionValue4ParamKey("Precision", Print_StoreCode, Con, Nothing)))
            If strrateprecision Is Nothing Then
                strrateprecision = Helper.GetPrecision4FormatFnc(2)
            End If

            Dim strProductDetails As String
            ' The detail XML comes back already formatted with the rate and quantity precisions,
            ' which is why those are resolved first.
            strProductDetails = ISBillHelper.GetBillCopyDetail4Print(Con, ParamTable, strrateprecision, strquantityprecision)

            strErrorCheck = "4"
            Dim xdcBillCopyHeader As XmlDocument
            ' Any reply without a BillInfo element is taken to be an error text. It is thrown
            ' together with the procedure name and the bill keys so the failing bill can be
            ' identified.
            If strStatoryMessage.Contains("<BillInfo>") = True Then
                xdcBillCopyHeader = New XmlDocument()
                xdcBillCopyHeader.LoadXml(strStatoryMessage)
            Else
                Throw New ApplicationException(strStatoryMessage & " - ssp_BillCopyHeader4Print - " & Print_TransactionDate & " - " & Print_TransactionNumber & " - " & Print_StoreCode)
            End If

            Dim XMLDCBillCopyDetails As XmlDocument

            If strProductDetails.Contains("<BillInfo>") = True Then
                XMLDCBillCopyDetails = New XmlDocument()
                XMLDCBillCopyDetails.LoadXml(strProductDetails)
            Else
                Throw New ApplicationException(strProductDetails & " - ssp_BillCopyDetail4Print")
            End If


            strErrorCheck = "5"
            'Create a new Dataset
            Dim Reader As StringReader = New StringReader(strProductDetails)
            ' The DataSet is filled from the detail XML string and not from the connection, so it
            ' stays usable after the connection is closed in Finally.
            Dim ds As New DataSet("Products")

            'Read data to from XML to the Dataset
            ds.ReadXml(Reader)

            Dim nBillHeaderDetails As XmlNode
            ' The BillHeader element supplies TransId, CustomerCode, BillDate and the amount
            ' attributes read further down.
            nBillHeaderDetails = xdcBillCopyHeader.DocumentElement.SelectSingleNode("//BillInfo/BillHeader")

            '*************** Filling The Tax BreakUp Details *************

            Dim dsTax As New DataSet()

            'Get the Tax BreakUp Dataset
            ParamTable = New Hashtable
            ParamTable.Add("BDate", Print_TransactionDate)
            ParamTable.Add("BSeries", Print_TransactionSeries)
            ParamTable.Add("BNumber", Print_TransactionNumber)
            ParamTable.Add("SCode", Print_StoreCode)
            ' The tax breakup rows are loaded into dsTax. Their Description and TaxAmount columns
            ' become the single-line breakup text near the end of the method.
            Helper.GetResult(Con, ParamTable, "ssp_GetTaxBreakup4WSBillPrint", True, Nothing, dsTax, Nothing, Nothing)
            strErrorCheck = "6"
            'Get the Store detail of bill and set them
            Dim strStoreDetails = Helper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", StoreCode)
            Dim xmlDcStoreDetails As XmlDocument

            If strStoreDetails.Contains("<StoreDetails>") = True Then
                xmlDcStoreDetails = New XmlDocument()
                xmlDcStoreDetails.LoadXml(strStoreDetails)
            Else
                '' Case where a stored procedure failed to produce desired result.
                Throw New ApplicationException(strStoreDetails & "-ssp_GetStoreDetails4PrintOut")
            End If

            strErrorCheck = "7"
            Dim strStoreDetail As XmlNode
            strStoreDetail = xmlDcStoreDetails.SelectSingleNode("//StoreDetails/Store")

            strErrorCheck = "8"
            ' The brand name is preferred for the printed store name; an empty StoreBrandName
            ' falls back to StoreName.
            If strStoreDetail.Attributes("StoreBrandName").Value <> "" Then
                strStoreBrandName = strStoreDetail.Attributes("StoreBrandName").Value
            Else
                strStoreBrandName = strStoreDetail.Attributes("StoreName").Value
            End If
            Dim strcityName As String = strStoreDetail.Attributes("CityName").Value
            '************************ Calling Report Root ****************
            strErrorCheck = "9"
            Dim rptBill As New RWBill4IxviBex()

            ' The attribute string is compared with a number here. The TransId value selects which
            ' store option supplies the invoice heading.
            If (nBillHeaderDetails.Attributes("TransId").Value = 56) Then
                strStatoryMessage = Helper.GetOptionValue4ParamKey("ISRPrintHeaderMsg1", StoreCode, Con, Nothing)
            Else
                strStatoryMessage = Helper.GetOptionValue4ParamKey("ISPrintHeaderMsg1", StoreCode, Con, Nothing)
            End If

            ' An empty option value falls back to the fixed heading text.
            If strStatoryMessage <> "" Then
                rptBill.HeaderMsg.Text = strStatoryMessage
            Else
                rptBill.HeaderMsg.Text = "TAX / CST INVOICE"
            End If


            rptBill.cellStoreBrandName.Text = strStoreBrandName

            ' Only non-empty address, contact and CST fields are added. The city-pincode line and
            ' the TIN line are always written, and TIN is printed with a blank value when absent.
            storeAddress.Append(strStoreDetail.Attributes("StoreName").Value & vbCrLf)
            If strStoreDetail.Attributes("Address1").Value <> "" Then
                storeAddress.Append(strStoreDetail.Attributes("Address1").Value & "," & vbCrLf)
            End If
            If strStoreDetail.Attributes("Address2").Value <> "" Then
                storeAddress.Append(strStoreDetail.Attributes("Address2").Value & "," & vbCrLf)
            End If
            If strStoreDetail.Attributes("Address3").Value <> "" Then
                storeAddress.Append(strStoreDetail.Attributes("Address3").Value & "," & vbCrLf)
            End If
            storeAddress.Append(strcityName & " - " & strStoreDetail.Attributes("Pincode").Value & vbCrLf)

            If strStoreDetail.Attributes("Email").Value <> "" Then
                storeAddress.Append("E-mail : " & strStoreDetail.Attributes("Email").Value & vbCrLf)
            End If
            If strStoreDetail.Attributes("LandLine").Value <> "" Then
                storeAddress.Append("Phone : " & strStoreDetail.Attributes("LandLine").Value & vbCrLf)
            End If
            If strStoreDetail.Attributes("Fax").Value <> "" Then
                storeAddress.Append("Fax : " & strStoreDetail.Attributes("Fax").Value & vbCrLf)
            End If
            If strStoreDetail.Attributes("TINNumber").Value <> "" Then
                storeAddress.Append("TIN : " & strStoreDetail.Attributes("TINNumber").Value & vbCrLf)
            Else
                storeAddress.Append("TIN :  " & vbCrLf)
            End If

            If strStoreDetail.Attributes("CSTNumber").Value <> "" Then
                storeAddress.Append("CST : " & strStoreDetail.Attributes("CSTNumber").Value & vbCrLf)
            End If
            rptBill.CellStoreAddress.Text = storeAddress.ToString()

            strErrorCheck = "10"
            ' Val turns a missing or non-numeric code into 0, so such a bill skips the customer
            ' block. The customer lookup reuses strStoreDetail and strcityName, which is safe only
            ' because the store address has already been built from them.
            If Val(nBillHeaderDetails.Attributes("CustomerCode").Value) <> 0 Then
                'Get the Costumer detail of bill and set them

                strStoreDetails = Helper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", nBillHeaderDetails.Attributes("CustomerCode").Value)

                If strStoreDetails.Contains("<StoreDetails>") = True Then
                    xmlDcStoreDetails = New XmlDocument()
                    xmlDcStoreDetails.LoadXml(strStoreDetails)
                Else
                    '' Case where a stored procedure failed to produce desired result.
                    Throw New ApplicationException(strStoreDetails & "-ssp_GetStoreDetails4PrintOut")
                End If
                strErrorCheck = "11"
                strStoreDetail = xmlDcStoreDetails.SelectSingleNode("//StoreDetails/Store")
                strcityName = strStoreDetail.Attributes("CityName").Value
            End If

            ' Shares the condition above, so strStoreDetail here always holds the customer's
            ' record.
            If Val(nBillHeaderDetails.Attributes("CustomerCode").Value) <> 0 Then


                If strStoreDetail.Attributes("StoreBrandName").Value <> "" Then
                    strCustomerBrandName = strStoreDetail.Attributes("StoreBrandName").Value
                Else
                    strCustomerBrandName = strStoreDetail.Attributes("StoreName").Value
                End If
                rptBill.cellCustomerName.Text = strCustomerBrandName
                costumerAddress.Append(strStoreDetail.Attributes("StoreName").Value & vbCrLf)
                If strStoreDetail.Attributes("Address1").Value <> "" Then
                    costumerAddress.Append(strStoreDetail.Attributes("Address1").Value & "," & vbCrLf)
                End If
                If strStoreDetail.Attributes("Address2").Value <> "" Then
                    costumerAddress.Append(strStoreDetail.Attributes("Address2").Value & "," & vbCrLf)
                End If
                If strStoreDetail.Attributes("Address3").Value <> "" Then
                    costumerAddress.Append(strStoreDetail.Attributes("Address3").Value & "," & vbCrLf)
                End If
                ' Unlike the store block, the city-pincode line is dropped when the customer's
                ' city is empty.
                If strcityName <> "" Then
                    costumerAddress.Append(strcityName & " - " & strStoreDetail.Attributes("Pincode").Value & vbCrLf)
                End If
                If strStoreDetail.Attributes("Email").Value <> "" Then
                    costumerAddress.Append("E-mail : " & strStoreDetail.Attributes("Email").Value & vbCrLf)
                End If
                If strStoreDetail.Attributes("LandLine").Value <> "" Then
                    costumerAddress.Append("Phone : " & strStoreDetail.Attributes("LandLine").Value & vbCrLf)
                End If
                If strStoreDetail.Attributes("Fax").Value <> "" Then
                    costumerAddress.Append("Fax : " & strStoreDetail.Attributes("Fax").Value & vbCrLf)
                End If
                If strStoreDetail.Attributes("TINNumber").Value <> "" Then
                    costumerAddress.Append("TIN : " & strStoreDetail.Attributes("TINNumber").Value & vbCrLf)
                Else
                    costumerAddress.Append("TIN : " & vbCrLf)
                End If
                If strStoreDetail.Attributes("CSTNumber").Value <> "" Then
                    costumerAddress.Append("CST : " & strStoreDetail.Attributes("CSTNumber").Value & vbCrLf)
                End If
                rptBill.cellCusAddress.Text = costumerAddress.ToString()
            End If

            strIPONo = ""
            Dim strIPODate As String = ""
            strErrorCheck = "12"
            Dim rowCount As Double
            ' The real item count is captured before blank rows are added, so the total-items cell
            ' is not inflated by padding.
            rowCount = ds.Tables(0).Rows.Count
            Dim objProduct As Object
            ' The first row with an IndentNumber above zero supplies the reference number and
            ' date. When no row has one, both labels print with empty values.
            For Each objProduct In ds.Tables(0).Rows
                If Val(objProduct("IndentNumber")) > 0 Then
                    strIPONo = objProduct("IndentSeries") & objProduct("IndentNumber")
                    strIPODate = objProduct("IndentDate")
                    Exit For
                End If
            Next
            rptBill.CellIPONo.Text = "Ref.IPONumber : " & strIPONo
            rptBill.cellRefIPODate.Text = "Ref.IPODate : " & strIPODate
            ' Blank rows are added to fill out the item grid. With 6 items the loop adds 9 rows,
            ' giving 15. With 15 to 19 items the range 1 To 15 - rowCount is empty and nothing is
            ' added.
            If rowCount < 20 Then
                Dim drProduct As DataRow
                For i As Integer = 1 To 15 - rowCount
                    drProduct = ds.Tables(0).NewRow()
                    ds.Tables(0).Rows.Add(drProduct)
                Next
            End If

            strErrorCheck = "15"
            'Print the Bill
            rptBill.CellDCNo.Text = "NO : " & BillNo
            rptBill.CellDate.Text = "Date : " & nBillHeaderDetails.Attributes("BillDate").Value
            ' The report and every cell binding point at the same ds, so the bound columns come
            ' from the DataSet's Products table.
            rptBill.DataSource = ds
            rptBill.DataMember = "Products"

            rptBill.cellSlNo.DataBindings.Add("Text", ds, "Products.SNo")
            rptBill.cellProductCode.DataBindings.Add("Text", ds, "Products.ProductCode")
            rptBill.cellProductName.DataBindings.Add("Text", ds, "Products.ProductName")
            rptBill.cellQty.DataBindings.Add("Text", ds, "Products.QuantityPB")
            rptBill.cellUnits.DataBindings.Add("Text", ds, "Products.UnitsPB")
            rptBill.celltax.DataBindings.Add("Text", ds, "Products.Tax")
            rptBill.cellRate.DataBindings.Add("Text", ds, "Products.Rate")
            rptBill.cellAmount.DataBindings.Add("Text", ds, "Products.GrossAmount")

            strErrorCheck = "16"
            ' Pairs are joined into one line, so rows (VAT 5%, 50) and (CST 2%, 20) print as "VAT
            ' 5% = 50  CST 2% = 20  ".
            If dsTax.Tables(0).Rows.Count > 0 Then
                Dim strTaxBreak As String = ""
                Dim dr As DataRow
                For Each dr In dsTax.Tables(0).Rows
                    strTaxBreak = strTaxBreak & dr("Description") & " = " & dr("TaxAmount") & "  "
                Next
                rptBill.lblTaxBreakUp.Text = strTaxBreak
            End If

            rptBill.celltotItems.Text = rowCount.ToString()
            ' The printed total is the gross amount less the round-off. GrossAmount 1050.40 and
            ' ROD 0.40 give "1050.00", because the "FIXED" format keeps two decimals.
            rptBill.CellTotalAmount.Text = Format(Val(nBillHeaderDetails.Attributes("GrossAmount").Value) - Val(nBillHeaderDetails.Attributes("ROD").Value), "FIXED")
            ' The amount in words is built from BillAmount, which is also the figure in cellTotal.
            rptBill.CellAmountInWords.Text = Helper.AmountInWords(nBillHeaderDetails.Attributes("BillAmount").Value) & "."
            rptBill.CellTaxAmt1.Text = Format(Val(nBillHeaderDetails.Attributes("TotalVAT").Value), "FIXED")
            rptBill.cellrod.Text = Format(Val(nBillHeaderDetails.Attributes("ROD").Value), "FIXED")
            rptBill.cellTotal.Text = Format(Val(nBillHeaderDetails.Attributes("BillAmount").Value), "FIXED")
            rptBill.lblForStoreBrand.Text = "For " & strStoreBrandName

            strErrorCheck = "17"
            ' MapPath needs a current HTTP request. A store-specific file named after the store
            ' code (for example 104.rtf) takes precedence over Terms.rtf, and when neither exists
            ' the terms control is left as designed.
            If File.Exists(System.Web.HttpContext.Current.Request.MapPath("/shopaid/billpages/internalbills/" & Print_StoreCode & ".rtf")) Then
                rptBill.XrRTFTerms.LoadFile(System.Web.HttpContext.Current.Request.MapPath("/shopaid/billpages/internalbills/" & Print_StoreCode & ".rtf"))
            ElseIf File.Exists(System.Web.HttpContext.Current.Request.MapPath("/shopaid/billpages/internalbills/Terms.rtf")) Then
                rptBill.XrRTFTerms.LoadFile(System.Web.HttpContext.Current.Request.MapPath("/shopaid/billpages/internalbills/Terms.rtf"))
            End If

            strErrorCheck = "18"
            Return rptBill
        Catch ex As Exception
            ' Every failure, including the ApplicationExceptions thrown above, is wrapped again
            ' with the stage marker. The original exception is not kept as the inner exception.
            Throw New ApplicationException(ex.Message & " Errorcheck - " & strErrorCheck)
        Finally
            ' This also runs on success. The returned report depends only on ds and its own text,
            ' so closing the connection here does not affect it.
            If Not Con Is Nothing Then Con.Close()
            If Not ParamTable Is Nothing Then ParamTable.Clear()
        End Try
    End Function
#End Region

#Region "Print Interface Properties"

    Public Property FilePath() As String Implements IISPrint.FilePath
        Get
            Return Print_FilePath
        End Get
        Set(ByVal Value As String)
            Print_FilePath = Value
        End Set
    End Property

    Public Property Mode() As String Implements IISPrint.Mode
        Get
            Return Print_Mode
        End Get
        Set(ByVal Value As String)
            Print_Mode = Value
        End Set
    End Property

    ''' <summary>
    ''' CreatePrint uses this value for the bill keys, the precision options, the store lookup and
    ''' the terms file name.
    ''' </summary>
    Public Property StoreCode() As Integer Implements IISPrint.StoreCode
        Get
            Return Print_StoreCode
        End Get
        Set(ByVal Value As Integer)
            Print_StoreCode = Value
        End Set
    End Property

    Public Property TerminalNumber() As Integer Implements IISPrint.TerminalNumber
        Get
            Return Print_TerminalNumber
        End Get
        Set(ByVal Value As Integer)
            Print_TerminalNumber = Value
        End Set
    End Property

    Public Property TransactionDate() As Date Implements IISPrint.TransactionDate
        Get
            Return Print_TransactionDate
        End Get
        Set(ByVal Value As Date)
            Print_TransactionDate = Value
        End Set
    End Property

    Public Property TransactionNumber() As Integer Implements IISPrint.TransactionNumber
        Get
            Return Print_TransactionNumber
        End Get
        Set(ByVal Value As Integer)
            Print_TransactionNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Concatenated with TransactionNumber to form the printed document number.
    ''' </summary>
    Public Property TransactionSeries() As String Implements IISPrint.TransactionSeries
        Get
            Return Print_TransactionSeries
        End Get
        Set(ByVal Value As String)
            Print_TransactionSeries = Value
        End Set
    End Property

    Public Property [Type]() As String Implements IISPrint.Type
        Get
            Return Print_Type
        End Get
        Set(ByVal Value As String)
            Print_Type = Value
        End Set
    End Property


#End Region

End Class
