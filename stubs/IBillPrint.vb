' Stand-in for the host's print interface: the members that a bill-print class implements.
Namespace Fennoren.Shopaid.Interfaces
    Public Interface IBillPrint
        Function CreatePrint() As Object
        Property Mode() As String
        Property FilePath() As String
        Property StoreCode() As Integer
        Property TerminalNumber() As Integer
        Property TransactionDate() As Date
        Property TransactionNumber() As Integer
        Property TransactionSeries() As String
        Property Type() As String
    End Interface
End Namespace
