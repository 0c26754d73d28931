Imports System.Globalization
Imports System.IO
Imports System.Xml.Linq

''' <summary>
''' The tests' database, made once from the shipped schema and seed.sql, and the screen XML they
''' send. Every test class inherits it, so that the day-first culture and the database are set.
''' </summary>
Public MustInherit Class TestDb
    Private Shared ReadOnly Made As New Lazy(Of Boolean)(AddressOf MakeDb)

    Protected Sub New()
        CultureInfo.CurrentCulture = New CultureInfo("hi-IN")
        Dim unused = Made.Value
    End Sub

    Private Shared Function MakeDb() As Boolean
        Dim file As String = Path.Combine(Path.GetTempPath(), "welnono-test-" & Guid.NewGuid().ToString("N") & ".db")
        Global.WELNONO.My.MySettings.Default.ConnectionString = "Data Source=" & file
        Dim db As New WELNONO.DAL_WELNONO.clsWELNONO
        db.FnCreateSchema()
        db.FnExecScalar(IO.File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "seed.sql")))
        Return True
    End Function

    ''' <summary>
    ''' A screen XML: the session values, then the tables.
    ''' </summary>
    Public Shared Function Screen(ByVal tables As XElement(), Optional ByVal mnuId As String = "M01", Optional ByVal oprtn As String = "N", Optional ByVal busnsDt As String = "15/12/2026") As String
        Return (<WELNONO>
                    <ENTVAR><evUsrId>U1</evUsrId><evMnuId><%= mnuId %></evMnuId><evBrID>001</evBrID><evDateTime>20261215101500</evDateTime>
                        <evLogDt>15/12/2026</evLogDt><evBusnsDt><%= busnsDt %></evBusnsDt><evUsrBrwLang>en-US</evUsrBrwLang><evOprtnTag><%= oprtn %></evOprtnTag></ENTVAR>
                    <%= tables %>
                </WELNONO>).ToString()
    End Function

    ''' <summary>
    ''' A TBLCONTROL row whose BOXML holds one HDR per (branch, product, account).
    ''' </summary>
    Public Shared Function Control(ParamArray hdrs As String()()) As XElement
        Dim bo = <BO><%= From h In hdrs Select <HDR><BrID><%= h(0) %></BrID><PrdID><%= h(1) %></PrdID><AcctID><%= h(2) %></AcctID></HDR> %></BO>
        Return <TBLCONTROL><BOXML><%= bo.ToString() %></BOXML><HdrCnt><%= hdrs.Length %></HdrCnt></TBLCONTROL>
    End Function

    ''' <summary>
    ''' The message codes of a reply, comma-separated in order.
    ''' </summary>
    Public Shared Function Codes(ByVal reply As String) As String
        If String.IsNullOrEmpty(reply) Then Return ""
        Return String.Join(",", XElement.Parse(reply).Descendants("CODE").Select(Function(c) c.Value))
    End Function
End Class
