''' <summary>
''' Drives the example host end to end. Each test passes a store, date, series, number and type to
''' PrintBill.Run over the example folder, then checks the returned value and the receipt text file
''' left in a receipts folder under the temp path. The last test checks the StringExten helpers
''' directly.
''' </summary>
Public Class SolroRenTests

    ''' <summary>
    ''' Created once, when the class is first used; CreateDirectory does nothing if the folder
    ''' already exists, so reruns reuse it.
    ''' </summary>
    Private Shared ReadOnly Receipts As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "receipts")).FullName
    ''' <summary>
    ''' Four levels up from the test binaries, then into the example; Run makes the application over
    ''' this folder, so it must hold the shopaid pages.
    ''' </summary>
    Private Shared ReadOnly Folder As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../examples/PrintBill/"))

    ' Prints a bill through the example's page, as the host does, and returns what CreatePrint returns.
    Private Shared Function Print(ByVal StoreCode As String, ByVal BillDate As String, ByVal Series As String, ByVal Number As String, ByVal Type As String) As Object
        ' The terminal number is fixed at "1", and receipts are written to Receipts.
        Return PrintBill.Run(Folder, {Receipts, StoreCode, "1", BillDate, Series, Number, Type})
    End Function

    Private Shared Function Receipt(ByVal Name As String) As String()
        ' Files are named series then number, as A101.Txt; trailing spaces are trimmed so that
        ' padding doesn't affect the comparison.
        Return File.ReadAllLines(Path.Combine(Receipts, Name & ".Txt")).Select(Function(Line) Line.TrimEnd()).ToArray()
    End Function

    <Fact>
    Public Sub PrintsBillWithCustomerAndGiftVoucher()
        Assert.Equal("1", Print("1", "2026-12-01", "A", "101", "Bill"))
        ' Each amount is quantity times rate less discount: 2 × 120.00 − 10.30 = 229.70 and 3 ×
        ' 45.50 − 6.50 = 130.00. Their sum of 359.70 plus ROD 0.30 gives 360.00, the discounts
        ' total 16.80, and 400.00 tendered leaves a balance of 40.00.
        Dim Expected = "               SOLRO REN
           Solro Ren Central
       12 Harbour Road,Dock Square
            Near Fish Market
            Port Town-600001
      Ph.No:044-2345678,9876543210
         GSTIN:33ABCDE1234F1Z5
7 Lake View
Block B
                 Invoice
----------------------------------------
Date :01/12/26 14:35:20Bill No:     A101
Guest:Asha Var         Mem No :    M1001
----------------------------------------
Description              Qty
   Rate          Disc             Amount
----------------------------------------
Masala Tea 250g         2.000
   120.00       10.30             229.70
Butter Cookies          3.000
    45.50        6.50             130.00
----------------------------------------
ROD  :                              0.30
Total:          16.80   5.000     360.00

 (Inclusive of all taxes)
    Tax         TaxAmount
GST 18%             19.83
GST 5%              10.94
----------------------------------------
Tenders
Cash           :     200.00
Card           :     200.00

Balance        :      40.00
----------------------------------------
Gift Voucher
GV Number  : GV-2026-0042
GV Value   : 100.00
Valid Upto : 31/03/2027
----------------------------------------
This voucher can be redeemed at any of
 our stores against a purchase of equal
 or higher value.
Not exchangeable for cash.
Valid once, before its expiry date.


           Developed By Fennoren
             Have A Nice Day



" & Chr(27) & "i"
        Assert.Equal(Expected.Split(vbLf), Receipt("A101"))
        ' The print closes the terms file again, so it can be opened for sole use.
        File.Open(Path.Combine(Folder, "shopaid/billpages/bills/Terms/SolroRen/GVTerms.txt"), FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()
    End Sub

    <Fact>
    Public Sub PrintsWalkInCopyAgain()
        ' Printing the same copy twice must give the same text, so a reprint can't add to the
        ' file. Store 2's phone line and the Copy title show that the header follows the store and
        ' the type.
        Assert.Equal("1", Print("2", "2026-12-02", "B", "7", "Copy"))
        Dim First = Receipt("B7")
        Assert.Equal("1", Print("2", "2026-12-02", "B", "7", "Copy"))
        Dim Text = Receipt("B7")
        Assert.Equal(First, Text)
        Assert.Contains("              Invoice Copy", Text)
        Assert.Contains("      Ph.No:044-7654321,9123456780", Text)
        Assert.DoesNotContain(Text, Function(Line) Line.StartsWith("Guest:") OrElse Line.StartsWith("ROD") OrElse Line.Contains(Chr(27)))
    End Sub

    <Fact>
    Public Sub ReportsFailures()
        ' Failures come back in the returned value rather than as exceptions.
        Assert.EndsWith("ErrorCkeck:BillCreation", Print("1", "2026-12-01", "A", "999", "Bill"))
        Assert.Contains("ssp_GetCustomerDetails4PrintOut", Print("1", "2026-12-01", "A", "102", "Bill"))
    End Sub

    <Fact>
    Public Sub StringExtenRules()
        ' Split2Max breaks at the last space within the limit and keeps that space on the next
        ' line; where there is no space, it cuts at the limit.
        Assert.Equal("abc" & Environment.NewLine & " defg", StringExten.Split2Max("abc defg", 5))
        Assert.Equal("abcde" & Environment.NewLine & "fgh", StringExten.Split2Max("abcdefgh", 5))
        Assert.Equal("ab", StringExten.oLeft("abc", 2))
        Assert.Equal("bc", StringExten.oRight("abc", 2))
        Assert.Equal("abc", StringExten.oRight("abc", 5))
    End Sub

End Class
