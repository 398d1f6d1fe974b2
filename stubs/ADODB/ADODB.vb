' Stand-in for the ADO library (ADODB), which is COM and has no managed copy here. It holds only
' the members the two programs call and hands the SQL on to a real database through ADO.NET's
' ODBC provider: the PostgreSQL cluster of stubs/baza stands in for the back-office SQL Server.
Imports System.Data
Imports System.Data.Odbc
Imports System.Text.RegularExpressions

Namespace ADODB

    Public Enum CursorTypeEnum
        adOpenUnspecified = -1
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    Public Enum LockTypeEnum
        adLockUnspecified = -1
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
        adLockBatchOptimistic = 4
    End Enum

    Public Enum IsolationLevelEnum
        adXactUnspecified = -1
        adXactChaos = 16
        adXactReadUncommitted = 256
        adXactBrowse = 256
        adXactCursorStability = 4096
        adXactReadCommitted = 4096
        adXactRepeatableRead = 65536
        adXactSerializable = 1048576
        adXactIsolated = 1048576
    End Enum

    Public Class Connection
        Friend Polaczenie As OdbcConnection
        Public Property IsolationLevel As IsolationLevelEnum = IsolationLevelEnum.adXactReadCommitted

        ''' <summary>
        ''' A DSN string goes to ODBC as it is. A provider string for SQL Server connects to its
        ''' server ("host" or "host,port") and database through the PostgreSQL ODBC driver, as the
        ''' user running the program.
        ''' </summary>
        Public Sub Open(ByVal ConnectionString As String, Optional ByVal UserID As String = "", Optional ByVal Password As String = "", Optional ByVal Options As Integer = -1)
            Dim Tekst As String = ConnectionString
            If Not Tekst.TrimStart().StartsWith("DSN=", StringComparison.OrdinalIgnoreCase) Then
                Dim Czesci As New OdbcConnectionStringBuilder(ConnectionString)
                Dim Serwer As String = CStr(If(Czesci.ContainsKey("Server"), Czesci("Server"), Czesci("Data Source")))
                Dim Baza As String = CStr(If(Czesci.ContainsKey("Database"), Czesci("Database"), Czesci("Initial Catalog")))
                Dim Port As String = "5432"
                If Serwer.Contains(",") Then
                    Port = Serwer.Substring(Serwer.IndexOf(",") + 1).Trim
                    Serwer = Serwer.Substring(0, Serwer.IndexOf(",")).Trim
                End If
                Tekst = "Driver={PostgreSQL Unicode};Server=" & Serwer & ";Port=" & Port & ";Database=" & Baza & ";UID=" & Environment.UserName & ";"
            End If
            Polaczenie = New OdbcConnection(Tekst)
            Polaczenie.Open()
        End Sub

        Public Sub Close()
            Polaczenie.Close()
        End Sub

        Public Function Execute(ByVal CommandText As String) As Recordset
            Dim Rs As New Recordset
            Rs.Open(CommandText, Me)
            Return Rs
        End Function

        ''' <summary>
        ''' Rewrites only what PostgreSQL cannot parse: the NOLOCK table hints and style 120 of
        ''' CONVERT. The rest of the T-SQL runs through the definitions in stubs/baza.
        ''' </summary>
        Friend Shared Function Przepisz(ByVal Sql As String) As String
            Sql = Regex.Replace(Sql, "\s+WITH\s*\(\s*NOLOCK\s*\)", "", RegexOptions.IgnoreCase)
            Return Regex.Replace(Sql, "CONVERT\s*\(\s*VARCHAR\s*\(\s*(\d+)\s*\)\s*,\s*([^,]+?)\s*,\s*120\s*\)", "CAST(to_char($2, 'YYYY-MM-DD HH24:MI:SS') AS VARCHAR($1))", RegexOptions.IgnoreCase)
        End Function
    End Class

    Public Class Field
        Public Property Value As Object
    End Class

    Public Class Fields
        Private ReadOnly Wiersz As DataRow

        Friend Sub New(ByVal Wiersz As DataRow)
            Me.Wiersz = Wiersz
        End Sub

        ''' <summary>By column name, matched case-insensitively, or by index.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                If TypeOf Index Is String Then Return New Field With {.Value = Wiersz(CStr(Index))}
                Return New Field With {.Value = Wiersz(CInt(Index))}
            End Get
        End Property
    End Class

    ''' <summary>A static, read-only cursor: the whole result is read at Open.</summary>
    Public Class Recordset
        Private Tabela As DataTable
        Private Pozycja As Integer

        Public Sub Open(ByVal Source As Object, ByVal ActiveConnection As Object, Optional ByVal CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified, Optional ByVal LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified)
            Tabela = New DataTable
            Using Polecenie As New OdbcCommand(Connection.Przepisz(CStr(Source)), CType(ActiveConnection, Connection).Polaczenie)
                Using Adapter As New OdbcDataAdapter(Polecenie)
                    Adapter.Fill(Tabela)
                End Using
            End Using
            Pozycja = 0
        End Sub

        Public ReadOnly Property EOF As Boolean
            Get
                Return Pozycja >= Tabela.Rows.Count
            End Get
        End Property

        Public Sub MoveNext()
            Pozycja += 1
        End Sub

        Public Sub Close()
            Tabela = Nothing
        End Sub

        Public ReadOnly Property Fields As Fields
            Get
                If EOF Then Throw New InvalidOperationException("EOF")
                Return New Fields(Tabela.Rows(Pozycja))
            End Get
        End Property
    End Class

    Public Class RecordsetClass
        Inherits Recordset
    End Class

End Namespace
