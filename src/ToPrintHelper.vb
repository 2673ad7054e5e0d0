Imports Fennoren.Web.Help
Namespace Global.Fennoren.Web.Util4TOPrint
    ''' <summary>
    ''' The transfer-out's header and lines as XML for the print. FromStore, ToSeries, ToNumber and
    ''' ToDate in details identify the transaction. On failure the error's text is returned instead.
    ''' </summary>
    Public Class ToPrintHelper
        Private Const TransferOutKeys As String = " WHERE StoreCode = @p0 AND Series = @p1 AND Number = @p2 AND TransferOutDate = @p3"

        ''' <summary>
        ''' The two precision arguments are not read here. Only the header row's validity, date and
        ''' remarks go into the XML.
        ''' </summary>
        Public Shared Function GetTransferOutCopyHeader4Print(ByVal con As DbConnection, ByVal details As Collections.Hashtable, ByVal precision As String, ByVal qtyPrecision As String) As String
            Try
                ' The scalar subquery yields null when no TransferOuts row matches, so the result
                ' is an empty root element such as <TransferOutCopy/> rather than an error.
                Return CStr(TransferOutCommand(con, details, "SELECT xmlelement(name ""TransferOutCopy"", (SELECT xmlelement(name ""TransferOut"", xmlattributes(TransactionValidity AS ""TransactionValidity"", TransferOutDate AS ""TransferOutDate"", Remarks AS ""Remarks"")) FROM TransferOuts" & TransferOutKeys & "))").ExecuteScalar())
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        ''' <summary>One Products element per line in SNo order; amounts formatted with precision, quantities with qtyPrecision.</summary>
        Public Shared Function GetTransferOutCopyDetail4Print(ByVal con As DbConnection, ByVal details As Collections.Hashtable, ByVal terminalNumber As Integer, ByVal precision As String, ByVal qtyPrecision As String) As String
            Try
                ' The DataSet's name becomes the root element of GetXml, and each Products row
                ' becomes one child element.
                Dim ds As New DataSet("TransferOutDetails")
                Dim products = ds.Tables.Add("Products")
                ' The columns are added untyped as strings, so the already formatted text is
                ' stored exactly as built below.
                For Each column In {"SNo", "ProductCode", "ProductName", "Quantity", "UnitDescription", "UnitMRP", "MRPTotal"}
                    products.Columns.Add(column)
                Next
                ' USING merges StoreCode, Series and Number, so the unqualified names in the
                ' shared key clause stay unambiguous after the join.
                Using reader = TransferOutCommand(con, details, "SELECT SNo, ProductCode, ProductName, Quantity, UnitDescription, UnitMRP FROM TransferOutLines JOIN TransferOuts USING (StoreCode, Series, Number)" & TransferOutKeys & " ORDER BY SNo").ExecuteReader()
                    While reader.Read()
                        ' Quantity goes through a composite pattern such as "{0:0.000}", and the
                        ' amounts go through Format patterns such as "0.00". MRPTotal is computed
                        ' here, e.g. 4 × 640.50 gives "2562.00".
                        products.Rows.Add(reader("SNo"), reader("ProductCode"), reader("ProductName"), String.Format(qtyPrecision, reader("Quantity")), reader("UnitDescription"), Format(reader("UnitMRP"), precision), Format(reader("Quantity") * reader("UnitMRP"), precision))
                    End While
                End Using
                ' When no line matches, this returns the bare root <TransferOutDetails />.
                Return ds.GetXml()
            Catch ex As Exception
                ' Like the header method, it returns the failure as plain text, so callers cannot
                ' tell it from XML by type.
                Return ex.Message
            End Try
        End Function

        Private Shared Function TransferOutCommand(ByVal con As DbConnection, ByVal details As Collections.Hashtable, ByVal sql As String) As DbCommand
            ' A missing key in details reads back as Nothing from the Hashtable, and that goes in
            ' as the parameter value.
            Return Helper.NewCommand(con, sql, details("FromStore"), details("ToSeries"), details("ToNumber"), details("ToDate"))
        End Function
    End Class
End Namespace
