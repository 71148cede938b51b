' Does the host's part: an ASP.NET application over this folder, whose page creates the print
' class for the request, sets its properties and calls CreatePrint.
' Arguments: FilePath StoreCode TerminalNumber TransactionDate(yyyy-MM-dd) TransactionSeries TransactionNumber Type
Public Module PrintBill

    Sub Main(ByVal args As String())
        Console.WriteLine(Run(Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..")), args))
    End Sub

    ' Makes the application over Folder, the folder above the program's bin, and prints there.
    Public Function Run(ByVal Folder As String, ByVal args As String()) As Object
        Dim Page As BillPage = ApplicationHost.CreateApplicationHost(GetType(BillPage), "/", Folder)
        Return Page.ProcessRequest(args)
    End Function

End Module

Public Class BillPage
    Inherits MarshalByRefObject

    Public Function ProcessRequest(ByVal args As String()) As Object
        HttpContext.Current = New HttpContext(New SimpleWorkerRequest("shopaid/billpages/bills/SolroRen/BillPrint.aspx", "", New StringWriter))
        Dim Print As IBillPrint = New SolroRen
        Print.FilePath = args(0)
        Print.StoreCode = args(1)
        Print.TerminalNumber = args(2)
        Print.TransactionDate = Date.ParseExact(args(3), "yyyy-MM-dd", Nothing)
        Print.TransactionSeries = args(4)
        Print.TransactionNumber = args(5)
        Print.Type = args(6)
        Return Print.CreatePrint()
    End Function

End Class
