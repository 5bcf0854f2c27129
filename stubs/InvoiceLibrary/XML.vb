' Stand-in for the outside invoice library that Form1.vb imports: XML builds, saves and reads one
' invoice as a UN/CEFACT Cross Industry Invoice (ZUGFeRD 2.x). Rendering documents and putting the
' XML into a PDF stand for a renderer and a PDF toolkit, which this stand-in does not rebuild.
Public Class XML
    Friend Shared ReadOnly Rsm As XNamespace = "urn:un:unece:uncefact:data:standard:CrossIndustryInvoice:100"
    Friend Shared ReadOnly Ram As XNamespace = "urn:un:unece:uncefact:data:standard:ReusableAggregateBusinessInformationEntity:100"
    Friend Shared ReadOnly Udt As XNamespace = "urn:un:unece:uncefact:data:standard:UnqualifiedDataType:100"
    Friend Shared ReadOnly Qdt As XNamespace = "urn:un:unece:uncefact:data:standard:QualifiedDataType:100"
    Friend Const Context = "ExchangedDocumentContext/"
    Friend Const Agreement = "SupplyChainTradeTransaction/ApplicableHeaderTradeAgreement/"
    Friend Const Buyer = Agreement & "BuyerTradeParty/"
    Friend Const Seller = Agreement & "SellerTradeParty/"
    Friend Const Settlement = "SupplyChainTradeTransaction/ApplicableHeaderTradeSettlement/"

    ''' <summary>
    ''' The order of siblings in the standard's schema; a name not listed comes first among its siblings.
    ''' </summary>
    Private Shared ReadOnly Order As String() = ("ExchangedDocument SupplyChainTradeTransaction " &
        "BusinessProcessSpecifiedDocumentContextParameter GuidelineSpecifiedDocumentContextParameter " &
        "ApplicableHeaderTradeAgreement ApplicableHeaderTradeDelivery ApplicableHeaderTradeSettlement " &
        "SpecifiedTradeProduct SpecifiedLineTradeAgreement SpecifiedLineTradeDelivery SpecifiedLineTradeSettlement " &
        "SellerTradeParty BuyerTradeParty SellerOrderReferencedDocument BuyerOrderReferencedDocument SpecifiedProcuringProject " &
        "GrossPriceProductTradePrice NetPriceProductTradePrice PaymentReference InvoiceCurrencyCode " &
        "SpecifiedTradeSettlementPaymentMeans ApplicableTradeTax SpecifiedTradeSettlementLineMonetarySummation " &
        "SpecifiedTradePaymentTerms SpecifiedTradeSettlementHeaderMonetarySummation ReceivableSpecifiedTradeAccountingAccount " &
        "ID IssuerAssignedID BuyerAssignedID LineID Name Description SpecifiedLegalOrganization DefinedTradeContact " &
        "PostalTradeAddress URIUniversalCommunication SpecifiedTaxRegistration DepartmentName TelephoneUniversalCommunication " &
        "FaxUniversalCommunication EmailURIUniversalCommunication LineOne LineTwo CityName CountryID CardholderName " &
        "TypeCode Information ApplicableTradeSettlementFinancialCard PayerPartyDebtorFinancialAccount " &
        "PayeePartyCreditorFinancialAccount PayerSpecifiedDebtorFinancialInstitution PayeeSpecifiedCreditorFinancialInstitution " &
        "IssueDateTime IncludedNote Content SubjectCode ExemptionReason BasisAmount CategoryCode ExemptionReasonCode TaxPointDate DueDateTypeCode " &
        "RateApplicablePercent AccountName ProprietaryID DueDateDateTime DirectDebitMandateID PartialPaymentAmount " &
        "PayeeTradeParty FormattedIssueDateTime BasisQuantity AppliedTradeAllowanceCharge ActualAmount Reason " &
        "ChargeTotalAmount AllowanceTotalAmount TaxBasisTotalAmount TaxTotalAmount RoundingAmount GrandTotalAmount " &
        "TotalPrepaidAmount DuePayableAmount").Split(" "c)

    Public ReadOnly ZUGFeRD_Structure As New iXML.ZUGFeRD
    Public Property ZUGfeRDStandard As iXML.ZUGFeRDVersion
    Public Property EightAfterKommaDigitsfor4 As Boolean
    Public Property isKOSIT As Boolean
    Public Property UseASIIOnSave As Boolean
    Public Property SaveWithoutUTF8Header As Boolean
    Public Property Last_Error As String = ""
    Private ReadOnly TestIndicator As Boolean

    Public Sub New(Profile As iXML.ZUGFeRDProfile, TestIndicator As Boolean, LicenseKey As String, Version As iXML.ZUGFeRDVersion)
        Me.New(LicenseKey, Version)
        Me.TestIndicator = TestIndicator
    End Sub

    Public Sub New(LicenseKey As String, Version As iXML.ZUGFeRDVersion)
        ZUGfeRDStandard = Version
    End Sub

    ''' <summary>There is no licence here: every key is refused.</summary>
    Public Function Licensed(LicenseKey As String) As Boolean
        Return False
    End Function

    Public Function TodayDate() As iXML.DocumentDate
        Return New iXML.DocumentDate With {.Document_Date = Date.Today.ToString("yyyyMMdd"), .Document_DateFormat = "102"}
    End Function

    Public Function PaymentMeansCode(Means As iXML.Payment_Means) As String
        Return CInt(Means).ToString
    End Function

    Public Function VatCategoryCode(Category As iXML.VAT_Category) As String
        Return {"S"}(Category)
    End Function

#Region "Builder calls"
    Public Sub CreateInvoice(ID As String, Note As String, IssueDate As String, DateFormat As String, Name As String, NoteSubjectCode As String, Currency As String)
        Invoice = NewInvoice()
        Put(Context & "TestIndicator/udt:Indicator", TestIndicator.ToString.ToLower)
        ' EN 16931 for the Comfort profile, the only one here; XRechnung, the KOSIT standard, builds on it.
        Put(Context & "GuidelineSpecifiedDocumentContextParameter/ID", "urn:cen.eu:en16931:2017" & If(isKOSIT, "#compliant#urn:xeinkauf.de:kosit:xrechnung_3.0", ""))
        Put("ExchangedDocument/ID", ID)
        Put("ExchangedDocument/Name", Name)
        Put("ExchangedDocument/IssueDateTime/udt:DateTimeString", IssueDate, "format", DateFormat)
        If Note <> "" Then
            Dim n = Node(Invoice, "ExchangedDocument/IncludedNote", True)
            Put("Content", Note, , , n)
            Put("SubjectCode", NoteSubjectCode, , , n)
        End If
        InvoiceCurrencyCode = Currency
    End Sub

    Public WriteOnly Property InvoiceCurrencyCode As String
        Set
            Put(Settlement & "InvoiceCurrencyCode", value)
        End Set
    End Property

    Public Property Document_ID As String
        Get
            Return Text(Invoice, "ExchangedDocument/ID")
        End Get
        Set
            Put("ExchangedDocument/ID", value)
        End Set
    End Property

    Public WriteOnly Property Document_Type As iXML.DocumentType
        Set
            Put("ExchangedDocument/TypeCode", CInt(value).ToString)
        End Set
    End Property

    Public WriteOnly Property BusinessProcessSpecifiedDocumentContextParameter As String
        Set
            Put(Context & "BusinessProcessSpecifiedDocumentContextParameter/ID", value)
        End Set
    End Property

    Public Sub AddSpecifiedProcuringProject(ID As String, Name As String)
        Put(Agreement & "SpecifiedProcuringProject/ID", ID)
        Put(Agreement & "SpecifiedProcuringProject/Name", Name)
    End Sub

    Public Sub AddBuyerAssignedID(ID As String, IssueDate As String, DateFormat As String)
        Reference(Agreement & "BuyerOrderReferencedDocument", ID, IssueDate, DateFormat)
    End Sub

    Public Sub AddSellerAssignedID(ID As String, IssueDate As String, DateFormat As String)
        Reference(Agreement & "SellerOrderReferencedDocument", ID, IssueDate, DateFormat)
    End Sub

    Public Sub SetDespatchAdviceReferencedDocument(ID As String, IssueDate As String, DateFormat As String)
        Reference("SupplyChainTradeTransaction/ApplicableHeaderTradeDelivery/DespatchAdviceReferencedDocument", ID, IssueDate, DateFormat)
    End Sub

    Private Sub Reference(Path As String, ID As String, IssueDate As String, DateFormat As String)
        Put(Path & "/IssuerAssignedID", ID)
        Put(Path & "/FormattedIssueDateTime/qdt:DateTimeString", IssueDate, "format", DateFormat)
    End Sub

    Public Sub AddReceivableSpecifiedTradeAccountingAccount(AccountID As String, AccountReferenceText As String)
        Dim a = Node(Invoice, Settlement & "ReceivableSpecifiedTradeAccountingAccount", True)
        Put("ID", AccountID, , , a)
        Put("TypeCode", AccountReferenceText, , , a)
    End Sub

    Public Sub WriteBuyer(Name As String, PostCode As String, City As String, Street As String, AddressLine2 As String, Country As String,
                          ID As String, VATID As String, TaxNumber As String, LegalOrganizationID As String)
        WriteParty(Buyer, Name, PostCode, City, Street, AddressLine2, Country, VATID, TaxNumber)
        BuyerID = ID
        Put(Buyer & "SpecifiedLegalOrganization/ID", LegalOrganizationID)
    End Sub

    Public Sub WriteSeller(Name As String, PostCode As String, City As String, Street As String, AddressLine2 As String, Country As String,
                           VATID As String, TaxNumber As String)
        WriteParty(Seller, Name, PostCode, City, Street, AddressLine2, Country, VATID, TaxNumber)
    End Sub

    Private Sub WriteParty(Party As String, Name As String, PostCode As String, City As String, Street As String, AddressLine2 As String,
                           Country As String, VATID As String, TaxNumber As String)
        Put(Party & "Name", Name)
        Put(Party & "PostalTradeAddress/PostcodeCode", PostCode)
        Put(Party & "PostalTradeAddress/LineOne", Street)
        Put(Party & "PostalTradeAddress/LineTwo", AddressLine2)
        Put(Party & "PostalTradeAddress/CityName", City)
        Put(Party & "PostalTradeAddress/CountryID", Country)
        If VATID <> "" Then Put("ID", VATID, "schemeID", "VA", Node(Invoice, Party & "SpecifiedTaxRegistration", True))
        If TaxNumber <> "" Then Put("ID", TaxNumber, "schemeID", "FC", Node(Invoice, Party & "SpecifiedTaxRegistration", True))
    End Sub

    Public Sub WriteBuyerContactPerson(PersonName As String, Department As String, Email As String, Telephone As String, Fax As String)
        WriteContact(Buyer, PersonName, Department, Email, Telephone, Fax)
    End Sub

    Public Sub WriteSellerContactPerson(PersonName As String, Department As String, Email As String, Telephone As String, Fax As String)
        WriteContact(Seller, PersonName, Department, Email, Telephone, Fax)
    End Sub

    Private Sub WriteContact(Party As String, PersonName As String, Department As String, Email As String, Telephone As String, Fax As String)
        Put(Party & "DefinedTradeContact/PersonName", PersonName)
        Put(Party & "DefinedTradeContact/DepartmentName", Department)
        Put(Party & "DefinedTradeContact/TelephoneUniversalCommunication/CompleteNumber", Telephone)
        Put(Party & "DefinedTradeContact/FaxUniversalCommunication/CompleteNumber", Fax)
        Put(Party & "DefinedTradeContact/EmailURIUniversalCommunication/URIID", Email)
    End Sub

    ''' <summary>The electronic address of the seller when set to True, else of the buyer.</summary>
    Public WriteOnly Property URIUniversalCommunication(URI As String, SchemeID As String) As Boolean
        Set(isSeller As Boolean)
            Put(If(isSeller, Seller, Buyer) & "URIUniversalCommunication/URIID", URI, "schemeID", SchemeID)
        End Set
    End Property

    ''' <summary>The buyer reference; XRechnung carries the Leitweg-ID in it.</summary>
    Public WriteOnly Property BuyerReference As String
        Set
            Put(Agreement & "BuyerReference", value)
        End Set
    End Property

    Public WriteOnly Property LeitwegID As String
        Set
            BuyerReference = value
        End Set
    End Property

    Public WriteOnly Property BuyerID As String
        Set
            Put(Buyer & "ID", value)
        End Set
    End Property

    Public WriteOnly Property BuyerName As String
        Set
            Put(Buyer & "Name", value)
        End Set
    End Property

    Public WriteOnly Property BuyerPersonalName As String
        Set
            Put(Buyer & "DefinedTradeContact/PersonName", value)
        End Set
    End Property

    Public WriteOnly Property BuyerDepartment As String
        Set
            Put(Buyer & "DefinedTradeContact/DepartmentName", value)
        End Set
    End Property

    Public WriteOnly Property BuyerTelephone As String
        Set
            Put(Buyer & "DefinedTradeContact/TelephoneUniversalCommunication/CompleteNumber", value)
        End Set
    End Property

    Public WriteOnly Property BuyerEmail As String
        Set
            Put(Buyer & "DefinedTradeContact/EmailURIUniversalCommunication/URIID", value)
        End Set
    End Property

    Public WriteOnly Property BuyerPostCode As String
        Set
            Put(Buyer & "PostalTradeAddress/PostcodeCode", value)
        End Set
    End Property

    Public WriteOnly Property BuyerAddressLine1 As String
        Set
            Put(Buyer & "PostalTradeAddress/LineOne", value)
        End Set
    End Property

    Public WriteOnly Property BuyerCity As String
        Set
            Put(Buyer & "PostalTradeAddress/CityName", value)
        End Set
    End Property

    Public WriteOnly Property BuyerCountry As String
        Set
            Put(Buyer & "PostalTradeAddress/CountryID", value)
        End Set
    End Property

    Public WriteOnly Property SellerID As String
        Set
            Put(Seller & "ID", value)
        End Set
    End Property

    Public WriteOnly Property SellerName As String
        Set
            Put(Seller & "Name", value)
        End Set
    End Property

    Public WriteOnly Property SellerPersonalName As String
        Set
            Put(Seller & "DefinedTradeContact/PersonName", value)
        End Set
    End Property

    Public WriteOnly Property SellerDepartment As String
        Set
            Put(Seller & "DefinedTradeContact/DepartmentName", value)
        End Set
    End Property

    Public WriteOnly Property SellerTelephone As String
        Set
            Put(Seller & "DefinedTradeContact/TelephoneUniversalCommunication/CompleteNumber", value)
        End Set
    End Property

    Public WriteOnly Property SellerEmail As String
        Set
            Put(Seller & "DefinedTradeContact/EmailURIUniversalCommunication/URIID", value)
        End Set
    End Property

    Public WriteOnly Property SellerPostCode As String
        Set
            Put(Seller & "PostalTradeAddress/PostcodeCode", value)
        End Set
    End Property

    Public WriteOnly Property SellerAddressLine1 As String
        Set
            Put(Seller & "PostalTradeAddress/LineOne", value)
        End Set
    End Property

    Public WriteOnly Property SellerAddressLine2 As String
        Set
            Put(Seller & "PostalTradeAddress/LineTwo", value)
        End Set
    End Property

    Public WriteOnly Property SellerCity As String
        Set
            Put(Seller & "PostalTradeAddress/CityName", value)
        End Set
    End Property

    Public WriteOnly Property SellerCountry As String
        Set
            Put(Seller & "PostalTradeAddress/CountryID", value)
        End Set
    End Property

    ''' <summary>
    ''' IsDebtorAccount True: the account is the payer's, to be debited (direct debit); False: the payee's,
    ''' to be paid into.
    ''' </summary>
    Public Sub AddPaymentMeans(TypeCode As String, Information As String, IBAN As String, AccountName As String, ProprietaryID As String,
                               BIC As String, BankName As String, MoreInformation As String, IsDebtorAccount As Boolean,
                               CardID As String, CardholderName As String)
        Dim pm = Node(Invoice, Settlement & "SpecifiedTradeSettlementPaymentMeans", True)
        Put("TypeCode", TypeCode, , , pm)
        Put("Information", Information, , , pm)
        If MoreInformation <> "" Then Node(pm, "Information", True).Value = MoreInformation
        Put("ApplicableTradeSettlementFinancialCard/ID", CardID, , , pm)
        Put("ApplicableTradeSettlementFinancialCard/CardholderName", CardholderName, , , pm)
        Put(Account(IsDebtorAccount) & "IBANID", IBAN, , , pm)
        Put(Account(IsDebtorAccount) & "AccountName", AccountName, , , pm)
        Put(Account(IsDebtorAccount) & "ProprietaryID", ProprietaryID, , , pm)
        Put(Bank(IsDebtorAccount) & "BICID", BIC, , , pm)
        Put(Bank(IsDebtorAccount) & "Name", BankName, , , pm)
    End Sub

    Private Shared Function Account(IsDebtorAccount As Boolean) As String
        Return If(IsDebtorAccount, "PayerPartyDebtorFinancialAccount/", "PayeePartyCreditorFinancialAccount/")
    End Function

    Private Shared Function Bank(IsDebtorAccount As Boolean) As String
        Return If(IsDebtorAccount, "PayerSpecifiedDebtorFinancialInstitution/", "PayeeSpecifiedCreditorFinancialInstitution/")
    End Function

    Public WriteOnly Property CreditorReferenceID As String
        Set
            Put(Settlement & "CreditorReferenceID", value)
        End Set
    End Property

    Public WriteOnly Property PaymentReference As String
        Set
            Put(Settlement & "PaymentReference", value)
        End Set
    End Property

    ''' <summary>
    ''' The terms and, where given, who is paid: DirectDebitDate is the due date of a direct debit when no
    ''' DueDate is given, and the payee's name goes into the terms' PayeeTradeParty. The standard has no
    ''' element for a bank account in the terms: PayeeBIC and PayeeIBAN belong in AddPaymentMeans and are
    ''' not written here.
    ''' </summary>
    Public Sub AddTradePaymentTerms(Description As String, DueDate As String, DateFormat As String, DirectDebitMandateID As String,
                                    DirectDebitDate As String, PayeeBIC As String, PayeeName As String, PayeeIBAN As String,
                                    PartialPaymentAmount As String)
        Dim t = Node(Invoice, Settlement & "SpecifiedTradePaymentTerms", True)
        Put("Description", Description, , , t)
        Put("DueDateDateTime/udt:DateTimeString", If(DueDate <> "", DueDate, DirectDebitDate), "format", DateFormat, t)
        Put("DirectDebitMandateID", DirectDebitMandateID, , , t)
        Put("PartialPaymentAmount", PartialPaymentAmount, , , t)
        Put("PayeeTradeParty/Name", PayeeName, , , t)
    End Sub

    ''' <summary>Adds the line after LastLineID and returns its number.</summary>
    Public Function AddProduct_Comfort(LastLineID As Long, Note As String, SellerAssignedID As String, NetPrice As String, Unit As String,
                                       Description As String, Name As String, GrossPrice As String, GrossPriceCurrency As String,
                                       GrossBasisQuantity As String, GrossBasisUnit As String, IsCharge As Boolean,
                                       AllowanceChargeAmount As String, AllowanceChargeCurrency As String, AllowanceChargeReason As String,
                                       BilledQuantity As String, NetPriceCurrency As String, NetBasisQuantity As String, NetBasisUnit As String,
                                       TaxTypeCode As String, TaxCategoryCode As String, TaxPercent As String, TaxExemptionReason As String,
                                       LineTotalAmount As String, LineTotalCurrency As String, BuyerAssignedID As String, BuyerOrderLineID As String) As Long
        Dim line = Node(Invoice, "SupplyChainTradeTransaction/IncludedSupplyChainTradeLineItem", True)
        Put("AssociatedDocumentLineDocument/LineID", (LastLineID + 1).ToString, , , line)
        Put("AssociatedDocumentLineDocument/IncludedNote/Content", Note, , , line)
        Put("SpecifiedTradeProduct/SellerAssignedID", SellerAssignedID, , , line)
        Put("SpecifiedTradeProduct/BuyerAssignedID", BuyerAssignedID, , , line)
        Put("SpecifiedTradeProduct/Name", Name, , , line)
        Put("SpecifiedTradeProduct/Description", Description, , , line)
        Put("SpecifiedLineTradeAgreement/BuyerOrderReferencedDocument/LineID", BuyerOrderLineID, , , line)
        Dim gross = Put("SpecifiedLineTradeAgreement/GrossPriceProductTradePrice/ChargeAmount", GrossPrice, "currencyID", GrossPriceCurrency, line)
        Put("BasisQuantity", GrossBasisQuantity, "unitCode", GrossBasisUnit, gross?.Parent)
        If AllowanceChargeAmount <> "" Then
            Dim a = Node(line, "SpecifiedLineTradeAgreement/GrossPriceProductTradePrice/AppliedTradeAllowanceCharge", True)
            Put("ChargeIndicator/udt:Indicator", IsCharge.ToString.ToLower, , , a)
            Put("ActualAmount", AllowanceChargeAmount, "currencyID", AllowanceChargeCurrency, a)
            Put("Reason", AllowanceChargeReason, , , a)
        End If
        Put("SpecifiedLineTradeAgreement/NetPriceProductTradePrice/ChargeAmount", NetPrice, "currencyID", NetPriceCurrency, line)
        Put("SpecifiedLineTradeAgreement/NetPriceProductTradePrice/BasisQuantity", NetBasisQuantity, "unitCode", NetBasisUnit, line)
        Put("SpecifiedLineTradeDelivery/BilledQuantity", BilledQuantity, "unitCode", Unit, line)
        Put("SpecifiedLineTradeSettlement/ApplicableTradeTax/TypeCode", TaxTypeCode, , , line)
        Put("SpecifiedLineTradeSettlement/ApplicableTradeTax/ExemptionReason", TaxExemptionReason, , , line)
        Put("SpecifiedLineTradeSettlement/ApplicableTradeTax/CategoryCode", TaxCategoryCode, , , line)
        Put("SpecifiedLineTradeSettlement/ApplicableTradeTax/RateApplicablePercent", TaxPercent, , , line)
        Put("SpecifiedLineTradeSettlement/SpecifiedTradeSettlementLineMonetarySummation/LineTotalAmount", LineTotalAmount, "currencyID", LineTotalCurrency, line)
        Return LastLineID + 1
    End Function

    Public Sub AddTradeTax(CalculatedAmount As String, CalculatedCurrency As String, BasisAmount As String, BasisCurrency As String,
                           TypeCode As String, CategoryCode As String, Percent As String, ExemptionReason As String,
                           TaxPointDate As String, DateFormat As String, DueDateTypeCode As String, ExemptionReasonCode As String)
        Dim t = Node(Invoice, Settlement & "ApplicableTradeTax", True)
        Put("CalculatedAmount", CalculatedAmount, "currencyID", CalculatedCurrency, t)
        Put("TypeCode", TypeCode, , , t)
        Put("ExemptionReason", ExemptionReason, , , t)
        Put("BasisAmount", BasisAmount, "currencyID", BasisCurrency, t)
        Put("CategoryCode", CategoryCode, , , t)
        Put("ExemptionReasonCode", ExemptionReasonCode, , , t)
        Put("TaxPointDate/udt:DateString", TaxPointDate, "format", DateFormat, t)
        Put("DueDateTypeCode", DueDateTypeCode, , , t)
        Put("RateApplicablePercent", Percent, , , t)
    End Sub

    Public Sub WriteTotals(LineTotal As String, GrandTotal As String, DuePayable As String, TaxBasisTotal As String, TaxTotal As String,
                           ChargeTotal As String, AllowanceTotal As String, TotalPrepaid As String, Rounding As String)
        Const Sums = Settlement & "SpecifiedTradeSettlementHeaderMonetarySummation/"
        Put(Sums & "LineTotalAmount", LineTotal)
        Put(Sums & "ChargeTotalAmount", ChargeTotal)
        Put(Sums & "AllowanceTotalAmount", AllowanceTotal)
        Put(Sums & "TaxBasisTotalAmount", TaxBasisTotal)
        Put(Sums & "TaxTotalAmount", TaxTotal, "currencyID", Text(Invoice, Settlement & "InvoiceCurrencyCode"))
        Put(Sums & "RoundingAmount", Rounding)
        Put(Sums & "GrandTotalAmount", GrandTotal)
        Put(Sums & "TotalPrepaidAmount", TotalPrepaid)
        Put(Sums & "DuePayableAmount", DuePayable)
    End Sub
#End Region

#Region "Saving and reading"
    Public Function SaveXML(Path As String, LicenseKey As String, Version As iXML.ZUGFeRDVersion) As Boolean
        Dim settings As New XmlWriterSettings With {.Indent = True,
            .Encoding = If(UseASIIOnSave, Encoding.ASCII, New UTF8Encoding(Not SaveWithoutUTF8Header))}
        Return Attempt(Sub()
                           Using w = XmlWriter.Create(Path, settings)
                               Invoice.Save(w)
                           End Using
                       End Sub)
    End Function

    Public Function FillZUGFeRD_Structure(Path As String, LicenseKey As String) As Boolean
        Return Attempt(Sub()
                           Dim read = XElement.Load(Path)
                           If read.Name <> Rsm + "CrossIndustryInvoice" Then Throw New XmlException(Path & " holds no Cross Industry Invoice.")
                           Invoice = read
                       End Sub)
    End Function

    ''' <summary>Runs Work: True, or False with the reason in Last_Error.</summary>
    Private Function Attempt(Work As Action) As Boolean
        Try
            Work()
            Last_Error = ""
            Return True
        Catch ex As Exception
            Last_Error = ex.Message
            Return False
        End Try
    End Function

    Public Function InvoicePaymentMeansCount() As Integer
        Return PaymentMeansNodes.Count
    End Function

    Public Function InvoicePaymentMeans(Index As Integer) As iXML.PaymentMeans
        Dim pm = PaymentMeansNodes(Index)
        Return New iXML.PaymentMeans With {.TypeCode = Text(pm, "TypeCode"), .Information = Text(pm, "Information")}
    End Function

    Public Function InvoicePaymentMeansCode(Index As Integer) As Integer
        Return CInt(InvoicePaymentMeans(Index).TypeCode)
    End Function

    ''' <summary>IsDebtorAccount names the account side as in AddPaymentMeans.</summary>
    Public Function InvoicePaymentMeansIBAN(Index As Integer, IsDebtorAccount As Boolean) As String
        Return Text(PaymentMeansNodes(Index), Account(IsDebtorAccount) & "IBANID")
    End Function

    Public Function InvoicePaymentMeansBIC(Index As Integer, IsDebtorAccount As Boolean) As String
        Return Text(PaymentMeansNodes(Index), Bank(IsDebtorAccount) & "BICID")
    End Function

    Public Function DocumentNotesCount() As Integer
        Return NoteNodes.Count
    End Function

    Public Function Invoice_Document_Note(Index As Integer) As iXML.DocumentNote
        Return New iXML.DocumentNote With {.Content = Text(NoteNodes(Index), "Content")}
    End Function

    ''' <summary>Returns the note's content, and its subject code, subject and language.</summary>
    Public Function getDocumentNote(Index As Integer, ByRef SubjectCode As String, ByRef Subject As String, ByRef LanguageID As String) As String
        Dim note = NoteNodes(Index)
        SubjectCode = Text(note, "SubjectCode")
        Subject = Text(note, "Subject")
        LanguageID = If(note.Element(Ram + "Content")?.Attribute("languageID")?.Value, "")
        Return Text(note, "Content")
    End Function

    Private Function PaymentMeansNodes() As List(Of XElement)
        Return Nodes(Invoice, Settlement & "SpecifiedTradeSettlementPaymentMeans").ToList
    End Function

    Private Function NoteNodes() As List(Of XElement)
        Return Nodes(Invoice, "ExchangedDocument/IncludedNote").ToList
    End Function
#End Region

    ''' <summary>Stands for a renderer of documents from a template, which is not rebuilt here.</summary>
    Public Function CreateDocFromXML(XMLPath As String, TemplatePath As String, OutputPath As String, LicenseKey As String,
                                     Overwrite As Boolean, Password As String, Open As Boolean) As Boolean
        Last_Error = "Rendering documents is not available in this stand-in."
        Return False
    End Function

    ''' <summary>Stands for a PDF toolkit, which is not rebuilt here.</summary>
    Public Function MergeXMLIntoPDF(XMLPath As String, PDFPath As String, OutputPath As String, Overwrite As Boolean, Password As String,
                                    LicenseKey As String, Title As String, Author As String, Subject As String, Keywords As String) As Boolean
        Last_Error = "Putting the XML into a PDF is not available in this stand-in."
        Return False
    End Function

#Region "The invoice tree"
    Private Property Invoice As XElement
        Get
            Return ZUGFeRD_Structure.Invoice
        End Get
        Set(value As XElement)
            ZUGFeRD_Structure.Invoice = value
        End Set
    End Property

    Friend Shared Function NewInvoice() As XElement
        Return New XElement(Rsm + "CrossIndustryInvoice", New XAttribute(XNamespace.Xmlns + "rsm", Rsm),
            New XAttribute(XNamespace.Xmlns + "qdt", Qdt), New XAttribute(XNamespace.Xmlns + "ram", Ram), New XAttribute(XNamespace.Xmlns + "udt", Udt))
    End Function

    ''' <summary>The name of a path step: rsm for the three parts of the invoice, the step's prefix, else ram.</summary>
    Private Shared Function QualifiedName(PathStep As String) As XName
        If PathStep.StartsWith("udt:") Then Return Udt + PathStep.Substring(4)
        If PathStep.StartsWith("qdt:") Then Return Qdt + PathStep.Substring(4)
        If {"ExchangedDocumentContext", "ExchangedDocument", "SupplyChainTradeTransaction"}.Contains(PathStep) Then Return Rsm + PathStep
        Return Ram + PathStep
    End Function

    Friend Shared Function Nodes(Parent As XElement, Path As String) As IEnumerable(Of XElement)
        Dim found As IEnumerable(Of XElement) = {Parent}
        For Each s In Path.Split("/"c)
            found = found.Elements(QualifiedName(s))
        Next
        Return found
    End Function

    Friend Shared Function Text(Parent As XElement, Path As String) As String
        Return If(Nodes(Parent, Path).FirstOrDefault?.Value, "")
    End Function

    ''' <summary>Finds the element at Path, making the missing steps in schema order; Fresh makes the last step anew.</summary>
    Private Shared Function Node(Parent As XElement, Path As String, Optional Fresh As Boolean = False) As XElement
        Dim steps = Path.Split("/"c)
        For i = 0 To steps.Length - 1
            Dim name = QualifiedName(steps(i))
            Dim e = If(Fresh AndAlso i = steps.Length - 1, Nothing, Parent.Element(name))
            If e Is Nothing Then
                e = New XElement(name)
                Dim rank = Array.IndexOf(Order, name.LocalName)
                Dim before = Parent.Elements.FirstOrDefault(Function(s) Array.IndexOf(Order, s.Name.LocalName) > rank)
                If before Is Nothing Then Parent.Add(e) Else before.AddBeforeSelf(e)
            End If
            Parent = e
        Next
        Return Parent
    End Function

    ''' <summary>Writes a value, and an attribute where one is given, at Path below Parent (the invoice when none); an empty value is not written.</summary>
    Private Function Put(Path As String, Value As String, Optional Attribute As String = Nothing, Optional AttributeValue As String = "",
                         Optional Parent As XElement = Nothing) As XElement
        If Value = "" Then Return Nothing
        Dim e = Node(If(Parent, Invoice), Path)
        e.Value = Value
        If AttributeValue <> "" Then e.SetAttributeValue(Attribute, AttributeValue)
        Return e
    End Function
#End Region
End Class
