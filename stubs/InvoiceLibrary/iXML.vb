' Stand-in for the outside invoice library that Form1.vb imports: the invoice types under iXML.
Namespace iXML

    Public Enum ZUGFeRDProfile
        Comfort = 1
    End Enum

    Public Enum ZUGFeRDVersion
        ZUG2p1
    End Enum

    ''' <summary>Invoice type codes of UNTDID 1001.</summary>
    Public Enum DocumentType
        Rechnung380 = 380
    End Enum

    ''' <summary>Payment means codes of UNTDID 4461.</summary>
    Public Enum Payment_Means
        SEPACreditTransfer = 58
        SEPADirectDebit = 59
    End Enum

    ''' <summary>Duty or tax category codes of UNTDID 5305, in the order of XML.VatCategoryCode.</summary>
    Public Enum VAT_Category
        StandardRate
    End Enum

    Public Class DocumentDate
        Public Document_Date, Document_DateFormat As String
    End Class

    Public Class PaymentMeans
        Public TypeCode, Information As String
    End Class

    Public Class DocumentNote
        Public Content As String
    End Class

    Public Class TradeAccountingAccount
        Public AccountID, AccountReferenceText As String
    End Class

    Public Class TradeSettlement
        Public ReceivedSpecifiedTradeAccountingAccount As TradeAccountingAccount()
    End Class

    ''' <summary>
    ''' One invoice, held as its Cross Industry Invoice tree: the builder calls of XML write into it,
    ''' SaveXML writes it out and FillZUGFeRD_Structure reads it in.
    ''' </summary>
    Public Class ZUGFeRD
        Public Invoice As XElement = XML.NewInvoice()

        Public ReadOnly Property TradeSettlement As TradeSettlement
            Get
                Return New TradeSettlement With {.ReceivedSpecifiedTradeAccountingAccount =
                    (From a In XML.Nodes(Invoice, XML.Settlement & "ReceivableSpecifiedTradeAccountingAccount")
                     Select New TradeAccountingAccount With {.AccountID = XML.Text(a, "ID"), .AccountReferenceText = XML.Text(a, "TypeCode")}).ToArray}
            End Get
        End Property
    End Class
End Namespace
