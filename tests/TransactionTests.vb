' Transaction modes in Production: what each builder sends and which id the reply hands back.
Imports System.Xml
Imports Xunit

Public Class TransactionTests
    Inherits TestBase

    ' Every field that any transaction builder reads; each builder takes only its own.
    Private Const AllFields As String =
        "<RefNo>HLD-2026-00417</RefNo><CustID>100234</CustID><AccountNo>1000234001</AccountNo><Amount>15000.00</Amount>" &
        "<TransactionId>TX2630100077</TransactionId><ExtLoanNo>MG2630100042</ExtLoanNo><LoanNo>MWL-2026-0042</LoanNo>" &
        "<Currency>MWK</Currency><MwiLoanNo>MWL-2026-0042</MwiLoanNo><PrincipalAmount>2000000.00</PrincipalAmount>" &
        "<ValueDate>20260315</ValueDate><MaturityDate>20310315</MaturityDate><InterestBasis>A</InterestBasis>" &
        "<FixedOrVariable>F</FixedOrVariable><DisbursmentAccuntNo>1000234001</DisbursmentAccuntNo>" &
        "<PrincipleRepayAccountNo>1000234001</PrincipleRepayAccountNo><IntrestServiceNo>1000234001</IntrestServiceNo>" &
        "<RepaymentDate>20260415</RepaymentDate><IntRate>18.5</IntRate><MaxIntRate>25</MaxIntRate><InterestSpread>2</InterestSpread>" &
        "<MinIntRate>12</MinIntRate><MisAcctOfficer>7</MisAcctOfficer><InterestKey>MWK-BASE</InterestKey>" &
        "<PrincipleAmount>150000.00</PrincipleAmount><WEFDate>20261201</WEFDate><PaymentAmount>50000.00</PaymentAmount>" &
        "<TransactionType>PREPAY</TransactionType><ChargeCode>PREPAYFEE</ChargeCode><ChargeCurr>MWK</ChargeCurr>" &
        "<ChargeAmount>500.00</ChargeAmount><ChargeAccount>1000234001</ChargeAccount><FixOrVariable>V</FixOrVariable>" &
        "<InterestRate>19</InterestRate><BenchMarkID>MWK-BASE</BenchMarkID><Spread>1.5</Spread><CeilingPrice>26</CeilingPrice>" &
        "<Floorprice>13</Floorprice><ResetFrequency>M</ResetFrequency><PrincipleAccount>1000234001</PrincipleAccount>" &
        "<InterestserviceAccount>1000234001</InterestserviceAccount><ApprovalDate>20261201</ApprovalDate>" &
        "<OfferedUntil>20261231</OfferedUntil><ReviewDate>M12</ReviewDate><ProposalDate>20261120</ProposalDate>" &
        "<ApprovedODAmount>500000.00</ApprovedODAmount><ReleasedODAmount>250000.00</ReleasedODAmount><ODRefNo>100234.0010001</ODRefNo>" &
        "<BenchMarkRate>16</BenchMarkRate><SpreadType>ADD</SpreadType><ODLoanAmount>250000.00</ODLoanAmount>" &
        "<AmountFCY>0</AmountFCY><TransactionCode>601</TransactionCode>"

    ' An expected id of "" means a new record, whose id the core system makes.
    <Theory>
    <InlineData(4, "ofsTransactionInput", "AC.LOCKED.EVENTS", "MWI.BLOCK.SNG", "RefNo", "")>
    <InlineData(26, "ofsTransactionInput", "AC.LOCKED.EVENTS", "MWI.BLOCK.SNG", "RefNo", "TX2630100077")>
    <InlineData(5, "ofsTransactionReverse", "AC.LOCKED.EVENTS", "MWI.BLOCK.REVE.SNG", "RefNo", "HLD-2026-00417")>
    <InlineData(12, "ofsTransactionInput", "MG.MORTGAGE", "ALLETO.MWI.NONREDEM.SNG", "ExtLoanNo", "")>
    <InlineData(14, "ofsTransactionInput", "MG", "MWI.PRIN.INCREASE.SNG", "ExtLoanNo", "MG2630100042")>
    <InlineData(15, "ofsTransactionInput", "MG.PAYMENT", "ALLETO.MWI.LOAN.PREPAY.SNG", "ExtLoanNo", "MG2630100042")>
    <InlineData(16, "ofsTransactionInput", "MG.MORTGAGE", "MAINT.SNG", "ExtLoanNo", "MG2630100042")>
    <InlineData(17, "ofsTransactionInput", "LIMIT", "MWI.SNG", "ExtLoanNo", "TX2630100077")>
    <InlineData(18, "ofsTransactionInput", "LIMIT", "MWI.CHILD.SNG", "ExtLoanNo", "TX2630100077")>
    <InlineData(19, "ofsTransactionInput", "ACCOUNT", "MWI.LIMIT.SNG", "ExtLoanNo", "1000234001")>
    <InlineData(20, "ofsTransactionInput", "ACCOUNT.DEBIT.INT", "ALLETO.MWI.SNG", "ExtLoanNo", "1000234001")>
    <InlineData(22, "ofsTransactionInput", "ALLETO.H.MULTI.ACCOUNTING", "MWI.SEC.ONLINE", "ExtLoanNo", "")>
    <InlineData(23, "ofsTransactionInput", "ALLETO.H.MULTI.ACCOUNTING", "MWI.SEC.REVAL", "ExtLoanNo", "")>
    <InlineData(24, "ofsTransactionAuthorise", "ALLETO.H.MULTI.ACCOUNTING", "MWI.AUTH.SNG", "TransactionId", "TX2630100077")>
    <InlineData(39, "ofsTransactionDelete", "ALLETO.H.MULTI.ACCOUNTING", "MWI.SNG", "TransactionId", "TX2630100077")>
    <InlineData(27, "ofsTransactionReverse", "MG.MORTGAGE", "ALLETO.MWI.NONREDEM.SNG", "TransactionId", "TX2630100077")>
    <InlineData(28, "ofsTransactionReverse", "ALLETO.H.MULTI.ACCOUNTING", "MWI.AUTH.SNG", "TransactionId", "TX2630100077")>
    <InlineData(29, "ofsTransactionReverse", "ALLETO.H.MULTI.ACCOUNTING", "MWI.AUTH.SNG", "TransactionId", "TX2630100077")>
    <InlineData(30, "ofsTransactionReverse", "MG", "MWI.PRIN.INCREASE.SNG", "TransactionId", "TX2630100077")>
    <InlineData(31, "ofsTransactionReverse", "MG.PAYMENT", "ALLETO.MWI.LOAN.PREPAY.SNG", "TransactionId", "TX2630100077")>
    <InlineData(32, "ofsTransactionReverse", "MG.MORTGAGE", "MAINT.SNG", "TransactionId", "TX2630100077")>
    <InlineData(33, "ofsTransactionReverse", "ALLETO.H.MULTI.ACCOUNTING", "MWI.SEC.ONLINE", "TransactionId", "TX2630100077")>
    <InlineData(35, "ofsTransactionReverse", "LIMIT", "MWI.SNG", "TransactionId", "TX2630100077")>
    <InlineData(36, "ofsTransactionReverse", "LIMIT", "MWI.CHILD.SNG", "TransactionId", "TX2630100077")>
    <InlineData(37, "ofsTransactionReverse", "ACCOUNT", "MWI.LIMIT.SNG.SNG", "TransactionId", "TX2630100077")>
    <InlineData(38, "ofsTransactionReverse", "ACCOUNT.DEBIT.INT", "ALLETO.MWI.SNG", "TransactionId", "TX2630100077")>
    Public Sub EachModeSendsItsOperationAndReturnsTheRecordId(ByVal iMode As Integer, ByVal strOperation As String, ByVal strApplication As String, ByVal strVersion As String, ByVal strIdElement As String, ByVal strExpectedId As String)
        ' Run passes this ByRef, so it comes back holding the id of the request row that Run just
        ' created. SentOperation then looks up what was stored under that id.
        Dim iRequest_Id As Integer
        ' Every mode gets the same AllFields data. The reply document carries the Status and the
        ' id element read below.
        Dim xmlDoc As XmlDocument = Run(iMode, AllFields, iRequest_Id)
        Dim xmlNamespaces As XmlNamespaceManager = Nothing
        ' The stored row of Xml_Type 2 with the highest Xml_Id is parsed. The result is the first
        ' child of serviceRequest that is not securityContext.
        Dim xmlSent As XmlElement = SentOperation(iRequest_Id, xmlNamespaces)

        ' LocalName drops any prefix, so only the operation name itself is compared.
        Assert.Equal(strOperation, xmlSent.LocalName)
        Assert.Equal(strApplication, xmlSent.GetAttribute("application"))
        Assert.Equal(strVersion, xmlSent.GetAttribute("version"))
        ' If the reply has no Status element, Text fails with a NullReferenceException instead of
        ' an assertion message.
        Assert.Equal("S", Text(xmlDoc, "/*/Data/Status"))
        ' The id element depends on the mode. Holds and mode 26 use RefNo, modes 12 to 23 use
        ' ExtLoanNo, and authorise, delete and modes 27 to 38 use TransactionId.
        Dim strId As String = Text(xmlDoc, "/*/Data/" & strIdElement)
        ' Modes 4, 12, 22 and 23 are the new-record rows, marked by an empty expected id.
        If strExpectedId = "" Then
            ' A new record is sent with no transactionId child, so the id in the reply has to come
            ' from the core system and must be non-empty.
            Assert.Null(xmlSent.SelectSingleNode("o:transactionId", xmlNamespaces))
            Assert.NotEqual("", strId)
        Else
            ' For existing records the reply returns the given id. For example, mode 5 returns
            ' RefNo HLD-2026-00417, and mode 19 returns the account 1000234001 under ExtLoanNo.
            Assert.Equal(strExpectedId, strId)
        End If
    End Sub

    <Fact>
    Public Sub HoldAndLoanCreationMapTheIncomingFieldsOntoOfsFields()
        Dim iRequest_Id As Integer
        Dim xmlNamespaces As XmlNamespaceManager = Nothing
        ' The reply is ignored because this test checks only the field mapping.
        Run(4, AllFields, iRequest_Id)
        Dim xmlSent As XmlElement = SentOperation(iRequest_Id, xmlNamespaces)
        ' For mode 4, Amount 15000.00 becomes LOCKED.AMOUNT and RefNo becomes MWI.ORDER.NO.
        Assert.Equal("15000.00", xmlSent.SelectSingleNode("o:field[@name='LOCKED.AMOUNT']", xmlNamespaces).InnerText)
        Assert.Equal("HLD-2026-00417", xmlSent.SelectSingleNode("o:field[@name='MWI.ORDER.NO']", xmlNamespaces).InnerText)

        ' NewRequest inserts a fresh row with id MAX+1, so iRequest_Id now names the mode 12
        ' request. SentOperation reads that request and not the hold.
        Run(12, AllFields, iRequest_Id)
        xmlSent = SentOperation(iRequest_Id, xmlNamespaces)
        ' The count covers every field in loan creation, so adding or dropping one mapped field
        ' breaks this line.
        Assert.Equal(18, xmlSent.SelectNodes("o:field", xmlNamespaces).Count)
        ' MaturityDate 20310315 is expected as ORIGINAL.MAT.DATE, and InterestKey is expected as
        ' INTEREST.KEY.
        Assert.Equal("20310315", xmlSent.SelectSingleNode("o:field[@name='ORIGINAL.MAT.DATE']", xmlNamespaces).InnerText)
        Assert.Equal("MWK-BASE", xmlSent.SelectSingleNode("o:field[@name='INTEREST.KEY']", xmlNamespaces).InnerText)
    End Sub

    ' A debit gets a minus sign on a non-zero amount; a debit of 0 leaves AMOUNT.LCY empty but
    ' keeps the foreign amount as given; a credit is sent as received.
    <Theory>
    <InlineData(6, "MWI.AUTH.SNG", "RefNo")>
    <InlineData(25, "MWI.SNG", "TransactionId")>
    Public Sub DebitAndCreditEntriesBecomeOneMultiValueGroupEach(ByVal iMode As Integer, ByVal strVersion As String, ByVal strIdElement As String)
        ' The placeholders are, in order, Type, TxnAmount, TxnAmountFCY and AccountNo. PlCategory
        ' is always sent empty.
        Dim strEntry As String = "<CrDr><Type>{0}</Type><TxnAmount>{1}</TxnAmount><TxnAmountFCY>{2}</TxnAmountFCY><AccountNo>{3}</AccountNo>" &
            "<TransactionCode>203</TransactionCode><ExchRate>1</ExchRate><Narration>TRANSFER</Narration><PlCategory></PlCategory>" &
            "<ProductCategory>6001</ProductCategory><AccountOfficer>7</AccountOfficer><TxnCurr>MWK</TxnCurr></CrDr>"
        ' Three entries are built: a debit of 250.00 on 1000234001, a debit of 0 with a foreign
        ' amount of 10 on 1000234002, and a credit of 250.00 on 1000871001. Their order gives mv
        ' 1, 2 and 3.
        Dim strData As String = "<CustID>100234</CustID><Orderno>ORD-88</Orderno><settlementdate>20261223</settlementdate><TxnCode>203</TxnCode>" &
            "<BookingDate>20261223</BookingDate><Entries>" & String.Format(strEntry, "Dr", "250.00", "0", "1000234001") &
            String.Format(strEntry, "Dr", "0", "10", "1000234002") & String.Format(strEntry, "Cr", "250.00", "0", "1000871001") & "</Entries>"
        Dim iRequest_Id As Integer
        Dim xmlDoc As XmlDocument = Run(iMode, strData, iRequest_Id)
        Dim xmlNamespaces As XmlNamespaceManager = Nothing
        Dim xmlSent As XmlElement = SentOperation(iRequest_Id, xmlNamespaces)

        Assert.Equal(strVersion, xmlSent.GetAttribute("version"))
        ' The count of 45 covers every field in the operation across all three groups. A change to
        ' the fields mapped per entry changes it.
        Assert.Equal(45, xmlSent.SelectNodes("o:field", xmlNamespaces).Count)
        ' In group 1 the debit of 250.00 is sent as -250.00, while its foreign amount of 0 stays
        ' "0" with no sign.
        Assert.Equal("-250.00", xmlSent.SelectSingleNode("o:field[@name='AMOUNT.LCY' and @mv='1']", xmlNamespaces).InnerText)
        Assert.Equal("0", xmlSent.SelectSingleNode("o:field[@name='AMOUNT.FCY' and @mv='1']", xmlNamespaces).InnerText)
        ' Group 2 is a debit of 0, so AMOUNT.LCY is empty. Its foreign amount of 10 is expected as
        ' -10.
        Assert.Equal("", xmlSent.SelectSingleNode("o:field[@name='AMOUNT.LCY' and @mv='2']", xmlNamespaces).InnerText)
        Assert.Equal("-10", xmlSent.SelectSingleNode("o:field[@name='AMOUNT.FCY' and @mv='2']", xmlNamespaces).InnerText)
        ' The credit in group 3 keeps 250.00 unsigned. The account asserted on the next line shows
        ' that group 3 is still the third entry.
        Assert.Equal("250.00", xmlSent.SelectSingleNode("o:field[@name='AMOUNT.LCY' and @mv='3']", xmlNamespaces).InnerText)
        Assert.Equal("1000871001", xmlSent.SelectSingleNode("o:field[@name='ACCOUNT.NUMBER' and @mv='3']", xmlNamespaces).InnerText)
        Assert.Equal("S", Text(xmlDoc, "/*/Data/Status"))
        ' The id element is RefNo for mode 6 and TransactionId for mode 25. Either must be
        ' non-empty.
        Assert.NotEqual("", Text(xmlDoc, "/*/Data/" & strIdElement))
    End Sub

    <Fact>
    Public Sub OnlineSecurityUpdateSplitsAccountsIntoSubValuesAndRevalKeepsThemWhole()
        Dim iRequest_Id As Integer
        Dim xmlNamespaces As XmlNamespaceManager = Nothing
        ' Only the exact AccountNo element is replaced, with two accounts joined by "@#@". Other
        ' account fields keep 1000234001.
        Dim strData As String = AllFields.Replace("<AccountNo>1000234001</AccountNo>", "<AccountNo>1000234001@#@1000234002</AccountNo>")

        Run(22, strData, iRequest_Id)
        ' Only FIELD.VALUE fields are selected, in document order, so index 1 is the second one
        ' sent.
        Dim xmlValues As XmlNodeList = SentOperation(iRequest_Id, xmlNamespaces).SelectNodes("o:field[@name='FIELD.VALUE']", xmlNamespaces)
        ' Mode 22 splits the joined value into two FIELD.VALUE fields. The second carries sv="2"
        ' and the account 1000234002.
        Assert.Equal(2, xmlValues.Count)
        Assert.Equal("1000234002", xmlValues(1).InnerText)
        Assert.Equal("2", CType(xmlValues(1), XmlElement).GetAttribute("sv"))

        ' Each Run writes a new request, so this reads the mode 23 request and not the mode 22
        ' one.
        Run(23, strData, iRequest_Id)
        xmlValues = SentOperation(iRequest_Id, xmlNamespaces).SelectNodes("o:field[@name='FIELD.VALUE']", xmlNamespaces)
        ' Mode 23 sends one FIELD.VALUE that still holds the joined string, separator included.
        Assert.Equal(1, xmlValues.Count)
        Assert.Equal("1000234001@#@1000234002", xmlValues(0).InnerText)
    End Sub

End Class
