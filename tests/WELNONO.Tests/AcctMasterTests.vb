Imports System.Xml.Linq
Imports Xunit

''' <summary>
''' The account master screens' checks of an INT_tAcctMst record, called as a screen calls them:
''' the class created by name, its schema and captions set, the screen XML handed in.
''' </summary>
Public Class AcctMasterTests
    Inherits TestDb

    Private Shared ReadOnly Classes As String() = {"BLINTAcctMaster", "BL_EducationAid", "BL_Educationlon", "BL_FundPosition",
        "BL_MedicalAid", "BL_RelaxationLSO", "BL_Solatium", "BL_Topscores", "BL_Uniforms"}

    Private Const Captions As String = "<CAPTIONS><INT_tAcctMst><AcctID>Account Number</AcctID><AcctOpenDt>Opening Date</AcctOpenDt></INT_tAcctMst></CAPTIONS>"

    ''' <summary>
    ''' Slot 0 and the reply's message codes and texts, joined by "|", of one call of fn.
    ''' </summary>
    Private Shared Function Run(ByVal cls As String, ByVal fn As String, ByVal xml As String) As String
        Dim o As Object = Activator.CreateInstance(GetType(WELNONO.BL_Uniforms).Assembly.GetType("WELNONO." & cls, True))
        o.ScrXmlSchema = ""
        o.ScrXmlCaption = Captions
        Dim r() As String = CallByName(o, fn, CallType.Method, xml)
        Dim texts = XElement.Parse(r(1)).Descendants("TEXT").Select(Function(t) t.Value)
        Return r(0) & "|" & Codes(r(1)) & "|" & String.Join(",", texts)
    End Function

    Private Shared Function Record(ByVal br As String, ByVal prd As String, ByVal acct As String, ByVal gl As String, ByVal opened As String) As XElement
        Return <INT_tAcctMst><BrID><%= br %></BrID><PrdID><%= prd %></PrdID><AcctID><%= acct %></AcctID>
                   <GLHeadId><%= gl %></GLHeadId><AcctOpenDt><%= opened %></AcctOpenDt></INT_tAcctMst>
    End Function

    Private Shared Function Cross(ByVal cases As Object()()) As IEnumerable(Of Object())
        Return From c In Classes, k In cases Select New Object() {c}.Concat(k).ToArray()
    End Function

    ' Branch, product, account, menu, operation tag, then the expected slot 0|codes|texts.
    Public Shared ReadOnly Property KeyCases As IEnumerable(Of Object())
        Get
            Return Cross({
                New Object() {"002", "P01", "0000002", "M01", "M", "-1||"},
                New Object() {"002", "P01", "0000002", "M02", "M", "0|V012|The branch is not valid for the user's branch"},
                New Object() {"001", "P99", "0000001", "M01", "M", "0|V009|The product does not exist"},
                New Object() {"001", "P01", "0000001", "M01", "N", "0|V023|Account Number already exists"},
                New Object() {"001", "P01", "0000009", "M01", "M", "0|V015|The account does not exist"}})
        End Get
    End Property

    <Theory, MemberData(NameOf(KeyCases))>
    Public Sub KeyValidationChecksBranchProductAndAccount(cls As String, br As String, prd As String, acct As String, mnu As String, oprtn As String, expected As String)
        Assert.Equal(expected, Run(cls, "FnKeyvaldtn", Screen({Record(br, prd, acct, "GL100", "01/01/2026")}, mnu, oprtn)))
    End Sub

    ' Account, GL head, opening date, operation tag, then the expected slot 0|codes|texts.
    Public Shared ReadOnly Property RecordCases As IEnumerable(Of Object())
        Get
            Return Cross({
                New Object() {"0000009", "GL100", "15/12/2026", "GC", "-1||"},
                New Object() {"0000001", "GL100", "01/01/2026", "N", "-1||"},
                New Object() {"0000001", "GL100", "01/01/2026", "GC", "0|V023|Account Number already exists"},
                New Object() {"0000001", "", "01/01/2026", "GC", "0|V011|The GL head is not mapped to the product"},
                New Object() {"0000009", "GL100", "16/12/2026", "GC", "0|V007|Opening Date must not be later than Business Date"}})
        End Get
    End Property

    <Theory, MemberData(NameOf(RecordCases))>
    Public Sub RecordValidationChecksHeadOpeningDateAndNewAccount(cls As String, acct As String, gl As String, opened As String, oprtn As String, expected As String)
        Assert.Equal(expected, Run(cls, "FnRecordValidation", Screen({Record("001", "P01", acct, gl, opened)}, "M01", oprtn)))
    End Sub

    ' One screen object, called again after a refusal: the reply holds only the new call's messages.
    <Fact>
    Public Sub ReusedScreenObjectRepliesWithItsOwnMessagesOnly()
        Dim bl As New BL_MedicalAid With {.ScrXmlSchema = "", .ScrXmlCaption = Captions}
        Assert.Equal("V012", Codes(bl.FnKeyvaldtn(Screen({Record("002", "P01", "0000002", "GL100", "01/01/2026")}, "M02", "M"))(1)))
        Dim r = bl.FnRecordValidation(Screen({Record("001", "P01", "0000001", "GL100", "01/01/2026")}, "M01", "N"))
        Assert.Equal("-1|", r(0) & "|" & Codes(r(1)))
    End Sub
End Class
