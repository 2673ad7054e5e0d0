Namespace Global.Fennoren.Web.Help
    ''' <summary>
    ''' Connection, number formats and stored-function calls shared by the Shopaid prints.
    ''' </summary>
    Public Class Helper
        ''' <summary>A new connection from the "Shopaid" connection string of the application's config file.</summary>
        Public Shared Function GetConnection() As DbConnection
            Return New Npgsql.NpgsqlConnection(Configuration.ConfigurationManager.ConnectionStrings("Shopaid").ConnectionString)
        End Function

        ''' <summary>The Format() pattern for the given decimals: "0.00" for 2, "0" for 0.</summary>
        Public Shared Function GetPrecision4FormatFnc(ByVal precision As Integer) As String
            Return "0" & If(precision > 0, "." & New String("0"c, precision), "")
        End Function

        ''' <summary>
        ''' The store's quantity decimals as a format string for quantities, e.g. "{0:0.000}". The print
        ''' asks for the store-level setting, so the terminal, product and unit arguments are not read.
        ''' </summary>
        Public Shared Function GetPrecision4XtraReportQty(ByVal con As DbConnection, ByVal byTerminal As Boolean, ByVal storeCode As Integer, ByVal byProduct As Boolean, ByVal productCode As Object, ByVal byUnit As Boolean, ByVal unitCode As Object) As String
            Dim decimals = NewCommand(con, "SELECT QtyDecimals FROM Stores WHERE StoreCode = @p0", storeCode).ExecuteScalar()
            Return "{0:" & GetPrecision4FormatFnc(decimals) & "}"
        End Function

        ''' <summary>
        ''' Runs the named stored function with its one parameter on a connection of its own and returns
        ''' its result as text, or the error's text when it fails.
        ''' </summary>
        Public Shared Function GetResult4StoredProcedure(ByVal name As String, ByVal parameter As Object) As String
            Try
                Using con = GetConnection()
                    con.Open()
                    Return CStr(NewCommand(con, "SELECT " & name & "(@p0)", parameter).ExecuteScalar())
                End Using
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        ''' <summary>A command over con whose values go in as the parameters @p0, @p1, ...</summary>
        Friend Shared Function NewCommand(ByVal con As DbConnection, ByVal sql As String, ByVal ParamArray values() As Object) As DbCommand
            NewCommand = con.CreateCommand()
            NewCommand.CommandText = sql
            For i = 0 To values.Length - 1
                Dim parameter = NewCommand.CreateParameter()
                parameter.ParameterName = "p" & i
                parameter.Value = values(i)
                NewCommand.Parameters.Add(parameter)
            Next
        End Function
    End Class
End Namespace
