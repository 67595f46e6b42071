' Stand-in for the Access OLE DB provider (Microsoft.ACE.OLEDB.12.0), which Linux lacks and
' whose classes Mono leaves unimplemented. Compiled into the program off Windows only. Each
' statement goes as written to MariaDB through MySqlConnector: the database is named by the
' Data Source file (DB.accdb: DB), on the server at 127.0.0.1:3306.
Imports MySqlConnector

Namespace Global.System.Data.OleDb

    Public Class OleDbException
        Inherits Exception
        Public Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

    Public Class OleDbConnection
        Friend Cn As MySqlConnection

        Public Sub New()
            Me.New("")
        End Sub

        Public Sub New(ByVal connectionString As String)
            Dim base As String = "DB"
            For Each part As String In connectionString.Split(";"c)
                Dim kv() As String = part.Split("="c)
                If kv.Length = 2 AndAlso kv(0).Trim().ToLower() = "data source" Then base = IO.Path.GetFileNameWithoutExtension(kv(1).Trim())
            Next
            Cn = New MySqlConnection("Server=127.0.0.1;Port=3306;User ID=root;Database=" & base)
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return Cn.State
            End Get
        End Property

        Public Sub Open()
            Try
                Cn.Open()
            Catch ex As MySqlException
                Throw New OleDbException(ex.Message, ex)
            End Try
        End Sub

        Public Sub Close()
            Cn.Close()
        End Sub

        Public Function BeginTransaction() As OleDbTransaction
            Return New OleDbTransaction(Cn.BeginTransaction())
        End Function
    End Class

    Public Class OleDbTransaction
        Friend Tr As MySqlTransaction

        Friend Sub New(ByVal tr As MySqlTransaction)
            Me.Tr = tr
        End Sub

        Public Sub Commit()
            Tr.Commit()
        End Sub

        Public Sub Rollback()
            Tr.Rollback()
        End Sub
    End Class

    Public Class OleDbCommand
        Public Property Connection As OleDbConnection
        Public Property CommandText As String
        ''' <summary>
        ''' Stored but never read: the text always runs as SQL, whereas the real OleDbCommand
        ''' handles StoredProcedure and TableDirect differently.
        ''' </summary>
        Public Property CommandType As CommandType
        Public Property Transaction As OleDbTransaction

        Friend Function Prepare() As MySqlCommand
            ' With no Connection set this fails with NullReferenceException, where the real
            ' command throws InvalidOperationException.
            Dim c As New MySqlCommand(CommandText, Connection.Cn)
            If Transaction IsNot Nothing Then c.Transaction = Transaction.Tr
            Return c
        End Function

        Public Function ExecuteNonQuery() As Integer
            Try
                Return Prepare().ExecuteNonQuery()
            Catch ex As MySqlException
                Throw New OleDbException(ex.Message, ex)
            End Try
        End Function

        ' The rows are read at once, so that several readers stay open on one connection as the
        ' Access provider allows.
        Public Function ExecuteReader() As OleDbDataReader
            Dim dt As New DataTable
            Call New OleDbDataAdapter(Me).Fill(dt)
            Return New OleDbDataReader(dt.CreateDataReader())
        End Function
    End Class

    Public Class OleDbDataReader
        Private rd As DataTableReader

        Friend Sub New(ByVal rd As DataTableReader)
            Me.rd = rd
        End Sub

        Public Function Read() As Boolean
            Return rd.Read()
        End Function

        Default Public ReadOnly Property Item(ByVal i As Integer) As Object
            Get
                Return rd(i)
            End Get
        End Property

        Public Sub Close()
            rd.Close()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Private cmd As OleDbCommand

        Public Sub New(ByVal cmd As OleDbCommand)
            Me.cmd = cmd
        End Sub

        Public Function Fill(ByVal dt As DataTable) As Integer
            Try
                Using rd As MySqlDataReader = cmd.Prepare().ExecuteReader()
                    dt.Load(rd)
                End Using
                ' Counts all rows in the table, including those it held before the call, while the
                ' real Fill returns only the rows it added or refreshed.
                Return dt.Rows.Count
            Catch ex As MySqlException
                Throw New OleDbException(ex.Message, ex)
            End Try
        End Function
    End Class
End Namespace
