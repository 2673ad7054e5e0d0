Imports Fennoren.Shopaid.Interfaces
Imports DevExpress.XtraReports.UI
''' <summary>
''' Does the Shopaid web application's part: sets the transaction's keys from the query string on the
''' print, calls CreatePrint and writes the report as text, or the print's error message.
''' </summary>
Public Class TOPrintHandler
    Implements IHttpHandler

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim query = context.Request.QueryString
        Dim print As ITOPrint = New Dorrenia With {.ToStoreCode = Val(query("ToStoreCode"))}
        print.StoreCode = Val(query("StoreCode"))
        print.TransactionSeries = query("TransactionSeries")
        print.TransactionNumber = Val(query("TransactionNumber"))
        print.TransactionDate = CDate(query("TransactionDate"))
        print.Type = query("Type")
        Try
            CType(print.CreatePrint(), XtraReport).ExportToText(context.Response.OutputStream)
        Catch ex As ApplicationException
            context.Response.Write(ex.Message)
        End Try
    End Sub

    Public ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property
End Class
