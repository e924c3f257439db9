' Stand-in for the framework's data access class (TTDataAccess.FRW.TTDataAccess.DAComCon) on
' SQLite: one shared registry of open connections and their transactions, keyed by the OM's
' unique id, and parameterised SQL run on the connection and transaction of a key. A key with no
' open connection runs on a connection of its own. A database with no tables gets them from the
' shipped scripts (Database\*.sql, then stubs\Database\*.sql beside the program). Dates sent as
' dd-MM-yyyy are stored as yyyy-MM-dd.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Namespace TTDataAccess.FRW.TTDataAccess
    Public Class DAComCon

        Public Enum UdtTransactionLevel
            ReadCommitted
            ReadUncommitted
            TrnLvlReadCommitted
            TRANSACTION_SERIALIZABLE
        End Enum

        Private Class clsConEntry
            Public objCon As SqliteConnection
            Public objTxn As SqliteTransaction
        End Class

        Private Shared colCon As New Dictionary(Of String, clsConEntry)
        Private Shared objLock As New Object

        Private Shared Function FnKey(ByVal strKey As String) As String
            If strKey Is Nothing Then Return ""
            Return strKey
        End Function

        Private Shared Function FnGetEntry(ByVal strKey As String) As clsConEntry
            Dim objEntry As clsConEntry = Nothing
            SyncLock objLock
                colCon.TryGetValue(FnKey(strKey), objEntry)
            End SyncLock
            Return objEntry
        End Function

        Private Shared Function FnOpen(ByVal strConn As String) As SqliteConnection
            Dim objCon As New SqliteConnection(strConn)
            objCon.Open()
            Using objCmd As SqliteCommand = objCon.CreateCommand()
                objCmd.CommandText = "SELECT COUNT(*) FROM sqlite_master WHERE type = 'table'"
                If CLng(objCmd.ExecuteScalar()) = 0 Then
                    For Each strDir As String In {"Database", Path.Combine("stubs", "Database")}
                        Dim strPath As String = Path.Combine(AppContext.BaseDirectory, strDir)
                        If Not Directory.Exists(strPath) Then Continue For
                        Dim arrFiles() As String = Directory.GetFiles(strPath, "*.sql")
                        Array.Sort(arrFiles, StringComparer.Ordinal)
                        For Each strFile As String In arrFiles
                            objCmd.CommandText = File.ReadAllText(strFile)
                            objCmd.ExecuteNonQuery()
                        Next
                    Next
                End If
            End Using
            Return objCon
        End Function

        Public Function FuncCreateConnection(ByVal strKey As String, ByVal strConn As String) As Boolean
            SyncLock objLock
                If Not colCon.ContainsKey(FnKey(strKey)) Then
                    colCon(FnKey(strKey)) = New clsConEntry With {.objCon = FnOpen(strConn)}
                End If
            End SyncLock
            Return True
        End Function

        Public Function FuncBeginTransaction(ByVal strKey As String, ByVal udtLevel As UdtTransactionLevel) As Boolean
            Dim objEntry As clsConEntry = FnGetEntry(strKey)
            If objEntry Is Nothing Then Return False
            If objEntry.objTxn Is Nothing Then objEntry.objTxn = objEntry.objCon.BeginTransaction()
            Return True
        End Function

        Public Function FuncCommitTransaction(ByVal strKey As String) As Boolean
            Dim objEntry As clsConEntry = FnGetEntry(strKey)
            If objEntry Is Nothing OrElse objEntry.objTxn Is Nothing Then Return False
            objEntry.objTxn.Commit()
            objEntry.objTxn = Nothing
            Return True
        End Function

        Public Function FuncRollbackTransaction(ByVal strKey As String) As Boolean
            Dim objEntry As clsConEntry = FnGetEntry(strKey)
            If objEntry Is Nothing OrElse objEntry.objTxn Is Nothing Then Return False
            objEntry.objTxn.Rollback()
            objEntry.objTxn = Nothing
            Return True
        End Function

        Public Function FuncCloseConnection(ByVal strKey As String) As Boolean
            Dim objEntry As clsConEntry = Nothing
            SyncLock objLock
                If Not colCon.TryGetValue(FnKey(strKey), objEntry) Then Return False
                colCon.Remove(FnKey(strKey))
            End SyncLock
            If objEntry.objTxn IsNot Nothing Then objEntry.objTxn.Rollback()
            objEntry.objCon.Dispose()
            Return True
        End Function

        ''' <summary>
        ''' Runs strSql with @p0, @p1 … bound to arrParams, on the key's connection and
        ''' transaction, or on a connection of its own where the key has none open.
        ''' </summary>
        Private Function FnRun(Of T)(ByVal strKey As String, ByVal strSql As String, ByVal arrParams() As Object, ByVal fnWork As Func(Of SqliteCommand, T)) As T
            Dim objEntry As clsConEntry = FnGetEntry(strKey)
            Dim objCon As SqliteConnection
            If objEntry Is Nothing Then
                objCon = FnOpen(New WELNONOFRW.FRW.CBS_Config.CBS_Config().GetCnStr())
            Else
                objCon = objEntry.objCon
            End If
            Try
                Using objCmd As SqliteCommand = objCon.CreateCommand()
                    objCmd.CommandText = strSql
                    If objEntry IsNot Nothing Then objCmd.Transaction = objEntry.objTxn
                    For inti As Integer = 0 To arrParams.Length - 1
                        objCmd.Parameters.AddWithValue("@p" & inti, FnDbValue(arrParams(inti)))
                    Next
                    Return fnWork(objCmd)
                End Using
            Finally
                If objEntry Is Nothing Then objCon.Dispose()
            End Try
        End Function

        Private Shared Function FnDbValue(ByVal objValue As Object) As Object
            If objValue Is Nothing Then Return DBNull.Value
            If TypeOf objValue Is String AndAlso Regex.IsMatch(CStr(objValue), "^\d{2}[-/]\d{2}[-/]\d{4}$") Then
                Dim strDt As String = CStr(objValue)
                Return strDt.Substring(6, 4) & "-" & strDt.Substring(3, 2) & "-" & strDt.Substring(0, 2)
            End If
            Return objValue
        End Function

        ''' <summary>Runs a query into a DataSet whose one table, "Table", holds every column as text.</summary>
        Public Function FuncExecuteDataSet(ByVal strKey As String, ByVal strSql As String, ByVal ParamArray arrParams() As Object) As DataSet
            Return FnRun(strKey, strSql, arrParams,
                Function(objCmd)
                    Dim ds As New DataSet
                    Dim dt As DataTable = ds.Tables.Add("Table")
                    Using objRdr As SqliteDataReader = objCmd.ExecuteReader()
                        For inti As Integer = 0 To objRdr.FieldCount - 1
                            dt.Columns.Add(objRdr.GetName(inti), GetType(String))
                        Next
                        While objRdr.Read()
                            Dim dr As DataRow = dt.NewRow()
                            For inti As Integer = 0 To objRdr.FieldCount - 1
                                If Not objRdr.IsDBNull(inti) Then dr(inti) = Convert.ToString(objRdr.GetValue(inti), Globalization.CultureInfo.InvariantCulture)
                            Next
                            dt.Rows.Add(dr)
                        End While
                    End Using
                    Return ds
                End Function)
        End Function

        ''' <summary>Runs a statement and returns the number of rows it changed.</summary>
        Public Function FuncExecuteNonQuery(ByVal strKey As String, ByVal strSql As String, ByVal ParamArray arrParams() As Object) As Integer
            Return FnRun(strKey, strSql, arrParams, Function(objCmd) objCmd.ExecuteNonQuery())
        End Function

        ''' <summary>Returns the first cell of a query as text, or Nothing where there is no row.</summary>
        Public Function FuncExecuteScalar(ByVal strKey As String, ByVal strSql As String, ByVal ParamArray arrParams() As Object) As String
            Return FnRun(strKey, strSql, arrParams,
                Function(objCmd)
                    Dim objValue As Object = objCmd.ExecuteScalar()
                    If objValue Is Nothing OrElse IsDBNull(objValue) Then Return Nothing
                    Return Convert.ToString(objValue, Globalization.CultureInfo.InvariantCulture)
                End Function)
        End Function
    End Class
End Namespace
