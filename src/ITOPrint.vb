Namespace Global.Fennoren.Shopaid.Interfaces
    ''' <summary>
    ''' The contract by which the Shopaid host loads a transfer-out print: it sets the keys and calls
    ''' CreatePrint for the filled report.
    ''' </summary>
    Public Interface ITOPrint
        Function CreatePrint() As Object
        Property FilePath() As String
        Property Mode() As String
        Property StoreCode() As Integer
        Property TerminalNumber() As Integer
        Property TransactionDate() As Date
        Property TransactionNumber() As Integer
        Property TransactionSeries() As String
        Property Type() As String
        Property ImagePath() As String
    End Interface
End Namespace
