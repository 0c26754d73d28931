Namespace DAL_INTACCTS
    ''' <summary>
    ''' Instrument types (SAM_tInstrType) of the vendor master screen.
    ''' </summary>
    Public Class DAL_TDS_VendorMaster
        Private ReadOnly objDB As New DAL_WELNONO.clsWELNONO

        Public Property ScrXmlSchema As String
        Public Property ScrXmlCaption As String

        ''' <summary>
        ''' Makes sure the database holds the tables of the shipped schema.
        ''' </summary>
        Public Sub FuncInitComp()
            objDB.FnCreateSchema()
        End Sub

        ''' <summary>
        ''' The instrument type of that code (every type for "") as the XML of a DataSet.
        ''' </summary>
        Public Function FuncBRS_sSelInstrType(ByVal strUniqueID As String, ByVal strCode As String) As String
            Return objDB.FnExecDataSet("SELECT Code, Descr FROM SAM_tInstrType WHERE @p0 = '' OR Code = @p0 ORDER BY Code", "SAM_tInstrType", strCode).GetXml()
        End Function

        ''' <summary>
        ''' Slot 0 "0" when the code already exists, "-1" when it may be inserted.
        ''' </summary>
        Public Function Fn_schkInsInstrType(ByVal strUniqueID As String, ByVal strCode As String) As String()
            Return DAL_WELNONO.clsWELNONO.FnStatus(objDB.FnExecScalar("SELECT 1 FROM SAM_tInstrType WHERE Code = @p0", strCode) = "")
        End Function

        ''' <summary>
        ''' Slot 0 "0" when vendors use the code, "-1" when none does.
        ''' </summary>
        Public Function Fn_schkModInstrType(ByVal strUniqueID As String, ByVal strCode As String) As String()
            Return DAL_WELNONO.clsWELNONO.FnStatus(objDB.FnExecScalar("SELECT 1 FROM TDS_tVendorMst WHERE InstrType = @p0", strCode) = "")
        End Function
    End Class
End Namespace
