Namespace Global.Fennoren.Shopaid.Data4Sql
    ''' <summary>The store row that the filter (e.g. "StoreCode=1") matches, read over an open connection.</summary>
    Public Class Store
        Private Store_Precision As Integer

        Public Sub New(ByVal filter As String, ByVal con As DbConnection)
            Store_Precision = Fennoren.Web.Help.Helper.NewCommand(con, "SELECT AmountDecimals FROM Stores WHERE " & filter).ExecuteScalar()
        End Sub

        ''' <summary>The store's amount decimals.</summary>
        Public ReadOnly Property Precision() As Integer
            Get
                Return Store_Precision
            End Get
        End Property
    End Class
End Namespace
