' Writes a plain-text receipt, 40 columns wide, for one bill into a file named after the bill
' series and number. CreatePrint opens a database connection and fetches the bill header,
' products, payments and tax breakup as XML through BillPrintHelper. It also loads customer and
' store XML from stored procedures and reads gift vouchers into a DataSet. It then writes the
' store heading, bill heading, product rows, totals, tax table, tenders, balance, vouchers with
' their terms, and a footer, in that order. The caller sets the properties first, because
' CreatePrint reads only the backing fields.
Imports System
Imports System.IO

Imports System.Xml
Imports System.Xml.Xsl
Imports System.Xml.XPath

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Data.Common
Imports Fennoren.Web.Help
Imports Fennoren.Shopaid.Interfaces
Imports Fennoren.Web.Util4BillPrint


''' <summary>
''' Keeps every input of one print job in private fields behind the IBillPrint properties, so one
''' instance describes one bill at a time.
''' </summary>
Public Class SolroRen

    Implements IBillPrint

    Private Print_FilePath As String
    Private Print_Mode As String
    Private Print_StoreCode As Integer
    Private Print_TerminalNumber As Integer
    Private Print_TransactionDate As Date
    Private Print_TransactionNumber As Integer
    Private Print_TransactionSeries As String
    Private Print_Type As String
    Private Result As String
    ''' <summary>
    ''' Opened at the start of CreatePrint, shared by every query in it, and closed in its Finally
    ''' block.
    ''' </summary>
    Private Con As DbConnection
    ''' <summary>
    ''' Names the stage reached so far; the error text returned from CreatePrint ends with it, which
    ''' shows roughly where a failure happened.
    ''' </summary>
    Private ErrorCheck As String

    ''' <summary>
    ''' Returns the string "1" once the whole receipt is written, or the exception message followed
    ''' by "ErrorCkeck:" and the current stage. Every exception is caught, so callers must test the
    ''' returned value rather than catch errors. Print_Type is overwritten on each call. A second
    ''' call on the same instance therefore sees "Invoice" and prints "Invoice Copy".
    ''' </summary>
    Public Function CreatePrint() As Object Implements IBillPrint.CreatePrint

        Dim CustomerCode, Detail_String As String
        Dim xmlDoc_detail_result As XmlDocument
        ' Forty dashes, matching Print_PageWidth, used as the section separator.
        Dim Line_Char As String = "----------------------------------------"
        Dim xmlDoc_customer, xmlDoc_store As String
        Dim xmlDoc_details As XmlDocument
        Dim Header_Str As String
        Dim HeaderNode As XmlNode
        Dim xmlDoc_header As XmlDocument
        Dim ProductNode As XmlNode
        Dim Print_PageWidth As Integer = 40
        ' Fixed column widths. Most row layouts below add up to exactly 40 characters.
        Const Print_DblFieldWidth As Integer = 23
        Const Print_WideFieldWidth As Integer = 14
        Const Print_ColumnWidth As Integer = 25
        Const Print_ColumnWidth1 As Integer = 17
        Dim xmlParam As Hashtable
        Dim xmlDoc_payment_str As String
        Dim PaymentNodes As XmlNodeList
        Dim xmlDoc_Payments As XmlDocument
        Dim DetailNodesCount As Integer
        Dim Print_PrecisionFnc As String
        ' Default of two decimals for money. It is replaced only when the store's Precision
        ' attribute is neither empty nor zero.
        Dim Precision4Money As Integer = 2
        Dim PrecisionForQuantity As Integer = 0
        Dim Value As String
        Dim DetailNodes As XmlNodeList
        Dim StoreCode As String
        Dim xml_store, xml_customer As XmlNode
        Dim TaxBreakUpNode As XmlNode
        Dim TaxBreakup_Str As String
        Dim taxDoc As XmlDocument
        Dim TaxBreakupNodes As XmlNodeList
        Dim Date_TransactionDate, Str_BillTime4Tag, Value1 As String
        Dim Print_FormatFunc As String
        Dim PrintFileStream As FileStream
        Dim Writer As StreamWriter
        Try
            ErrorCheck = "PlsGetConnection"
            Con = Helper.GetConnection
            If Con.State <> ConnectionState.Open Then
                Con.Open()
            End If
            ' Maps the incoming type to the printed title: "Bill" becomes "Invoice", and any other
            ' value, including Nothing, becomes "Invoice Copy".
            If Print_Type = "Bill" Then
                Print_Type = "Invoice"
            Else : Print_Type = "Invoice Copy"
            End If
            ' The date is kept as a yyyy-MM-dd string because it is both a query parameter and,
            ' later, the input to CDate for the printed stamp.
            Date_TransactionDate = Print_TransactionDate.ToString("yyyy-MM-dd")
            ErrorCheck = "StoreDetails"

            ' The same four keys are rebuilt before the header, the detail/payment and the tax
            ' queries. Each helper call therefore gets its own table.
            xmlParam = New Hashtable()
            xmlParam.Add("bDate", Date_TransactionDate)
            xmlParam.Add("bNumber", Print_TransactionNumber)
            xmlParam.Add("bSeries", Print_TransactionSeries)
            xmlParam.Add("SCode", Print_StoreCode)

            ErrorCheck = "BillCreation"
            Dim str_PrintFilePath As String
            ' For example, FilePath "C:\bills", series "A" and number 15 give "C:\bills\A15.Txt".
            ' Concat turns the integer into its digits.
            str_PrintFilePath = String.Concat(Print_FilePath, "\", Print_TransactionSeries, Print_TransactionNumber, ".Txt")
            ' FileMode.Create truncates an existing file, so reprinting the same bill replaces the
            ' earlier text rather than appending to it.
            PrintFileStream = New FileStream(str_PrintFilePath, FileMode.Create, IO.FileAccess.Write, FileShare.Write)
            Writer = New StreamWriter(PrintFileStream)

            Header_Str = BillPrintHelper.GetBillCopyHeader4Print(Con, xmlParam, 2)
            xmlDoc_header = New XmlDocument
            xmlDoc_header.LoadXml(Header_Str)

            xmlParam = New Hashtable()
            xmlParam.Add("bDate", Date_TransactionDate)
            xmlParam.Add("bNumber", Print_TransactionNumber)
            xmlParam.Add("bSeries", Print_TransactionSeries)
            xmlParam.Add("SCode", Print_StoreCode)

            Detail_String = BillPrintHelper.GetBillCopyDetail4Print(Con, xmlParam, 2)
            xmlDoc_detail_result = New XmlDocument
            xmlDoc_detail_result.LoadXml(Detail_String)

            ' Payments use the same parameter table as the detail query above.
            xmlDoc_payment_str = BillPrintHelper.GetBillCopyPaymentXML(Con, xmlParam, 2)
            xmlDoc_Payments = New XmlDocument
            xmlDoc_Payments.LoadXml(xmlDoc_payment_str)

            ' A leading // searches the whole document, so these paths match wherever the elements
            ' sit.
            HeaderNode = xmlDoc_header.DocumentElement.SelectSingleNode("//BillInfo/BillHeader")
            DetailNodes = xmlDoc_detail_result.DocumentElement.SelectNodes("//BillInfo/Product")
            DetailNodesCount = DetailNodes.Count
            PaymentNodes = xmlDoc_Payments.DocumentElement.SelectNodes("//PaymentDetails/Payments")

            ' The header must carry a CustomerCode attribute. If it is missing, .Value on Nothing
            ' throws and the method returns the error text.
            CustomerCode = HeaderNode.Attributes("CustomerCode").Value

            ' The customer lookup runs only when a code is present. Its result must contain a
            ' CustomerDetails element, otherwise the exception text holds the whole header XML and
            ' the procedure name.
            If CustomerCode <> "" And Not CustomerCode Is Nothing Then
                xmlDoc_customer = Helper.GetResult4StoredProcedure("ssp_GetCustomerDetails4PrintOut", CustomerCode)
                If xmlDoc_customer.Contains("<CustomerDetails>") Then
                    xmlDoc_details = New XmlDocument
                    xmlDoc_details.LoadXml(xmlDoc_customer)
                    xml_customer = xmlDoc_details.DocumentElement.SelectSingleNode("//CustomerDetails/Customer")
                Else : Throw New ApplicationException(String.Concat(Header_Str, " - ", "ssp_GetCustomerDetails4PrintOut"))
                End If
            End If

            ' The integer store code converts to a non-empty digit string, so this lookup always
            ' runs.
            StoreCode = Print_StoreCode
            If StoreCode <> "" And Not StoreCode Is Nothing Then
                xmlDoc_store = Helper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", StoreCode)
                If xmlDoc_store.Contains("<StoreDetails>") Then
                    xmlDoc_details = New XmlDocument
                    xmlDoc_details.LoadXml(xmlDoc_store)
                    xml_store = xmlDoc_details.DocumentElement.SelectSingleNode("//StoreDetails/Store")
                Else : Throw New ApplicationException(String.Concat(Header_Str, " - ", "ssp_GetStoreDetails4PrintOut"))
                End If
            End If


            xmlParam = New Hashtable()
            xmlParam.Add("bDate", Date_TransactionDate)
            xmlParam.Add("bNumber", Print_TransactionNumber)
            xmlParam.Add("bSeries", Print_TransactionSeries)
            xmlParam.Add("SCode", Print_StoreCode)

            TaxBreakup_Str = BillPrintHelper.GetTaxBreakup4WSBillPrint(Con, xmlParam)

            taxDoc = New XmlDocument
            taxDoc.LoadXml(TaxBreakup_Str)
            TaxBreakupNodes = taxDoc.DocumentElement.SelectNodes("//TaxInfo/TaxDetail")

            ' Quantity decimals come from a store option, while money decimals come from the store
            ' record below. The two format strings are used separately.
            PrecisionForQuantity = Helper.GetOptionValue4ParamKey("Precision4Quantity", Print_StoreCode, Con, Nothing)
            Print_PrecisionFnc = Helper.GetPrecision4FormatFnc(PrecisionForQuantity)

            If Not xml_store Is Nothing Then
                ' Print_FormatFunc is assigned only inside this block, so every money column below
                ' depends on the store node having been found.
                If Not (xml_store.Attributes("Precision").Value = "" OrElse xml_store.Attributes("Precision").Value = 0) Then
                    Precision4Money = xml_store.Attributes("Precision").Value
                    Print_FormatFunc = Helper.GetPrecision4FormatFnc(Precision4Money)
                Else : Print_FormatFunc = Helper.GetPrecision4FormatFnc(Precision4Money)
                End If
                If Not xml_store.Attributes("StoreBrandName").Value Is Nothing AndAlso xml_store.Attributes("StoreBrandName").Value <> "" Then
                    Value = xml_store.Attributes("StoreBrandName").Value
                    ' Centers text on the 40-column page. For a 10-character name, 20 + 5 = 25, so
                    ' PadLeft adds 15 spaces. An odd length gives a .5 value that VB rounds to an
                    ' even integer when it passes the width.
                    Writer.WriteLine(Value.PadLeft((Print_PageWidth / 2) + (Value.Length / 2)))
                End If
                If Not xml_store.Attributes("StoreName").Value Is Nothing AndAlso xml_store.Attributes("StoreName").Value <> "" Then
                    Value = xml_store.Attributes("StoreName").Value
                    Writer.WriteLine(Value.PadLeft((Print_PageWidth / 2) + (Value.Length / 2)))
                End If

                Value1 = "" : Value = ""

                ' Address1 and Address2 share one centered line, joined by a comma. The comma
                ' stays even when Address2 is empty.
                If Not xml_store.Attributes("Address1").Value Is Nothing AndAlso xml_store.Attributes("Address1").Value <> "" Then
                    Value &= xml_store.Attributes("Address1").Value & ","
                End If

                If Not xml_store.Attributes("Address2").Value Is Nothing AndAlso xml_store.Attributes("Address2").Value <> "" Then
                    Value &= xml_store.Attributes("Address2").Value
                End If
                If Value <> "" Then
                    ' The literal 20 is half of the 40-column page, the same centering as above.
                    Writer.WriteLine(Value.PadLeft(20 + (Value.Length / 2)))
                    Value = ""
                End If

                If Not xml_store.Attributes("Address3").Value Is Nothing AndAlso xml_store.Attributes("Address3").Value <> "" Then
                    Value &= xml_store.Attributes("Address3").Value
                    Writer.WriteLine(Value.PadLeft(20 + (Value.Length / 2)))
                    Value = ""
                End If

                ' City and pincode share one line joined by "-", for example "Town-600001".
                If Not xml_store.Attributes("CityName").Value Is Nothing AndAlso xml_store.Attributes("CityName").Value <> "" Then
                    Value &= xml_store.Attributes("CityName").Value & "-"
                End If
                If Not xml_store.Attributes("Pincode").Value Is Nothing AndAlso xml_store.Attributes("Pincode").Value <> "" Then
                    Value &= xml_store.Attributes("Pincode").Value
                End If
                If Value <> "" Then
                    Writer.WriteLine(Value.PadLeft(20 + (Value.Length / 2)))
                    Value = ""
                End If

                If Not xml_store.Attributes("LandLine").Value Is Nothing AndAlso xml_store.Attributes("LandLine").Value <> "" Then
                    ' The "Ph.No:" prefix and comma are added only when a landline exists, so a
                    ' mobile number alone prints with no prefix.
                    Value &= "Ph.No:" & xml_store.Attributes("LandLine").Value & ","
                End If
                If Not xml_store.Attributes("Mobile").Value Is Nothing AndAlso xml_store.Attributes("Mobile").Value <> "" Then
                    Value &= xml_store.Attributes("Mobile").Value
                End If
                ' Skips the phone line when the store has neither a landline nor a mobile.
                If Not Value = "" AndAlso Not Value = "Ph.No:," Then
                    Writer.WriteLine(Value.PadLeft(20 + (Value.Length / 2)))
                    Value = ""
                End If

                ' The GST number prints as its own centered line. Value is not cleared afterwards,
                ' which does not matter because it is reset before the next use.
                If Not xml_store.Attributes("GSTNumber").Value Is Nothing AndAlso xml_store.Attributes("GSTNumber").Value <> "" Then
                    Value &= xml_store.Attributes("GSTNumber").Value
                End If
                If Not Value = "" Then
                    Writer.WriteLine(Value.PadLeft(20 + (Value.Length / 2)))
                End If
            End If

            Value = ""
            ' Header address lines print left-aligned and unpadded, unlike the centered store
            ' lines above.
            If Not HeaderNode.Attributes("Address1").Value Is Nothing AndAlso HeaderNode.Attributes("Address1").Value <> "" Then
                Value = HeaderNode.Attributes("Address1").Value
                Writer.WriteLine(Value)
                Value = ""
            End If

            If Not HeaderNode.Attributes("Address2").Value Is Nothing AndAlso HeaderNode.Attributes("Address2").Value <> "" Then
                Value &= HeaderNode.Attributes("Address2").Value
                Writer.WriteLine(Value)
                Value = ""
            End If

            If Not HeaderNode.Attributes("Address3").Value Is Nothing AndAlso HeaderNode.Attributes("Address3").Value <> "" Then
                Value &= HeaderNode.Attributes("Address3").Value
                Writer.WriteLine(Value)
                Value = ""
            End If

            Str_BillTime4Tag = HeaderNode.Attributes("BillTime").Value
            ' Gives a 17-character stamp in dd/MM/yy HH:mm:ss form. BillTime must be text that
            ' CDate can parse, or the conversion throws.
            Str_BillTime4Tag = String.Concat(Format(CDate(Date_TransactionDate), "dd/MM/yy"), " ", Format(CDate(Str_BillTime4Tag), "HH:mm:ss"))

            Writer.WriteLine(Print_Type.PadLeft((Print_PageWidth / 2) + (Print_Type.Length / 2)))
            Writer.WriteLine(Line_Char)
            Value = ""
            ' "Date :" (6) plus the 17-character stamp fills the 23-column field exactly. "Bill
            ' No:" (8) and the 9-wide number then bring the line to 40.
            Value1 = Left(Trim(String.Concat("Date :", Str_BillTime4Tag)), Print_DblFieldWidth).PadRight(Print_DblFieldWidth)
            Value &= Value1.PadRight(Print_DblFieldWidth)
            Value &= "Bill No:"
            Value1 = String.Concat(Print_TransactionSeries, CStr(Print_TransactionNumber))
            Value &= Value1.PadLeft(9)
            Writer.WriteLine(Value)
            Value = ""
            If Not xml_customer Is Nothing Then
                If Not xml_customer.Attributes("CustomerName").Value Is Nothing Then
                    Value1 = String.Concat("Guest:", xml_customer.Attributes("CustomerName").Value)
                    ' The guest text is cut to 14 characters, then padded to 23. With "Mem No :"
                    ' and a 9-wide code this also totals 40. The separator line appears only when
                    ' the customer record was found.
                    Value &= Left(RTrim(Value1), Print_WideFieldWidth).PadRight(Print_DblFieldWidth)
                    If Not xml_customer.Attributes("CustomerCode").Value Is Nothing Then
                        Value &= "Mem No :"
                        Value1 = xml_customer.Attributes("CustomerCode").Value
                        Value &= Value1.PadLeft(9)
                    End If
                    Writer.WriteLine(Value)
                    Writer.WriteLine(Line_Char)
                End If
            End If
            ErrorCheck = "HeaderPrint"
            Value = ""
            ' Two heading rows match the two lines printed per product: description and quantity
            ' first, then rate, discount and amount.
            Value &= "Description".PadRight(Print_ColumnWidth)
            Value &= "Qty"

            Writer.WriteLine(Value)
            Value = ""
            Value &= "   Rate".PadRight(Print_ColumnWidth1)
            Value &= "Disc".PadRight(Print_ColumnWidth1)
            Value &= "Amount"

            Writer.WriteLine(Value)
            Writer.WriteLine(Line_Char)
            Value = ""

            For Each ProductNode In DetailNodes
                ' The first product line holds the name, cut or padded to 15, and the quantity,
                ' right-aligned in 14, for 29 columns.
                Value &= Left(Trim(ProductNode.Attributes("ProductName").Value), 15).PadRight(15)

                Value &= Format(CDbl(ProductNode.Attributes("Quantity").Value), Print_PrecisionFnc).PadLeft(14)

                Writer.WriteLine(Value)
                Value = ""

                ' The second line uses 9 + 12 + 19 = 40 columns. A price wider than seven
                ' characters pushes the later columns right.
                Value &= String.Concat("  ", Format(CDbl(ProductNode.Attributes("Price").Value), Print_FormatFunc)).PadLeft(9)
                ' The discount shown is the sum of both discount attributes. For example, 5.00 and
                ' 2.50 print as 7.50 under two-decimal precision.
                Value &= Format(CDbl(ProductNode.Attributes("PDiscountAmt").Value) + CDbl(ProductNode.Attributes("Discount").Value), Print_FormatFunc).PadLeft(12)

                Value &= Format(CDbl(ProductNode.Attributes("Amount").Value), Print_FormatFunc).PadLeft(19)
                Writer.WriteLine(Value)
                Value = ""
            Next
            Writer.WriteLine(Line_Char)
            Value = ""
            ' The ROD line prints only when the value is non-empty and not zero. "ROD  :" (6) plus
            ' 34 fills 40 columns.
            If Not HeaderNode.Attributes("ROD").Value Is Nothing AndAlso HeaderNode.Attributes("ROD").Value <> "" AndAlso CDbl(HeaderNode.Attributes("ROD").Value) <> 0 Then
                Value &= "ROD  :"
                Value &= Format(CDbl(HeaderNode.Attributes("ROD").Value), Print_FormatFunc).PadLeft(34)
                Writer.WriteLine(Value)
                Value = ""
            End If

            ' Discount, total quantity and bill amount sit in 13 + 8 + 8 + 11 = 40 columns.
            ' Quantity uses the quantity precision, the others the money precision.
            Value &= "Total:".PadRight(13)
            Value &= Format(CDbl(HeaderNode.Attributes("DiscountAmount").Value), Print_FormatFunc).PadLeft(8)
            Value &= Format(CDbl(HeaderNode.Attributes("TotalQuantity").Value), Print_PrecisionFnc).PadLeft(8)
            Value &= Format(CDbl(HeaderNode.Attributes("BillAmount").Value), Print_FormatFunc).PadLeft(11)
            Writer.WriteLine(Value)
            Writer.WriteLine()

            Value = " (Inclusive of all taxes)".PadRight(24)
            Writer.WriteLine(Value)
            Value = ""
            Writer.WriteLine("    Tax         TaxAmount")

            For Each TaxBreakUpNode In TaxBreakupNodes
                ' Each tax row is the description cut or padded to 12, followed by the amount
                ' right-aligned in 13.
                Value1 = Left(Trim(TaxBreakUpNode.Attributes("Description").Value), 12)
                Value &= Value1.PadRight(12)

                Value1 = Format(CDbl(TaxBreakUpNode.Attributes("TaxAmount").Value), Print_FormatFunc)
                Value &= Value1.PadLeft(13)

                Writer.WriteLine(Value)
                Value = ""
            Next
            Writer.WriteLine(Line_Char)
            Writer.WriteLine("Tenders".PadRight(7))
            For Each PaymentNode As XmlNode In PaymentNodes
                ' Each tender prints its mode in 15 columns, then ": " and the amount
                ' right-aligned in 10.
                Value &= PaymentNode.Attributes("PaymentMode").Value.PadRight(15)
                Value &= ": " & Format(CDbl(PaymentNode.Attributes("Amount").Value), Print_FormatFunc).PadLeft(10)
                Writer.WriteLine(Value)
                Value = ""
            Next
            ' As for ROD, the empty test precedes CDbl, so an empty BalancePaid skips the line
            ' rather than failing conversion.
            If Not HeaderNode.Attributes("BalancePaid").Value Is Nothing AndAlso HeaderNode.Attributes("BalancePaid").Value <> "" AndAlso CDbl(HeaderNode.Attributes("BalancePaid").Value) <> 0 Then
                Writer.WriteLine()
                Value &= "Balance".PadRight(15)
                Value &= ": " & Format(CDbl(HeaderNode.Attributes("BalancePaid").Value), Print_FormatFunc).PadLeft(10)
                Writer.WriteLine(Value)
            End If

            Writer.WriteLine(Line_Char)



            ' This parameter table uses different key names, passes the date as a Date rather than
            ' text, and adds the terminal number. CustomerCode becomes DBNull when there is no
            ' customer.
            xmlParam = New Hashtable()
            xmlParam.Add("BillDate", Print_TransactionDate)
            xmlParam.Add("BillSeries", Print_TransactionSeries)
            xmlParam.Add("BillNumber", Print_TransactionNumber)
            xmlParam.Add("StoreCode", Print_StoreCode)
            xmlParam.Add("TerminalNumber", Print_TerminalNumber)

            xmlParam.Add("CustomerCode", IIf(CustomerCode <> "" And Not CustomerCode Is Nothing, CustomerCode, DBNull.Value))
            xmlParam.Add("Mode", "GV")
            Dim Ds As New DataSet
            ' The call fills Ds, and only rows in its first table are treated as vouchers. An
            ' empty result prints no voucher section and no terms.
            Helper.GetTaxBreakUpResult(Con, xmlParam, "ssp_GetGiftVoucherCode", True, Nothing, Ds, Nothing, Nothing)

            Dim GiftVoucherFlag As Boolean = False

            If Ds.Tables.Count > 0 AndAlso Ds.Tables(0).Rows.Count > 0 Then
                GiftVoucherFlag = True
                Writer.WriteLine("Gift Voucher".PadRight(15))
                Value = ""
                For Each dr As DataRow In Ds.Tables(0).Rows
                    ' Each voucher writes three lines through one WriteLine, because vbCrLf is
                    ' embedded between number, value and validity.
                    Value &= "GV Number  : " & dr("BatchDescription").PadRight(20) & vbCrLf
                    Value &= "GV Value   : " & Format(dr("GVValue"), Print_FormatFunc).PadRight(20) & vbCrLf & "Valid Upto : " & dr("ValidityDate").PadRight(20)
                    Writer.WriteLine(Value)
                    Value = ""
                Next
                Writer.WriteLine(Line_Char)
            End If

            If GiftVoucherFlag Then
                ' MapPath needs HttpContext.Current, so this branch works only while handling a
                ' web request. The terms file is optional; when it is absent, no terms are
                ' printed.
                If File.Exists(System.Web.HttpContext.Current.Server.MapPath("/shopaid/billpages/bills/Terms/" & Helper.GetParentFolderName() & "/GVTerms.txt")) Then

                    Dim reader As New StreamReader(System.Web.HttpContext.Current.Server.MapPath("/shopaid/billpages/bills/Terms/" & Helper.GetParentFolderName() & "/GVTerms.txt"))
                    Dim strText As String = reader.ReadToEnd()
                    reader.Close()
                    ' Replacing each line feed with a space turns every CRLF break into a carriage
                    ' return followed by a space.
                    strText = strText.Replace(vbLf, " ")
                    Dim TermsLines As String() = strText.Split(vbCrLf)

                    For Each Str As String In TermsLines
                        ' Lines longer than the page go to Split2Max. Shorter lines that begin
                        ' with a space lose that one space before being written.
                        If Str.Length > Print_PageWidth Then
                            ' Lines wider than the page go to Split2Max.
                            Writer.WriteLine(StringExten.Split2Max(Str, Print_PageWidth))
                        Else : Writer.WriteLine(IIf(Str.Substring(0, 1) = " ", Str.Substring(1, Str.Length - 1), Str))
                        End If
                    Next
                End If
            End If

            Writer.WriteLine("")

            ' PadLeft right-aligns the footer text so it sits near the middle of the 40 columns.
            ' The three blank lines after it feed paper past the printed text.
            Writer.WriteLine("Developed By Fennoren".PadLeft(32))
            Writer.WriteLine("Have A Nice Day".PadLeft(28))
            Writer.WriteLine()
            Writer.WriteLine()
            Writer.WriteLine()

            ' When this store option equals 1, the escape character followed by "i" is written as
            ' a control sequence for the printer.
            If Helper.GetOptionValue(2, 88, Print_StoreCode, Con, Nothing) = 1 Then
                Writer.WriteLine(Chr(27) & "i")
            End If

            ' The success value is the string "1", returned through the Object result.
            Return "1"
        Catch ex As Exception
            Return ex.Message() & "ErrorCkeck:" & ErrorCheck
        Finally
            ' Closing the writer flushes any buffered text into the file. After a failure, the
            ' file keeps whatever lines were written before the exception.
            If Not Con Is Nothing Then
                Con.Close()
            End If
            If Not Writer Is Nothing Then
                Writer.Close()
            End If
            If Not PrintFileStream Is Nothing Then
                PrintFileStream.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Stored for IBillPrint. CreatePrint does not read it.
    ''' </summary>
    Property Mode() As String Implements IBillPrint.Mode
        Get
            Return Print_Mode
        End Get
        Set(ByVal Value As String)
            Print_Mode = Value
        End Set

    End Property


    Property FilePath() As String Implements IBillPrint.FilePath
        Get
            Return Print_FilePath
        End Get
        Set(ByVal Value As String)
            Print_FilePath = Value
        End Set
    End Property
    ''' <summary>
    ''' Sent to the queries as SCode and StoreCode, and converted to text for the store lookup.
    ''' </summary>
    Property StoreCode() As Integer Implements IBillPrint.StoreCode
        Get
            Return Print_StoreCode
        End Get
        Set(ByVal Value As Integer)
            Print_StoreCode = Value
        End Set
    End Property

    Property TerminalNumber() As Integer Implements IBillPrint.TerminalNumber
        Get
            Return Print_TerminalNumber
        End Get
        Set(ByVal Value As Integer)
            Print_TerminalNumber = Value
        End Set
    End Property
    Property TransactionDate() As Date Implements IBillPrint.TransactionDate
        Get
            Return Print_TransactionDate
        End Get
        Set(ByVal Value As Date)
            Print_TransactionDate = Value
        End Set
    End Property
    Property TransactionNumber() As Integer Implements IBillPrint.TransactionNumber
        Get
            Return Print_TransactionNumber
        End Get
        Set(ByVal Value As Integer)
            Print_TransactionNumber = Value
        End Set
    End Property
    Property TransactionSeries() As String Implements IBillPrint.TransactionSeries
        Get
            Return Print_TransactionSeries
        End Get
        Set(ByVal Value As String)
            Print_TransactionSeries = Value
        End Set

    End Property
    ''' <summary>
    ''' CreatePrint replaces this value with the printed title, so reading it after a print returns
    ''' "Invoice" or "Invoice Copy".
    ''' </summary>
    Property Type() As String Implements IBillPrint.Type
        Get
            Return Print_Type
        End Get
        Set(ByVal Value As String)
            Print_Type = Value
        End Set

    End Property
End Class
