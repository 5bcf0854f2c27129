' Builds a sample ZUGFeRD 2.1 invoice with the Aloaha_ZUGFeRD library and reads it back, driven by
' three buttons on a form. Button1 fills the header, buyer, seller, payment, line items, tax and
' totals on one XML object in that order. It then saves the XML to outxml, renders a PDF from a
' Word template and merges the XML into a second PDF. Button2 reloads outxml under German culture,
' saves it again as newxml and renders documents from it. Button3 reloads outxml and walks its
' payment means and document notes, so Button1 must have written outxml before either of the
' others runs.
Imports Aloaha_ZUGFeRD

Public Class Form1
    Dim alo As Aloaha_ZUGFeRD.XML = Nothing
    ''' <summary>
    ''' Receives the filled invoice structure at the end of Button1.
    ''' </summary>
    Dim zug As Aloaha_ZUGFeRD.iXML.ZUGFeRD
    Dim LicenseKey As String = "YOUR-LICENSE-KEY"
    ''' <summary>
    ''' The integer 1 is converted implicitly to the profile enum and passed to the XML constructor
    ''' in Button1.
    ''' </summary>
    Dim ProfileType As Aloaha_ZUGFeRD.iXML.ZUGFeRDProfile = 1
    Dim TestIndicator As Boolean = False
    ''' <summary>
    ''' Copied onto the XML object in Button1, and also decides whether the business process context
    ''' parameter is set.
    ''' </summary>
    Dim isKOSIT As Boolean = True
    Dim Waehrungszeichen As String = "EUR"
    Dim Datumsformat As String = "102"
    Dim KundenNummer As String = "KundenNummer"
    Dim LeitwegID As String = "LeitwegID"
    ''' <summary>
    ''' Button1 overwrites this with True before it is read, so only the direct-debit branch runs
    ''' there.
    ''' </summary>
    Dim IstBankEinzug As Boolean = False

    ''' <summary>
    ''' Written by Button1 and read by Button2 and Button3.
    ''' </summary>
    Dim outxml As String = "o:\temp\testing.xml"
    ''' <summary>
    ''' Written only by Button2, which deletes any existing file first.
    ''' </summary>
    Dim newxml As String = "o:\temp\newtesting.xml"

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' All three buttons stay disabled until the handler ends, so a second click cannot start
        ' another run on the same paths.
        Button1.Enabled = False
        Button2.Enabled = False
        Button3.Enabled = False
        Dim alo As Aloaha_ZUGFeRD.XML
        ' Number-string conversions in this handler use the current culture: "25.25" parses as
        ' 25.25 only under en-US, and the Double values written back as strings get a point as the
        ' decimal separator.
        Dim newCulture As Globalization.CultureInfo = Globalization.CultureInfo.GetCultureInfo("en-US")
        Dim oldCulture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = newCulture
        ' The local alo hides the class field of the same name, so the object built here lives
        ' only for this click.
        alo = New Aloaha_ZUGFeRD.XML(ProfileType, TestIndicator, LicenseKey, Aloaha_ZUGFeRD.iXML.ZUGFeRDVersion.ZUG2p1)
        alo.ZUGfeRDStandard = Aloaha_ZUGFeRD.iXML.ZUGFeRDVersion.ZUG2p1
        alo.EightAfterKommaDigitsfor4 = False
        ' When the check fails, only the message is shown and control goes straight to the cleanup
        ' after End If.
        If Not alo.Licensed(LicenseKey) Then
            MsgBox("Nicht lizensiert")
        Else
            alo.isKOSIT = isKOSIT
            Dim RechnungsNummer = "47110815"
            Dim RechnungsDatum = alo.TodayDate.Document_Date
            Dim Kommentar = "Rechnung gemäß Bestellung"
            Dim Beziehung = ""


            'Wichtig usw hier wird das Invoice-Object erstellt
            alo.CreateInvoice(RechnungsNummer, Kommentar, RechnungsDatum, alo.TodayDate.Document_DateFormat, _
                                 "", Beziehung, Waehrungszeichen)
            ' Set in addition to the currency passed to CreateInvoice.
            alo.InvoiceCurrencyCode = Waehrungszeichen

            ' The document ID is the same string as the invoice number.
            alo.Document_ID = RechnungsNummer
            alo.Document_Type = Aloaha_ZUGFeRD.iXML.DocumentType.Rechnung380
            If isKOSIT Then
                ' Assigned only for KOSIT output; otherwise the object keeps whatever value it
                ' already had.
                alo.BusinessProcessSpecifiedDocumentContextParameter = "urn:fdc:peppol.eu:2017:poacc:billing:01:1.0"
            End If


            '*** Bis hier
            'Wichtig ab hier werden die Blöcke gefüllt
            '***Optionaler Block

            alo.AddSpecifiedProcuringProject("ProjectID", "ProjectName")
            alo.AddBuyerAssignedID("Bestellnummer", "", "")
            alo.AddReceivableSpecifiedTradeAccountingAccount("Buchungsreferenz", "")


            '*** Käufer
            alo.WriteBuyer("Buyer Limited", _
                "12345", "Musterstadt", "Musterstraße", "", "MT", KundenNummer, "MT0000", "", "")
            '***Optional  LeitwegID, dann muss die Kundenummer hier dorthin. Dann muss auch die Belegnummer als Kundennummer verwendet werden.
            alo.BuyerReference = KundenNummer
            ' Trim means a LeitwegID made only of spaces is not written; the field's default value
            ' is non-blank, so it is assigned here.
            If LeitwegID.Trim <> "" Then
                alo.LeitwegID = LeitwegID
            End If
            alo.BuyerCountry = "MT"

            '    zusätzliche optionale Werte
            alo.BuyerName = "Buyer Limited"
            alo.BuyerPostCode = "12345"

            ' Unlike BuyerReference above, this assigns the literal text "KundenNummer" and not
            ' the KundenNummer field.
            alo.BuyerID = "KundenNummer"

            alo.BuyerAddressLine1 = "Musterstraße"

            alo.BuyerCountry = "MT"

            alo.WriteBuyerContactPerson("John Doe", "Einkauf", "kontakt@verkauf.example", _
                                        "+4900000", "")

            alo.BuyerPersonalName = "John Doe"
            alo.BuyerDepartment = "Purchase Department"
            alo.BuyerEmail = "info@firma.example"
            alo.BuyerTelephone = "+490000"
            alo.BuyerCity = "Musterstadt"
            ' The same address is written again after the seller block with True; the comment at
            ' that later line ties that second write to the seller.
            alo.URIUniversalCommunication("info@rechnung.example", "EM") = False

            '*** Verkäufer
            alo.WriteSeller("Muster Handels GmbH", _
                "12345", "Musterstadt", "Haus Nord", "45, Musterstraße", "MT", "MT000000000", "")
            ' Overwritten with "Sales Department" further down, so the later assignment is the
            ' value left on the object.
            alo.SellerDepartment = "Sales"


            '    zusätzliche optionale Werte
            alo.SellerName = "Muster Handels GmbH"

            alo.SellerCity = "Musterstadt"
            alo.SellerAddressLine1 = "Haus Nord"
            alo.SellerAddressLine2 = "Musterstraße"
            alo.SellerCountry = "MT"

            alo.SellerPostCode = "12345"
            alo.SellerID = "4711"
            alo.WriteSellerContactPerson("John Doe", "Verkauf", "kontakt@verkauf.example", _
                                          "+49 1111111", "")
            alo.SellerPersonalName = "John Doe"
            alo.SellerDepartment = "Sales Department"
            alo.SellerEmail = "kontakt@verkauf.example"
            alo.SellerTelephone = "+490000"

            'jetzt auch der erste ab hier seller um cl nach vorne zu setzen
            alo.URIUniversalCommunication("info@rechnung.example", "EM") = True

            ' These locals feed AddPaymentMeans and AddTradePaymentTerms; any that a branch leaves
            ' untouched are passed as empty strings.
            Dim verwendungszweck As String = ""
            Dim PAymentMeansInfo As String = ""
            Dim TradePaymentTermsText As String = "" ' Tag ZahlungsbedingungText


            Dim PaymentDate As String = ""   'wann
            Dim MandateReference As String = "" 'Unique identifier assigned by the Payee for referencing the direct debit mandate.

            Dim SEPADirectDebitDate As String = "" 'fälligkeit
            Dim FinancialInstitutionBIC As String = ""
            Dim PartyName As String = ""
            Dim PayeePartyCreditorFinancialAccountIBAN As String = ""

            'Runden und 2 nach dem Komma, müssen auch 20 beträge sein

            Dim VATSumme As Double = 0.0

            ' The same rate also appears as the literal "19.00" in every AddProduct_Comfort call,
            ' so the two must be changed together.
            Dim TaxRate As Double = 19 '19% für jede Position, es kann nur einen Umsatzsteuersatz geben
            IstBankEinzug = True
            ' With IstBankEinzug forced to True above, this credit-transfer branch is skipped.
            If Not IstBankEinzug Then
                verwendungszweck = "Unser Konto"
                TradePaymentTermsText = "Zahlbar sofort und ohne Abzug"
                PaymentDate = alo.TodayDate.Document_Date
                ' Two credit-transfer entries with different account numbers are added; in the
                ' direct-debit branch, only one entry is added.
                alo.AddPaymentMeans(alo.PaymentMeansCode(iXML.Payment_Means.SEPACreditTransfer), "Sepa Credit Transfer", "MT000000000", verwendungszweck, _
                                    "", "BIC", "", PAymentMeansInfo, False, "", "")
                alo.AddPaymentMeans(alo.PaymentMeansCode(iXML.Payment_Means.SEPACreditTransfer), "Sepa Credit Transfer", "MT111111111", verwendungszweck, _
                                    "", "BIC", "", PAymentMeansInfo, False, "", "")
            Else
                verwendungszweck = ""
                PaymentDate = alo.TodayDate.Document_Date
                TradePaymentTermsText = "Betrag wird eingezogen"
                ' Only the debit branch fills MandateReference, so in the credit-transfer branch
                ' the payment terms get an empty mandate reference.
                MandateReference = "SEPA-Mandat"
                alo.AddPaymentMeans(alo.PaymentMeansCode(iXML.Payment_Means.SEPADirectDebit), "Sepa direct debit", "MT000000000", verwendungszweck, _
                                                        "", "BIC", "", PAymentMeansInfo, True, "", "")
                alo.CreditorReferenceID = "GläubigerID"

            End If

            ' Uses the same invoice date format that was passed to CreateInvoice.
            alo.AddTradePaymentTerms(TradePaymentTermsText, PaymentDate, alo.TodayDate.Document_DateFormat, MandateReference, SEPADirectDebitDate, FinancialInstitutionBIC, PartyName, PayeePartyCreditorFinancialAccountIBAN, "")

            alo.AddSellerAssignedID("Auftragsbestaetigung", "", "")

            alo.PaymentReference = "Invoice No. INV08154711"
            alo.SetDespatchAdviceReferencedDocument("Lieferavisreferenz", "", "")
            ' Starts at 0, and each AddProduct_Comfort result is stored back here; the next two
            ' items then set it explicitly to 1 and 2.
            Dim PositionsNummer As Long = 0
            Dim NotesRabatt As String = "nicht rabattierfähig"
            Dim ProductDescription As String = "500 Blatt Papier"
            Dim ProductID As String
            Dim ProductName As String
            Dim PreisProEinheit As String
            Dim Einheit As String


            '**Erste Position normaler Artikel
            ProductName = "Papier A4"
            ProductID = "TB100A4"
            PreisProEinheit = "10.00"
            Einheit = "C62"
            Dim LineTotalAmount As String = ""
            Dim DivisorAllowance As String = ""
            Dim AllowanceAmount As String = ""
            Dim Stückpreis As Double = 0
            Dim AllowanceActualAmount As String = ""
            Dim BilledQuantity As String = "5.00"
            Dim BasisAmount As String = "1.00"
            Dim LineNetAmount As String = "50.00"

            ' The string "50.00" is converted with the en-US culture, so VATSumme becomes 50.
            VATSumme = VATSumme + LineNetAmount

            PositionsNummer = alo.AddProduct_Comfort(PositionsNummer, NotesRabatt, ProductID, PreisProEinheit, _
                                        Einheit, ProductDescription, ProductName, LineTotalAmount, Waehrungszeichen, _
                                        "", Einheit, False, _
                                        "", "", "", _
                                        BilledQuantity, Waehrungszeichen, BasisAmount, Einheit, "VAT", "S", "19.00", _
                                        "", LineNetAmount, Waehrungszeichen, "", "")

            PositionsNummer = 1
            ProductID = "TB100A3"
            ProductName = "Papier A3"
            PreisProEinheit = "2.00"
            BilledQuantity = "6.00"
            BasisAmount = "1.00"
            LineNetAmount = "12.00"

            ' Adds 12 to the net running total, giving 62.
            VATSumme = VATSumme + LineNetAmount


            PositionsNummer = alo.AddProduct_Comfort(PositionsNummer, NotesRabatt, ProductID, PreisProEinheit, _
                                        Einheit, ProductDescription, ProductName, LineTotalAmount, Waehrungszeichen, _
                                        "", Einheit, False, _
                                        "", "", "", _
                                        BilledQuantity, Waehrungszeichen, BasisAmount, Einheit, "VAT", "S", "19.00", _
                                        "", LineNetAmount, Waehrungszeichen, "", "")

            '**Zweite Position **Beispiel Rabatt
            NotesRabatt = "Rabatt gegeben" 'auch wenn zb 0.00 oder 10% gegeben
            PositionsNummer = 2
            ProductID = "AS0815"
            ProductName = "Anlaufscheibe"
            PreisProEinheit = "15.00"
            ' With a package total of 25.25, an allowance of 3.7875 and a divisor of 10, the unit
            ' price below is (25.25 - 3.7875) / 10 = 2.14625.
            LineTotalAmount = "25.25" ' pro ganzes Paket 
            DivisorAllowance = "10.00"
            AllowanceAmount = ""
            AllowanceActualAmount = "3.7875"
            BasisAmount = "10.00"



            'Runden und 2 nach dem Komma, müssen auch 20 beträge sein

            Stückpreis = (LineTotalAmount - AllowanceActualAmount) / DivisorAllowance

            ' Gives Round(2.14625 * 10, 4) = 21.4625, stored back as a string.
            BilledQuantity = Math.Round(Stückpreis * BasisAmount, 4)
            ' Gives Round(2.14625 * 15, 2) = Round(32.19375, 2) = 32.19.
            LineNetAmount = Math.Round(Stückpreis * PreisProEinheit, 2)

            ' The net total is now 62 + 32.19 = 94.19, which is the basis for all tax and total
            ' figures below.
            VATSumme = VATSumme + LineNetAmount

            PositionsNummer = alo.AddProduct_Comfort(PositionsNummer, NotesRabatt, ProductID, PreisProEinheit, _
                                        Einheit, ProductDescription, ProductName, LineTotalAmount, Waehrungszeichen, _
                                        "", Einheit, False, _
                                        AllowanceActualAmount, Waehrungszeichen, "", _
                                        BilledQuantity, Waehrungszeichen, BasisAmount, Einheit, "VAT", "S", "19.00", _
                                        "", LineNetAmount, Waehrungszeichen, "", "")

            '*** Steuer
            Dim TaxCalculatedAmount As String = Math.Round(VATSumme * TaxRate / 100, 2)
            Dim TaxBasisAmount As String = VATSumme
            Dim TaxTypeCode As String = "VAT"
            ' The category code comes from the library's standard-rate mapping, while each line
            ' item passes the literal "S".
            Dim TaxCategoryCode As String = alo.VatCategoryCode(Aloaha_ZUGFeRD.iXML.VAT_Category.StandardRate)
            Dim TaxApplicablePercent As String = TaxRate
            Dim TaxPointDate As String = "20241231"
            Dim DueDateTypeCode As String = ""
            Dim ExemptionReason As String = ""
            alo.AddTradeTax(TaxCalculatedAmount, Waehrungszeichen, TaxBasisAmount, Waehrungszeichen, TaxTypeCode, TaxCategoryCode, _
                            TaxApplicablePercent, ExemptionReason, TaxPointDate, Datumsformat, DueDateTypeCode, "")

            '*** Summen
            Dim LineTotalSum As String = VATSumme
            ' Computed as Round(94.19 + 17.8961, 2) = 112.09; the due amount is the same because
            ' the prepaid amount is 0.00.
            Dim GrandTotalAmount As String = Math.Round(VATSumme + VATSumme * TaxRate / 100, 2)
            Dim DuePayableAmount As String = Math.Round(VATSumme + VATSumme * TaxRate / 100, 2)
            Dim TaxBasisTotalAmount As String = VATSumme
            Dim TaxTotalAmount As String = Math.Round(VATSumme * TaxRate / 100, 2)
            Dim AllowanceTotalAmount As String = "0.00"
            Dim ChargeTotalAmount As String = "0.00"
            ' Allowance, charge, rounding and prepaid totals are all zero because nothing at
            ' document level changes the amount.
            Dim RoundingAmount As String = "0.00"
            Dim TotalPrepaidAmount As String = "0.00"
            alo.WriteTotals(LineTotalSum, GrandTotalAmount, DuePayableAmount, TaxBasisTotalAmount, TaxTotalAmount, _
                            ChargeTotalAmount, AllowanceTotalAmount, TotalPrepaidAmount, RoundingAmount)

            ' Kept in the class field, so the structure remains reachable after the local alo is
            ' released.
            zug = alo.ZUGFeRD_Structure
            alo.UseASIIOnSave = False
            alo.SaveWithoutUTF8Header = True
            ' Deleting first means the save never meets an existing file at this path.
            If IO.File.Exists(outxml) Then IO.File.Delete(outxml)
            alo.SaveXML(outxml, "", Aloaha_ZUGFeRD.iXML.ZUGFeRDVersion.ZUG2p1)
            ' Last_Error is checked only here; the following document and merge steps run even
            ' when a message was shown.
            If alo.Last_Error <> "" Then MsgBox(alo.Last_Error)

            Dim PdfPath As String = "o:\temp\Rechnung.pdf"
            Dim TemplatePath As String = "o:\temp\template.docx"
            ' Cleared first so the rendered PDF is a new file and not left over from an earlier
            ' run.
            If IO.File.Exists(PdfPath) Then IO.File.Delete(PdfPath)
            ' The document and merge steps below read the invoice just saved to outxml.
            alo.CreateDocFromXML(outxml, PdfPath, TemplatePath, LicenseKey, True, "", True)

            Dim ZUGFeRDPdf As String = "o:\temp\zugferdrechnung.pdf"
            If IO.File.Exists(ZUGFeRDPdf) Then IO.File.Delete(ZUGFeRDPdf)
            ' Needs the PDF just rendered at PdfPath and the saved XML; the result goes to a third
            ' path, which is also cleared first.
            alo.MergeXMLIntoPDF(outxml, PdfPath, ZUGFeRDPdf, True, "", LicenseKey, "", "", "", "")

        End If
        alo = Nothing

        ' Restores the culture saved before the switch to en-US, so other code on the UI thread
        ' formats and parses numbers as before.
        System.Threading.Thread.CurrentThread.CurrentCulture = oldCulture
        Button1.Enabled = True
        Button2.Enabled = True
        Button3.Enabled = True
    End Sub
    
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Button1.Enabled = False
        Button2.Enabled = False
        ' Rendered first; the second render below switches this variable to the merged PDF that
        ' Button1 writes.
        Dim docinpath As String = "o:\temp\wordrechnung.docx"
        Dim docoutpath As String = ""
        Dim alo As Aloaha_ZUGFeRD.XML
        ' Under de-DE, implicit number-string conversions in this handler use a comma as the
        ' decimal separator.
        Dim newCulture As Globalization.CultureInfo = Globalization.CultureInfo.GetCultureInfo("de-DE")
        Dim oldCulture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = newCulture
        alo = New Aloaha_ZUGFeRD.XML(LicenseKey, Aloaha_ZUGFeRD.iXML.ZUGFeRDVersion.ZUG2p1)
        ' Everything below runs only when outxml could be loaded into the structure.
        If alo.FillZUGFeRD_Structure(outxml, LicenseKey) Then

            If IO.File.Exists(newxml) Then IO.File.Delete(newxml)

            ' The documents are rendered only when this save reports success.
            If alo.SaveXML(newxml, LicenseKey, Aloaha_ZUGFeRD.iXML.ZUGFeRDVersion.ZUG2p1) Then


                alo.CreateDocFromXML(newxml, docinpath, docoutpath, LicenseKey, True, "", True)

                docinpath = "o:\temp\zugferdrechnung.pdf"

                ' Same call as above, now with the merged PDF path from Button1 and the
                ' still-empty docoutpath.
                alo.CreateDocFromXML(newxml, docinpath, docoutpath, LicenseKey, True, "", True)

            End If

        End If


        alo = Nothing
        System.Threading.Thread.CurrentThread.CurrentCulture = oldCulture
        Button1.Enabled = True
        Button2.Enabled = True
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click

        ' Unlike the other handlers, this one neither disables buttons nor changes the culture.
        Dim alo As New Aloaha_ZUGFeRD.XML(LicenseKey, Aloaha_ZUGFeRD.iXML.ZUGFeRDVersion.ZUG2p1)
        If alo.Licensed(LicenseKey) Then
            If alo.FillZUGFeRD_Structure(outxml, LicenseKey) Then
                Dim myzug As Aloaha_ZUGFeRD.iXML.ZUGFeRD = alo.ZUGFeRD_Structure

                ' The Nothing test comes first because Length on a missing array would throw, and
                ' Length > 0 guards the index 0 read.
                If Not myzug.TradeSettlement.ReceivedSpecifiedTradeAccountingAccount Is Nothing Then
                    If myzug.TradeSettlement.ReceivedSpecifiedTradeAccountingAccount.Length > 0 Then
                        Dim s As String = myzug.TradeSettlement.ReceivedSpecifiedTradeAccountingAccount(0).AccountID
                        s = myzug.TradeSettlement.ReceivedSpecifiedTradeAccountingAccount(0).AccountReferenceText
                    End If

                End If

                Dim docid As String = alo.Document_ID
                Dim pmcount, rc As Integer
                Dim bic As String
                Dim i, ri As Integer
                Dim iban As String
                Dim pm As Aloaha_ZUGFeRD.iXML.PaymentMeans
                Dim ppt As Integer
                Dim notiz As Aloaha_ZUGFeRD.iXML.DocumentNote
                ' With no payment means, the loop is skipped entirely.
                pmcount = alo.InvoicePaymentMeansCount
                If pmcount > 0 Then
                    For i = 0 To (pmcount - 1)
                        pm = alo.InvoicePaymentMeans(i)
                        ppt = alo.InvoicePaymentMeansCode(i)
                        ' The IBAN is first requested with True; if that returns empty, both IBAN
                        ' and BIC are requested again with False, so the two values always come
                        ' from the same flag.
                        iban = alo.InvoicePaymentMeansIBAN(i, True)
                        bic = alo.InvoicePaymentMeansBIC(i, True)
                        If iban = "" Then
                            iban = alo.InvoicePaymentMeansIBAN(i, False)
                            bic = alo.InvoicePaymentMeansBIC(i, False)
                        Else
                            bic = alo.InvoicePaymentMeansBIC(i, True)
                        End If
                    Next i
                End If
                rc = alo.DocumentNotesCount
                If rc > 0 Then
                    For ri = 0 To (rc - 1)
                        Dim subjectcode As String = ""
                        Dim subjectname As String = ""
                        Dim locale As String = ""
                        ' A note with empty content leaves subjectcode empty before it is passed
                        ' to getDocumentNote.
                        notiz = alo.Invoice_Document_Note(ri)
                        If notiz.Content <> "" Then
                            subjectcode = notiz.Content
                        End If
                        alo.getDocumentNote(ri, subjectcode, subjectname, locale)
                        If subjectcode <> "" Then
                        End If
                    Next ri
                End If
            End If
        Else
            ' Reached only when the license check fails; no file is read in that case.
            MsgBox("Not Licensed")
        End If

    End Sub
End Class
