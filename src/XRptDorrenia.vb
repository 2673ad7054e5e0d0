Imports DevExpress.XtraReports.UI
''' <summary>
''' The transfer-out print: title and both stores above the lines, one detail row per product line,
''' then the item count, remarks, terms and signature.
''' </summary>
Public Class XRptDorrenia
    Inherits XtraReport

    Friend HeaderMsg, lblForStoreBrand, lblStatus, lblRemarks As New XRLabel
    Friend cellStoreBrandName, CellStoreAddress, cellCustomerName, cellCusAddress, CellDCNo, CellDate, celltotItems As New XRTableCell
    Friend cellSlNo, cellProductCode, cellProductName, cellQty, cellUnits, cellMRP, cellAmount As New XRTableCell
    Friend XrRTFTerms As New XRRichText

    Public Sub New()
        Dim header As New ReportHeaderBand, detail As New DetailBand, footer As New ReportFooterBand
        header.Controls.AddRange({HeaderMsg, cellStoreBrandName, CellStoreAddress, cellCustomerName, cellCusAddress, CellDCNo, CellDate})
        detail.Controls.AddRange({cellSlNo, cellProductCode, cellProductName, cellQty, cellUnits, cellMRP, cellAmount})
        footer.Controls.AddRange({celltotItems, lblRemarks, XrRTFTerms, lblStatus, lblForStoreBrand})
        Bands.AddRange({header, detail, footer})
    End Sub
End Class
