' Stand-in for the framework's configuration class (WELNONOFRW.FRW.CBS_Config): it gives the
' connection string of the module's database, read from the setting WELNONO_DB.
Namespace WELNONOFRW.FRW.CBS_Config
    Public Class CBS_Config
        Public Function GetCnStr() As String
            Dim strCnStr As String = Environment.GetEnvironmentVariable("WELNONO_DB")
            If String.IsNullOrEmpty(strCnStr) Then strCnStr = "Data Source=welnono.db"
            Return strCnStr
        End Function
    End Class
End Namespace
