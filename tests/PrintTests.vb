Imports Fennoren.TO.Transaction.Example
''' <summary>The transfer-out print as the example host serves it, on example/sample.sql.</summary>
Public Class PrintTests
    ''' <summary>
    ''' Walks four folders up from the test output to the example site, whose bin must hold the host
    ''' assembly.
    ''' </summary>
    Private Shared ReadOnly Site As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../example/site"))

    ''' <summary>
    ''' Transactions 45 and 46 differ only in number and date, and the theory below expects 46 to
    ''' print as cancelled.
    ''' </summary>
    Private Const Valid As String = "StoreCode=1&TransactionSeries=TO&TransactionNumber=45&TransactionDate=2026-12-01"
    Private Const Cancelled As String = "StoreCode=1&TransactionSeries=TO&TransactionNumber=46&TransactionDate=2026-12-02"

    Private Shared Function Print(ByVal transaction As String, ByVal toStore As Integer, ByVal type As String) As String
        ' Each call starts a new application host over Site and appends the receiving store and
        ' print type to the key query.
        Return Host.Print(Site, transaction & "&ToStoreCode=" & toStore & "&Type=" & type)
    End Function

    <Fact>
    Public Sub PrintsTheTransferOut()
        Dim text = Print(Valid, 2, "Copy")
        ' The writer ends each control with LF, while the CRLF breaks inside a cell come from the
        ' data itself.
        Assert.StartsWith("TransferOut Copy" & vbLf & "Fennoren Mart" & vbLf & "Fennoren Central Store" & vbCrLf & "12 Harbour Road," & vbCrLf & "Dock Area," & vbCrLf & "Kochi - 682001" & vbCrLf & "E-mail : central@fennoren.example" & vbCrLf & "Phone : 0484 220011" & vbCrLf & "TIN : 32070011223" & vbCrLf & "CST : CST-1122", text)
        Assert.Contains(vbLf & "Fennoren Hill Store" & vbLf & "Fennoren Hill Store" & vbCrLf & "Main Bazaar," & vbCrLf & "Munnar - 685612" & vbCrLf & "Phone : 04865 230044" & vbCrLf & "TIN : " & vbCrLf, text)
        ' After the number cell and the date come the three lines, each ending in quantity × MRP,
        ' e.g. 2 × 375.25 = 750.50.
        Assert.Contains(vbLf & "TO45" & vbLf & "2026-12-01" & vbLf & "1 | P1001 | Basmati Rice 5kg | 4.000 | Bag | 640.50 | 2562.00" & vbLf & "2 | P2040 | Coconut Oil 1L | 12.500 | Ltr | 210.00 | 2625.00" & vbLf & "3 | P3300 | Glass Tumbler Set | 2.000 | Box | 375.25 | 750.50" & vbLf, text)
        ' Exactly twelve detail lines must have all seven bound values empty.
        Assert.Equal(12, text.Split(vbLf).Count(Function(line) line = " |  |  |  |  |  | "))
        ' The footer prints the item count, remarks, terms, status and signature, in the band's
        ' control order.
        Assert.EndsWith(vbLf & "3" & vbLf & "Remarks :" & vbCrLf & "Handle glassware with care" & vbLf & "Fennoren Mart terms: glassware travels at the receiving store's risk." & vbCrLf & "Return empty crates with the next transfer." & vbLf & "Goods received in good condition" & vbLf & "For Fennoren Mart" & vbLf, text)
    End Sub

    ''' <summary>
    ''' Type is matched regardless of case: "TOCOPY" and "copy" both give the Copy title, while "TO"
    ''' does not.
    ''' </summary>
    <Theory>
    <InlineData(Valid, "TOCOPY", "TransferOut Copy")>
    <InlineData(Cancelled, "copy", "TransferOut Copy Cancelled")>
    <InlineData(Valid, "TO", "TransferOut")>
    <InlineData(Cancelled, "TO", "TransferOut Cancelled")>
    Public Sub TitleTellsCopyAndCancelled(ByVal transaction As String, ByVal type As String, ByVal title As String)
        Assert.StartsWith(title & vbLf, Print(transaction, 2, type))
    End Sub

    <Fact>
    Public Sub NoReceivingStoreLeavesItsCellsEmpty()
        ' With ToStoreCode 0, the receiving store's name and address print as empty lines.
        Assert.Contains("CST : CST-1122" & vbCrLf & vbLf & vbLf & vbLf & "TO45" & vbLf, Print(Valid, 0, "Copy"))
    End Sub

    <Fact>
    Public Sub StoreWithoutItsOwnTermsGetsTheSharedTermsAndEmptyRemarksClearTheLabel()
        ' Empty remarks leave a blank line where the label stands.
        Assert.EndsWith(vbLf & "1" & vbLf & vbLf & "Goods once transferred are accounted to the receiving store." & vbCrLf & "Shortages are reported within 24 hours." & vbLf & "Goods received in good condition" & vbLf & "For Fennoren Hill Store" & vbLf, Print("StoreCode=2&TransactionSeries=TO&TransactionNumber=7&TransactionDate=2026-12-03", 3, "Copy"))
    End Sub

    <Fact>
    Public Sub UnknownTransactionOrOneWithoutLinesEndsInTheErrorWithItsStage()
        Dim text = Print("StoreCode=1&TransactionSeries=TO&TransactionNumber=42&TransactionDate=2026-12-02", 2, "Copy")
        ' The whole response is the error text, so the report itself is never exported.
        Assert.StartsWith("<TransferOutCopy/> - ssp_BillCopyHeader4Print - ", text)
        Assert.EndsWith(" - 42 - 1 Errorcheck - 4", text)
        ' Number 47 passes the header stage but fails at the detail stage with an empty line
        ' document.
        Assert.Equal("<TransferOutDetails /> - ssp_BillCopyDetail4Print Errorcheck - 4", Print("StoreCode=1&TransactionSeries=TO&TransactionNumber=47&TransactionDate=2026-12-04", 2, "Copy"))
    End Sub
End Class
