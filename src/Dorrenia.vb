' Produces a DevExpress stock-transfer-out printout for one transaction. Callers set the store,
' series, number, date, type and optional receiving store through the properties, then call
' CreatePrint. CreatePrint opens the class-level connection, pulls header and detail XML through
' ToPrintHelper and store details through a stored procedure, and fills the XRptDorrenia controls
' and bindings. Detail rows go into a DataSet that becomes the report's data source, padded with
' blank rows for short transfers. Each stage updates a marker string that is appended to any
' wrapped exception, and the connection is closed whatever the outcome.
Imports Fennoren.Web.Help
Imports System.Xml
Imports System.Text
Imports Fennoren.Shopaid.Data4Sql
Imports DevExpress.XtraReports
Imports System.Data.Common
Imports DevExpress.XtraReports.UI
Imports System.IO
Imports Fennoren.Web.Util4TOPrint
Imports System.Web
''' <summary>
''' Builds the stock-transfer print for one transaction, identified by store code, series, number
''' and date, with ToStoreCode naming the receiving store. CreatePrint returns the filled
''' XRptDorrenia report and wraps any failure in an ApplicationException.
''' </summary>
Public Class Dorrenia
    Implements Fennoren.Shopaid.Interfaces.ITOPrint
#Region "Variable Declarations"
    ''' <summary>
    ''' Property backing fields. CreatePrint reads store code, date, number, series and type from
    ''' them, so these must be set before it is called.
    ''' </summary>
    Private Print_StoreCode As Int32
    Private Print_TerminalNumber As Int32
    Private Print_TransactionDate As Date
    Private Print_TransactionNumber As Int32
    Private Print_TransactionSeries As String
    Private Print_Type As String
    Private Print_FilePath As String
    Private Print_Mode As String
    Private Print_ImagePath As String
    ''' <summary>
    ''' Opened by CreatePrint and closed in its Finally block; it is held at class level so that
    ''' block can reach it.
    ''' </summary>
    Dim Con As DbConnection

    ''' <summary>
    ''' Receiving store. When it is 0, the receiving store's name and address cells are not filled.
    ''' </summary>
    Dim Print_ToStoreCode As Int32
    Dim ParamTable As Collections.Hashtable
#End Region

    ''' <summary>
    ''' Steps run in a fixed order: connection, header and detail XML, store details, title,
    ''' addresses, line rows and bindings, then terms and remarks. Later steps rely on xmlvoucher,
    ''' DS and StoreName set by earlier ones.
    ''' </summary>
    Public Function CreatePrint() As Object Implements Fennoren.Shopaid.Interfaces.ITOPrint.CreatePrint
#Region "Local Variables"
        ' Stage marker, advanced from "1" to "18" as steps succeed. The catch appends it, so a
        ' failure while reading the sending store's attributes reports "Errorcheck - 8".
        Dim Errorcheck As String
        Dim reportdtls As Collections.Hashtable
        Dim title As String = ""
#End Region
        Try
            Errorcheck = "1"
            Con = Helper.GetConnection()
            ' Open is called only when the connection is not already open, so an already open
            ' connection is not opened twice.
            If Not Con.State = ConnectionState.Open Then
                Con.Open()
            End If
            Errorcheck = "2"
#Region "declare Variables"

            Dim precision As String
            Dim Store As Store
            Dim RptTOCopy As XRptDorrenia
            Dim DS As DataSet
            Dim BillSeries As String
            Dim StoreName As String
            Dim CityName As String
            Dim tostoreName As String
            Dim StoreAddress As StringBuilder
            Dim storexmlData As String
            Dim xmlVouchers As XmlDocument
            Dim xmlDetails As XmlDocument
            Dim StringReader As StringReader
            Dim xmlvoucher As XmlNode
            Dim Xmlstoredata As XmlDocument
            Dim xmlstore As XmlNode
            Dim CustomerAddress As StringBuilder
            Dim totaled As Double
            Dim dr As DataRow
            Dim ctr As Integer
            Dim Lines As String
            Dim Header As String
            Dim precisionfrStoreInfo As String

#End Region
            Store = New Store("StoreCode=" & Print_StoreCode, Con)
            ' Two precision values are derived here and passed to both ToPrintHelper calls: one
            ' from the store's Precision setting, one from the quantity-precision helper for this
            ' store.
            precision = Helper.GetPrecision4FormatFnc(Store.Precision)
            precisionfrStoreInfo = Helper.GetPrecision4XtraReportQty(Con, False, Print_StoreCode, False, Nothing, False, Nothing)
            ' Printed document number: series "TO" with number 45 gives "TO45".
            BillSeries = Print_TransactionSeries & Print_TransactionNumber
            StoreAddress = New StringBuilder
            CustomerAddress = New StringBuilder
            reportdtls = New Collections.Hashtable
            reportdtls.Add("ToDate", Print_TransactionDate)
            reportdtls.Add("ToNumber", Print_TransactionNumber)
            reportdtls.Add("ToStore", Print_ToStoreCode)
            reportdtls.Add("FromStore", Print_StoreCode)
            reportdtls.Add("ToSeries", Print_TransactionSeries)
            Header = ToPrintHelper.GetTransferOutCopyHeader4Print(Con, reportdtls, precision, precisionfrStoreInfo)
            Errorcheck = "3"
            ' A fresh table with the same five keys is built for the detail call instead of
            ' reusing the header's table.
            reportdtls = New Collections.Hashtable
            reportdtls.Add("ToDate", Print_TransactionDate)
            reportdtls.Add("ToNumber", Print_TransactionNumber)
            reportdtls.Add("ToStore", Print_ToStoreCode)
            reportdtls.Add("FromStore", Print_StoreCode)
            reportdtls.Add("ToSeries", Print_TransactionSeries)
            Lines = ToPrintHelper.GetTransferOutCopyDetail4Print(Con, reportdtls, 0, precision, precisionfrStoreInfo)
            Errorcheck = "4"
            ' The helpers return text. Only a string containing the expected root tag is parsed;
            ' any other text is treated as an error message and carried in the exception.
            If Header.Contains("<TransferOutCopy>") Then
                xmlVouchers = New XmlDocument
                xmlVouchers.LoadXml(Header)
            Else
                Throw New ApplicationException(Header & " - ssp_BillCopyHeader4Print - " & Print_TransactionDate & " - " & Print_TransactionNumber & " - " & Print_StoreCode)
            End If
            If Lines.Contains("<TransferOutDetails>") Then

                xmlDetails = New XmlDocument
                xmlDetails.LoadXml(Lines)
            Else
                Throw New ApplicationException(Lines & " - ssp_BillCopyDetail4Print")
            End If

            Errorcheck = "5"

            ' The detail XML is read a second time, into a DataSet, so its rows can drive the
            ' report's detail band. Tables(0) below is the first table that ReadXml infers.
            StringReader = New StringReader(Lines)
            DS = New DataSet("Products")


            DS.ReadXml(StringReader)


            ' This first TransferOut element later supplies validity, date and remarks. If it is
            ' missing, those attribute reads fail and the catch wraps the error.
            xmlvoucher = xmlVouchers.DocumentElement.SelectSingleNode("//TransferOutCopy/TransferOut")

            Errorcheck = "6"
            ' Sending store details are keyed by the StoreCode property, which returns
            ' Print_StoreCode.
            storexmlData = Helper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", StoreCode)
            If storexmlData.Contains("<StoreDetails>") Then
                Xmlstoredata = New XmlDocument
                Xmlstoredata.LoadXml(storexmlData)
            Else
                Throw New ApplicationException(storexmlData & "-ssp_GetStoreDetails4PrintOut")
            End If
            Errorcheck = "7"
            xmlstore = Xmlstoredata.SelectSingleNode("//StoreDetails/Store")
            Errorcheck = "8"
            ' Brand name wins when non-empty, otherwise the plain store name is used. It becomes
            ' the heading and the "For ..." signature. A missing attribute makes the indexer
            ' return Nothing, so .Value throws and the catch wraps it.
            If xmlstore.Attributes("StoreBrandName").Value <> "" Then
                StoreName = xmlstore.Attributes("StoreBrandName").Value
            Else
                StoreName = xmlstore.Attributes("StoreName").Value
            End If
            CityName = xmlstore.Attributes("CityName").Value
            Errorcheck = "9"
            RptTOCopy = New XRptDorrenia
            ' Type is matched case-insensitively, and any value containing "copy" picks the Copy
            ' titles. TransactionValidity 0 means a live transfer and any other number adds
            ' "Cancelled": Type "Copy" with validity 1 gives "TransferOut Copy Cancelled". A
            ' non-numeric value makes CDbl throw.
            If Print_Type.ToLower.Contains("copy") Then
                If CDbl(xmlvoucher.Attributes("TransactionValidity").Value) = 0 Then
                    title = "TransferOut Copy"
                Else
                    title = "TransferOut Copy Cancelled"
                End If
            Else
                If CDbl(xmlvoucher.Attributes("TransactionValidity").Value) = 0 Then
                    title = "TransferOut"
                Else
                    title = "TransferOut Cancelled"
                End If
            End If
            If title <> "" Then
                RptTOCopy.HeaderMsg.Text = title
            Else
                RptTOCopy.HeaderMsg.Text = "TransferOut Copy"
            End If
            RptTOCopy.cellStoreBrandName.Text = StoreName
            ' Address block order: plain store name first, then each non-empty address line with a
            ' trailing comma, and a city-pincode line always. E-mail, phone and fax are optional,
            ' a TIN line prints even when empty, and a CST line is optional.
            StoreAddress.Append(xmlstore.Attributes("StoreName").Value & vbNewLine)
            If xmlstore.Attributes("Address1").Value <> "" Then
                StoreAddress.Append(xmlstore.Attributes("Address1").Value & "," & vbNewLine)
            End If
            If xmlstore.Attributes("Address2").Value <> "" Then
                StoreAddress.Append(xmlstore.Attributes("Address2").Value & "," & vbNewLine)
            End If
            If xmlstore.Attributes("Address3").Value <> "" Then
                StoreAddress.Append(xmlstore.Attributes("Address3").Value & "," & vbNewLine)
            End If
            StoreAddress.Append(CityName & " - " & xmlstore.Attributes("Pincode").Value & vbNewLine)
            If xmlstore.Attributes("Email").Value <> "" Then
                StoreAddress.Append("E-mail : " & xmlstore.Attributes("Email").Value & vbNewLine)
            End If
            If xmlstore.Attributes("LandLine").Value <> "" Then
                StoreAddress.Append("Phone : " & xmlstore.Attributes("LandLine").Value & vbNewLine)
            End If
            If xmlstore.Attributes("Fax").Value <> "" Then
                StoreAddress.Append("Fax : " & xmlstore.Attributes("Fax").Value & vbNewLine)
            End If
            If xmlstore.Attributes("TINNumber").Value <> "" Then
                StoreAddress.Append("TIN : " & xmlstore.Attributes("TINNumber").Value & vbNewLine)
            Else
                StoreAddress.Append("TIN :  " & vbNewLine)
            End If
            If xmlstore.Attributes("CSTNumber").Value <> "" Then
                StoreAddress.Append("CST : " & xmlstore.Attributes("CSTNumber").Value & vbNewLine)
            End If
            RptTOCopy.CellStoreAddress.Text = StoreAddress.ToString
            Errorcheck = "10"
            ' Receiving store details replace Xmlstoredata, xmlstore and CityName, so the sending
            ' store's values must be used before this point.
            If Print_ToStoreCode <> 0 Then
                storexmlData = Helper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", Print_ToStoreCode)
                If storexmlData.Contains("<StoreDetails>") Then
                    Xmlstoredata = New XmlDocument
                    Xmlstoredata.LoadXml(storexmlData)
                Else
                    Throw New ApplicationException(storexmlData & "-ssp_GetStoreDetails4PrintOut")
                End If
                Errorcheck = "11"
                xmlstore = Xmlstoredata.SelectSingleNode("//StoreDetails/Store")
                CityName = xmlstore.Attributes("CityName").Value
            End If
            ' Same layout as the sending address, except that the city-pincode line is skipped
            ' when the receiving store has no city name.
            If Print_ToStoreCode <> 0 Then
                If xmlstore.Attributes("StoreBrandName").Value <> "" Then
                    tostoreName = xmlstore.Attributes("StoreBrandName").Value
                Else
                    tostoreName = xmlstore.Attributes("StoreName").Value
                End If
                RptTOCopy.cellCustomerName.Text = tostoreName

                CustomerAddress.Append(xmlstore.Attributes("StoreName").Value & vbNewLine)
                If xmlstore.Attributes("Address1").Value <> "" Then
                    CustomerAddress.Append(xmlstore.Attributes("Address1").Value & "," & vbNewLine)
                End If
                If xmlstore.Attributes("Address2").Value <> "" Then
                    CustomerAddress.Append(xmlstore.Attributes("Address2").Value & "," & vbNewLine)
                End If
                If xmlstore.Attributes("Address3").Value <> "" Then
                    CustomerAddress.Append(xmlstore.Attributes("Address3").Value & "," & vbNewLine)
                End If
                If CityName <> "" Then
                    CustomerAddress.Append(CityName & " - " & xmlstore.Attributes("Pincode").Value & vbNewLine)
                End If
                If xmlstore.Attributes("Email").Value <> "" Then
                    CustomerAddress.Append("E-mail : " & xmlstore.Attributes("Email").Value & vbNewLine)
                End If
                If xmlstore.Attributes("LandLine").Value <> "" Then
                    CustomerAddress.Append("Phone : " & xmlstore.Attributes("LandLine").Value & vbNewLine)
                End If
                If xmlstore.Attributes("Fax").Value <> "" Then
                    CustomerAddress.Append("Fax : " & xmlstore.Attributes("Fax").Value & vbNewLine)
                End If
                If xmlstore.Attributes("TINNumber").Value <> "" Then
                    CustomerAddress.Append("TIN : " & xmlstore.Attributes("TINNumber").Value & vbNewLine)
                Else
                    CustomerAddress.Append("TIN : " & vbNewLine)
                End If
                If xmlstore.Attributes("CSTNumber").Value <> "" Then
                    CustomerAddress.Append("CST : " & xmlstore.Attributes("CSTNumber").Value & vbNewLine)
                End If
                RptTOCopy.cellCusAddress.Text = CustomerAddress.ToString
            End If

            Errorcheck = "12"

            ' Real line count, captured before padding so the items total shows only actual
            ' products.
            totaled = ds.Tables(0).Rows.Count
            ' Blank rows lengthen short lists: 4 lines get 11 blanks, for 15 rows in all. With 15
            ' to 19 lines the loop range is empty and nothing is added, and 20 or more skips the
            ' block.
            If totaled < 20 Then
                For ctr = 1 To CInt(15 - totaled)
                    dr = ds.Tables(0).NewRow
                    ds.Tables(0).Rows.Add(dr)
                Next
            End If

            Errorcheck = "15"
            RptTOCopy.CellDCNo.Text = BillSeries
            ' The date is printed as the text held in the header XML, not formatted from
            ' Print_TransactionDate.
            RptTOCopy.CellDate.Text = xmlvoucher.Attributes("TransferOutDate").Value

            ' The binding paths use the Products member, so the detail XML must yield a Products
            ' table with columns SNo, ProductCode, ProductName, Quantity, UnitDescription, UnitMRP
            ' and MRPTotal.
            RptTOCopy.DataSource = ds
            RptTOCopy.DataMember = "Products"

            RptTOCopy.cellSlNo.DataBindings.Add("Text", ds, "Products.SNo")
            RptTOCopy.cellProductCode.DataBindings.Add("Text", ds, "Products.ProductCode")
            RptTOCopy.cellProductName.DataBindings.Add("Text", ds, "Products.ProductName")
            RptTOCopy.cellQty.DataBindings.Add("Text", ds, "Products.Quantity")
            RptTOCopy.cellUnits.DataBindings.Add("Text", ds, "Products.UnitDescription")
            RptTOCopy.cellMRP.DataBindings.Add("Text", ds, "Products.UnitMRP")
            RptTOCopy.cellAmount.DataBindings.Add("Text", ds, "Products.MRPTotal")
            Errorcheck = "16"

            RptTOCopy.celltotItems.Text = totaled.ToString
            RptTOCopy.lblForStoreBrand.Text = "For " & StoreName
            Errorcheck = "17"
            ' Terms come from a per-store RTF file when one exists, so store 12 uses
            ' internalbills/12.rtf; otherwise the shared Terms.rtf is used. With neither file, the
            ' terms control keeps its designed content. MapPath needs a current HTTP request.
            If File.Exists(HttpContext.Current.Request.MapPath("/shopaid/billpages/internalbills/" & Print_StoreCode & ".rtf")) Then
                RptTOCopy.XrRTFTerms.LoadFile(HttpContext.Current.Request.MapPath("/shopaid/billpages/internalbills/" & Print_StoreCode & ".rtf"))
            ElseIf File.Exists(HttpContext.Current.Request.MapPath("/shopaid/billpages/internalbills/Terms.rtf")) Then
                RptTOCopy.XrRTFTerms.LoadFile(HttpContext.Current.Request.MapPath("/shopaid/billpages/internalbills/Terms.rtf"))
            End If
            RptTOCopy.lblStatus.Text = "Goods received in good condition"
            ' Remarks get a heading line only when present; otherwise the label is cleared.
            If xmlvoucher.Attributes("Remarks").Value <> "" Then
                RptTOCopy.lblRemarks.Text = "Remarks :" & vbNewLine & xmlvoucher.Attributes("Remarks").Value
            Else
                RptTOCopy.lblRemarks.Text = ""
            End If
            Errorcheck = "18"
            Return RptTOCopy

        Catch ex As Exception
            ' Every failure, including the ApplicationExceptions thrown above, is rewrapped with
            ' the stage marker. Only the message text is kept, not the original exception object.
            Throw New ApplicationException(ex.Message & " Errorcheck - " & Errorcheck)
        Finally

            ' Runs on success and failure alike. The returned report's DataSet was read from XML,
            ' so closing the connection here leaves it intact.
            If Con IsNot Nothing Then
                Con.Close()
            End If
            ' Clears the parameter table left by the detail call.
            If reportdtls IsNot Nothing Then
                reportdtls.Clear()
            End If
        End Try
    End Function
    Public Property FilePath() As String Implements Fennoren.Shopaid.Interfaces.ITOPrint.FilePath
        Get
            Return Print_FilePath
        End Get
        Set(ByVal Value As String)
            Print_FilePath = Value
        End Set
    End Property
    Public Property Mode() As String Implements Fennoren.Shopaid.Interfaces.ITOPrint.Mode
        Get
            Return Print_Mode
        End Get
        Set(ByVal Value As String)
            Print_Mode = Value
        End Set
    End Property

#Region "Public Properties"
    ''' <summary>
    ''' Keys the Store lookup, both precision helpers, the header and detail queries, the store
    ''' details call and the per-store terms file name.
    ''' </summary>
    Public Property StoreCode() As Integer Implements Fennoren.Shopaid.Interfaces.ITOPrint.StoreCode
        Get
            Return Print_StoreCode
        End Get
        Set(ByVal Value As Integer)
            Print_StoreCode = Value
        End Set

    End Property
    ''' <summary>
    ''' Not part of ITOPrint, so callers must set it on the Dorrenia type directly; leaving it at 0
    ''' omits the receiving store details.
    ''' </summary>
    Public Property ToStoreCode() As Integer
        Get
            Return Print_ToStoreCode
        End Get
        Set(ByVal Value As Integer)
            Print_ToStoreCode = Value
        End Set
    End Property
    Public Property TerminalNumber() As Integer Implements Fennoren.Shopaid.Interfaces.ITOPrint.TerminalNumber
        Get
            Return Print_TerminalNumber
        End Get
        Set(ByVal Value As Integer)
            Print_TerminalNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Passed as ToDate to the header and detail queries, and included in the header error message.
    ''' </summary>
    Public Property TransactionDate() As Date Implements Fennoren.Shopaid.Interfaces.ITOPrint.TransactionDate
        Get
            Return Print_TransactionDate
        End Get
        Set(ByVal Value As Date)
            Print_TransactionDate = Value
        End Set
    End Property

    Public Property TransactionNumber() As Integer Implements Fennoren.Shopaid.Interfaces.ITOPrint.TransactionNumber
        Get
            Return Print_TransactionNumber
        End Get
        Set(ByVal Value As Integer)
            Print_TransactionNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Prefixed to the transaction number to form the printed document number, and passed as
    ''' ToSeries.
    ''' </summary>
    Public Property TransactionSeries() As String Implements Fennoren.Shopaid.Interfaces.ITOPrint.TransactionSeries
        Get
            Return Print_TransactionSeries
        End Get
        Set(ByVal Value As String)
            Print_TransactionSeries = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before CreatePrint, because ToLower is called on it and Nothing fails at stage
    ''' 9.
    ''' </summary>
    Public Property Type() As String Implements Fennoren.Shopaid.Interfaces.ITOPrint.Type
        Get
            Return Print_Type
        End Get
        Set(ByVal Value As String)
            Print_Type = Value
        End Set
    End Property
    Public Property ImagePath() As String Implements Fennoren.Shopaid.Interfaces.ITOPrint.ImagePath
        Get
            Return Print_ImagePath
        End Get
        Set(ByVal Value As String)
            Print_ImagePath = Value
        End Set
    End Property

#End Region

End Class
