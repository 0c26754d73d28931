Namespace INTACCTS.DAL
    ''' <summary>
    ''' The bank guarantee register (INT_tBnkGuarntReg) and its customers.
    ''' </summary>
    Public Class DALINTAcctBnkGuarReg
        Private ReadOnly objDB As New DAL_WELNONO.clsWELNONO
        Private Const KEY As String = " FROM INT_tBnkGuarntReg WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2"

        Public Property ScrXmlSchema As String
        Public Property ScrXmlCaption As String

        ''' <summary>
        ''' Makes sure the database holds the tables of the shipped schema.
        ''' </summary>
        Public Sub FuncInitComp()
            objDB.FnCreateSchema()
        End Sub

        ''' <summary>
        ''' The register entry as the XML of a DataSet.
        ''' </summary>
        Public Function FuncINT_sSelBnkGuarntReg(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String
            Return objDB.FnExecDataSet("SELECT *" & KEY, "INT_tBnkGuarntReg", strBrID, strPrdID, strAcctID).GetXml()
        End Function

        ''' <summary>
        ''' Slot 0 "0" when no register entry has that product and account.
        ''' </summary>
        Public Function FnCheckAcctID(ByVal strUniqueID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String()
            Return DAL_WELNONO.clsWELNONO.FnStatus(objDB.FnExecScalar("SELECT 1 FROM INT_tBnkGuarntReg WHERE PrdID = @p0 AND AcctID = @p1", strPrdID, strAcctID) <> "")
        End Function

        ''' <summary>
        ''' Slot 0 "0" when there is no such customer.
        ''' </summary>
        Public Function FuncIsValidCusID(ByVal strUniqueID As String, ByVal strCusID As String) As String()
            Return DAL_WELNONO.clsWELNONO.FnStatus(objDB.FnExecScalar("SELECT 1 FROM CUS_tCusMst WHERE CusID = @p0", strCusID) <> "")
        End Function

        ''' <summary>
        ''' Slot 0 "-1" when the entry exists and so may be modified, "0" when it does not.
        ''' </summary>
        Public Function Fn_schkModBnkGuarntReg(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String()
            Return DAL_WELNONO.clsWELNONO.FnStatus(FnBnkGuarntRegChk(strUniqueID, strBrID, strPrdID, strAcctID) <> "")
        End Function

        ''' <summary>
        ''' "-1" when the entry exists and so may be deleted, "" when it does not.
        ''' </summary>
        Public Function FnBnkGuarntRegChk(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String
            Return objDB.FnExecScalar("SELECT '-1'" & KEY, strBrID, strPrdID, strAcctID)
        End Function
    End Class
End Namespace
