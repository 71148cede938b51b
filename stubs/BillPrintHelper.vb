' Stand-in for the host's bill-print helpers: each function reads one part of a bill from the
' PostgreSQL stand-in of stubs/shopaid.sql and returns it as XML, one element a row.
Namespace Fennoren.Web.Util4BillPrint
    Public Class BillPrintHelper

        Private Const BillKey As String = " b.store_code = @SCode AND b.bill_date = @bDate::date AND b.bill_series = @bSeries AND b.bill_number = @bNumber "

        Public Shared Function GetBillCopyHeader4Print(ByVal Con As DbConnection, ByVal Params As Hashtable, ByVal Option1 As Integer) As String
            Return Rows2Xml(Con, Params, "BillInfo", "BillHeader", "SELECT b.customer_code AS ""CustomerCode"", c.address1 AS ""Address1"", c.address2 AS ""Address2"", c.address3 AS ""Address3"", b.bill_time AS ""BillTime"", b.rod AS ""ROD"", " &
                "(SELECT sum(l.pdiscount_amt + l.discount) FROM bill_lines l WHERE l.bill_id = b.id) AS ""DiscountAmount"", (SELECT sum(l.quantity) FROM bill_lines l WHERE l.bill_id = b.id) AS ""TotalQuantity"", " &
                "b.bill_amount AS ""BillAmount"", b.balance_paid AS ""BalancePaid"" FROM bills b LEFT JOIN customers c ON c.customer_code = b.customer_code WHERE" & BillKey)
        End Function

        Public Shared Function GetBillCopyDetail4Print(ByVal Con As DbConnection, ByVal Params As Hashtable, ByVal Option1 As Integer) As String
            Return Rows2Xml(Con, Params, "BillInfo", "Product", "SELECT l.product_name AS ""ProductName"", l.quantity AS ""Quantity"", l.price AS ""Price"", l.pdiscount_amt AS ""PDiscountAmt"", l.discount AS ""Discount"", l.amount AS ""Amount"" " &
                "FROM bill_lines l JOIN bills b ON b.id = l.bill_id WHERE" & BillKey & "ORDER BY l.line_no")
        End Function

        Public Shared Function GetBillCopyPaymentXML(ByVal Con As DbConnection, ByVal Params As Hashtable, ByVal Option1 As Integer) As String
            Return Rows2Xml(Con, Params, "PaymentDetails", "Payments", "SELECT p.payment_mode AS ""PaymentMode"", p.amount AS ""Amount"" FROM payments p JOIN bills b ON b.id = p.bill_id WHERE" & BillKey)
        End Function

        Public Shared Function GetTaxBreakup4WSBillPrint(ByVal Con As DbConnection, ByVal Params As Hashtable) As String
            Return Rows2Xml(Con, Params, "TaxInfo", "TaxDetail", "SELECT l.tax_description AS ""Description"", sum(l.tax_amount) AS ""TaxAmount"" " &
                "FROM bill_lines l JOIN bills b ON b.id = l.bill_id WHERE" & BillKey & "GROUP BY l.tax_description ORDER BY 1")
        End Function

        ' Runs the query for the bill keyed by Params and writes each row as an element whose
        ' attributes are its columns, NULL written as "".
        Private Shared Function Rows2Xml(ByVal Con As DbConnection, ByVal Params As Hashtable, ByVal Root As String, ByVal Element As String, ByVal Sql As String) As String
            Dim Doc As New XmlDocument
            Doc.AppendChild(Doc.CreateElement(Root))
            Using Cmd As NpgsqlCommand = Con.CreateCommand()
                Cmd.CommandText = Sql
                For Each Name In {"bDate", "bNumber", "bSeries", "SCode"}
                    Cmd.Parameters.AddWithValue(Name, Params(Name))
                Next
                Using Reader = Cmd.ExecuteReader()
                    Do While Reader.Read()
                        Dim Row = Doc.DocumentElement.AppendChild(Doc.CreateElement(Element))
                        For i = 0 To Reader.FieldCount - 1
                            Row.Attributes.Append(Doc.CreateAttribute(Reader.GetName(i))).Value = Convert.ToString(Reader(i))
                        Next
                    Loop
                End Using
            End Using
            Return Doc.OuterXml
        End Function

    End Class
End Namespace
