Imports System.Globalization
Imports System.IO

''' <summary>
''' Makes a database from the shipped schema, adds a branch, two products and an account, and sends
''' one medical-aid record through the screen's checks: once good, once with an unknown product.
''' </summary>
Module Program
    Sub Main()
        ' Dates in the record are day first (15/12/2026), which hi-IN reads as day, month, year.
        CultureInfo.CurrentCulture = New CultureInfo("hi-IN")
        Dim file As String = Path.Combine(Path.GetTempPath(), "welnono-example.db")
        ' Deleting any earlier file means each run builds its schema and rows in an empty
        ' database.
        If IO.File.Exists(file) Then IO.File.Delete(file)
        ' clsWELNONO opens every connection from this setting, so it must be set before the first
        ' query.
        Global.WELNONO.My.MySettings.Default.ConnectionString = "Data Source=" & file

        Dim db As New WELNONO.DAL_WELNONO.clsWELNONO
        db.FnCreateSchema()
        db.FnExecScalar("INSERT INTO SAM_tBrMst VALUES (@p0, @p1)", "001", "Main")
        ' The values fill @p0 to @p3 in order, giving two product rows.
        db.FnExecScalar("INSERT INTO SAM_tPrdMst (PrdID, PrdName) VALUES (@p0, @p1), (@p2, @p3)", "P01", "Medical Aid", "P02", "Education Loan")
        db.FnExecScalar("INSERT INTO SAM_tPrdGLHead VALUES (@p0, @p1)", "P01", "GL100")

        ' P01 is in the product master and mapped to GL100; P09 is in neither table, so its run
        ' shows the refusal.
        For Each prdID As String In {"P01", "P09"}
            Dim xml As String = "<WELNONO><ENTVAR><evUsrId>U1</evUsrId><evMnuId>M01</evMnuId><evBrID>001</evBrID>" &
                "<evDateTime>20261215101500</evDateTime><evBusnsDt>15/12/2026</evBusnsDt><evUsrBrwLang>en-US</evUsrBrwLang>" &
                "<evOprtnTag>N</evOprtnTag></ENTVAR><INT_tAcctMst><BrID>001</BrID><PrdID>" & prdID & "</PrdID>" &
                "<AcctID>0000001</AcctID><GLHeadId>GL100</GLHeadId><AcctOpenDt>01/12/2026</AcctOpenDt></INT_tAcctMst></WELNONO>"
            For Each recordCheck As Boolean In {False, True}
                Dim screen As New WELNONO.BL_MedicalAid With {.ScrXmlSchema = "", .ScrXmlCaption = "<CAPTIONS><INT_tAcctMst><AcctID>Account Number</AcctID></INT_tAcctMst></CAPTIONS>"}
                ' Slot 0 is "-1" when the check passes; slot 1 is the reply XML carrying any
                ' messages.
                Dim ret As String() = If(recordCheck, screen.FnRecordValidation(xml), screen.FnKeyvaldtn(xml))
                Console.WriteLine(prdID & If(recordCheck, " FnRecordValidation: ", " FnKeyvaldtn: ") & If(ret(0) = "-1", "pass", "fail") & vbLf & ret(1) & vbLf)
            Next
        Next
    End Sub
End Module
