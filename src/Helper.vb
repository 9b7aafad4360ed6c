Imports Npgsql

Namespace Global.Fennoren.Web.Help
    ''' <summary>
    ''' Database and formatting helpers of the web application. The database is named by the
    ''' "Shopaid" entry of the application's connectionStrings.
    ''' </summary>
    Public Class Helper
        Private Shared ReadOnly Units As String() = {"", "One", "Two", "Three", "Four", "Five", "Six", "Seven", "Eight", "Nine", "Ten", _
            "Eleven", "Twelve", "Thirteen", "Fourteen", "Fifteen", "Sixteen", "Seventeen", "Eighteen", "Nineteen"}
        Private Shared ReadOnly Tens As String() = {"", "", "Twenty", "Thirty", "Forty", "Fifty", "Sixty", "Seventy", "Eighty", "Ninety"}
        Private Shared ReadOnly ScaleValues As Long() = {10000000, 100000, 1000, 100}
        Private Shared ReadOnly ScaleNames As String() = {"Crore", "Lakh", "Thousand", "Hundred"}

        ''' <summary>A new, closed connection.</summary>
        Public Shared Function GetConnection() As DbConnection
            Return New NpgsqlConnection(ConfigurationManager.ConnectionStrings("Shopaid").ConnectionString)
        End Function

        ''' <summary>The store's value for the option key, or "" when the store has none.</summary>
        Public Shared Function GetOptionValue4ParamKey(ByVal key As String, ByVal storeCode As Integer, ByVal con As DbConnection, ByVal transaction As DbTransaction) As String
            Using cmd As DbCommand = con.CreateCommand()
                cmd.Transaction = transaction
                cmd.CommandText = "SELECT option_value FROM store_options WHERE option_key = @key AND store_code = @store"
                cmd.Parameters.Add(New NpgsqlParameter("key", key))
                cmd.Parameters.Add(New NpgsqlParameter("store", storeCode))
                Return Convert.ToString(cmd.ExecuteScalar())
            End Using
        End Function

        ''' <summary>The Format pattern for that many decimals, such as "0.00" for 2; Nothing when negative.</summary>
        Public Shared Function GetPrecision4FormatFnc(ByVal precision As Integer) As String
            If precision < 0 Then Return Nothing
            If precision = 0 Then Return "0"
            Return "0." & New String("0"c, precision)
        End Function

        ''' <summary>
        ''' Runs the procedure (or the SQL text when isProcedure is False) with the table's keys as
        ''' named parameters, and adds its rows to ds as a table named after it. The last two
        ''' arguments are not used.
        ''' </summary>
        Public Shared Sub GetResult(ByVal con As DbConnection, ByVal params As Hashtable, ByVal procedureName As String, ByVal isProcedure As Boolean, ByVal transaction As DbTransaction, ByVal ds As DataSet, ByVal unused1 As Object, ByVal unused2 As Object)
            Using cmd As DbCommand = con.CreateCommand()
                cmd.Transaction = transaction
                cmd.CommandText = procedureName
                If isProcedure Then cmd.CommandType = CommandType.StoredProcedure
                For Each param As DictionaryEntry In params
                    cmd.Parameters.Add(New NpgsqlParameter(CStr(param.Key), param.Value))
                Next
                Using reader As DbDataReader = cmd.ExecuteReader()
                    ds.Load(reader, LoadOption.OverwriteChanges, procedureName)
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' Runs the procedure on a connection of its own and returns the first column of its reply.
        ''' The value goes as text, since callers pass a key both as a number and as text.
        ''' </summary>
        Public Shared Function GetResult4StoredProcedure(ByVal procedureName As String, ByVal value As Object) As String
            Using con As DbConnection = GetConnection()
                con.Open()
                Using cmd As DbCommand = con.CreateCommand()
                    cmd.CommandText = procedureName
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.Parameters.Add(New NpgsqlParameter() With {.Value = Convert.ToString(value)})
                    Return Convert.ToString(cmd.ExecuteScalar())
                End Using
            End Using
        End Function

        ''' <summary>
        ''' The amount in words with Indian grouping: "1250.50" gives "Rupees One Thousand Two
        ''' Hundred Fifty and Paise Fifty Only".
        ''' </summary>
        Public Shared Function AmountInWords(ByVal amount As String) As String
            Dim value As Decimal = Math.Round(CDec(Val(amount)), 2)
            Dim rupees As Long = Fix(value)
            Dim paise As Long = (value - rupees) * 100
            Dim words As String = "Rupees " & If(rupees = 0, "Zero", NumberInWords(rupees))
            If paise <> 0 Then words = words & " and Paise " & NumberInWords(paise)
            Return words & " Only"
        End Function

        Private Shared Function NumberInWords(ByVal number As Long) As String
            For i As Integer = 0 To ScaleValues.Length - 1
                If number >= ScaleValues(i) Then
                    Return (NumberInWords(number \ ScaleValues(i)) & " " & ScaleNames(i) & " " & NumberInWords(number Mod ScaleValues(i))).Trim()
                End If
            Next
            If number >= 20 Then Return (Tens(number \ 10) & " " & Units(number Mod 10)).Trim()
            Return Units(number)
        End Function
    End Class
End Namespace
