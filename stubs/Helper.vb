' Stand-in for the host's helper library: the connection, options, formats and calls to the
' database's functions, over the PostgreSQL stand-in of stubs/shopaid.sql.
Namespace Fennoren.Web.Help
    Public Class Helper

        ' A new, closed connection; SHOPAID_DB holds its connection string.
        Public Shared Function GetConnection() As NpgsqlConnection
            Return New NpgsqlConnection(If(Environment.GetEnvironmentVariable("SHOPAID_DB"), "Host=localhost;Username=shopaid;Password=shopaid;Database=shopaid"))
        End Function

        ' Calls the database function of that name with the one value and returns its text.
        Public Shared Function GetResult4StoredProcedure(ByVal ProcedureName As String, ByVal Value As String) As String
            Using Con = GetConnection(), Cmd = Con.CreateCommand()
                Con.Open()
                Cmd.CommandText = "SELECT " & ProcedureName & "(@Value)::text"
                Cmd.Parameters.AddWithValue("Value", Value)
                Return Cmd.ExecuteScalar()
            End Using
        End Function

        Public Shared Function GetOptionValue4ParamKey(ByVal ParamKey As String, ByVal StoreCode As Integer, ByVal Con As DbConnection, ByVal Trans As DbTransaction) As Object
            Return GetStoreOption(Con, Trans, "param_key = @ParamKey", StoreCode, "ParamKey", ParamKey)
        End Function

        Public Shared Function GetOptionValue(ByVal Number1 As Integer, ByVal Number2 As Integer, ByVal StoreCode As Integer, ByVal Con As DbConnection, ByVal Trans As DbTransaction) As Object
            Return GetStoreOption(Con, Trans, "n1 = @Number1 AND n2 = @Number2", StoreCode, "Number1", Number1, "Number2", Number2)
        End Function

        ' The store's option value, or Nothing where the store has no such option.
        Private Shared Function GetStoreOption(ByVal Con As DbConnection, ByVal Trans As DbTransaction, ByVal Condition As String, ByVal StoreCode As Integer, ByVal ParamArray NamesAndValues() As Object) As Object
            Using Cmd As NpgsqlCommand = Con.CreateCommand()
                Cmd.Transaction = Trans
                Cmd.CommandText = "SELECT option_value FROM store_options WHERE store_code = @StoreCode AND " & Condition
                Cmd.Parameters.AddWithValue("StoreCode", StoreCode)
                For i = 0 To NamesAndValues.Length - 1 Step 2
                    Cmd.Parameters.AddWithValue(NamesAndValues(i), NamesAndValues(i + 1))
                Next
                Dim Result = Cmd.ExecuteScalar()
                Return If(Result Is DBNull.Value, Nothing, Result)
            End Using
        End Function

        ' The Format pattern for the given number of decimals.
        Public Shared Function GetPrecision4FormatFnc(ByVal Decimals As Integer) As String
            Return If(Decimals > 0, "0." & New String("0"c, Decimals), "0")
        End Function

        ' Calls the set-returning database function with the entries as named arguments and loads
        ' its rows into Ds.
        Public Shared Sub GetTaxBreakUpResult(ByVal Con As DbConnection, ByVal Params As Hashtable, ByVal ProcedureName As String, ByVal Flag As Boolean, ByVal Trans As DbTransaction, ByVal Ds As DataSet, ByVal Extra1 As Object, ByVal Extra2 As Object)
            Using Cmd As NpgsqlCommand = Con.CreateCommand()
                Cmd.Transaction = Trans
                Dim Arguments As New List(Of String)
                For Each Entry As DictionaryEntry In Params
                    Arguments.Add(Entry.Key & " => @" & Entry.Key)
                    Cmd.Parameters.AddWithValue(Entry.Key, Entry.Value)
                Next
                Cmd.CommandText = "SELECT * FROM " & ProcedureName & "(" & String.Join(", ", Arguments) & ")"
                Using Reader = Cmd.ExecuteReader()
                    Ds.Tables.Add().Load(Reader)
                End Using
            End Using
        End Sub

        ' The name of the folder that holds the page of the current request.
        Public Shared Function GetParentFolderName() As String
            Dim Parts = HttpContext.Current.Request.Path.Split("/"c)
            Return Parts(Parts.Length - 2)
        End Function

    End Class
End Namespace
