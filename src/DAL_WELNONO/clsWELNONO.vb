Imports System.IO
Imports Microsoft.Data.Sqlite

Namespace DAL_WELNONO
    ''' <summary>
    ''' The data layer's one door to the database: opens the connection that
    ''' My.Settings.ConnectionString names and runs parameterised queries for the other DAL
    ''' classes. The values fill @p0, @p1, ... in order.
    ''' </summary>
    Public Class clsWELNONO
        Private Function FnOpen() As SqliteConnection
            Dim cn As New SqliteConnection(My.Settings.ConnectionString)
            cn.Open()
            Return cn
        End Function

        Private Function FnCommand(ByVal cn As SqliteConnection, ByVal strSQL As String, ByVal values() As Object) As SqliteCommand
            Dim cmd As New SqliteCommand(strSQL, cn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
            Next
            Return cmd
        End Function

        ''' <summary>
        ''' The first column of the first row as text; "" when there is no row.
        ''' </summary>
        Public Function FnExecScalar(ByVal strSQL As String, ByVal ParamArray values() As Object) As String
            Using cn As SqliteConnection = FnOpen(), cmd As SqliteCommand = FnCommand(cn, strSQL, values)
                Return Convert.ToString(cmd.ExecuteScalar())
            End Using
        End Function

        ''' <summary>
        ''' The rows as one table of that name.
        ''' </summary>
        Public Function FnExecDataSet(ByVal strSQL As String, ByVal strTable As String, ByVal ParamArray values() As Object) As DataSet
            Dim ds As New DataSet
            Using cn As SqliteConnection = FnOpen(), cmd As SqliteCommand = FnCommand(cn, strSQL, values), dr As SqliteDataReader = cmd.ExecuteReader()
                ds.Tables.Add(strTable).Load(dr)
            End Using
            Return ds
        End Function

        ''' <summary>
        ''' A check's result array: slot 0 "-1" when it passes, "0" when it fails.
        ''' </summary>
        Public Shared Function FnStatus(ByVal bPass As Boolean) As String()
            Return New String(2) {If(bPass, "-1", "0"), Nothing, Nothing}
        End Function

        ''' <summary>
        ''' Creates the tables of the schema file shipped beside the library, WELNONO.sql.
        ''' </summary>
        Public Sub FnCreateSchema()
            FnExecScalar(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "WELNONO.sql")))
        End Sub
    End Class
End Namespace
