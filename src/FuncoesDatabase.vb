Imports System.Data.OleDb
''' <summary>
''' Commands run on the shared connection conn, and open or close it depending on whether a
''' transaction is active.
''' </summary>
Public Class FuncoesDatabase

    ''' <summary>
    ''' Row count of the last ExecuteAndGetDataTable result; no other method in this class updates
    ''' it.
    ''' </summary>
    Private _afetados As Long
    Private Cmd As New OleDbCommand
    Dim conn As New OleDbConnection
    Private trans As OleDbTransaction
    ''' <summary>
    ''' While True, commands are enlisted in trans and the connection is left open between calls so
    ''' they share it.
    ''' </summary>
    Private isTran As Boolean
    Private connStr As String

    Public Property afetados() As Long
        Set(ByVal value As Long)
            _afetados = value
        End Set
        Get
            Return _afetados
        End Get
    End Property
    ''' <summary>
    ''' Replaces conn with a new connection to the database file named in the string, resolved
    ''' against the working directory; on OleDbException it shows the message and falls through,
    ''' returning False by default.
    ''' </summary>
    Private Function Connect() As Boolean
        Try
            Dim strConn As String = "Provider=Microsoft.ACE.OLEDB.12.0; Data Source=DB.accdb"

            conn = New OleDbConnection(strConn)
            conn.Open()
            Return True
        Catch ex As OleDbException
            MsgBox(ex.Message)
        End Try
    End Function

    Public Sub CloseConn()
        If conn IsNot Nothing Then
            If conn.State <> ConnectionState.Closed Then
                conn.Close()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Returns True only when at least one row was affected, so an UPDATE or DELETE matching
    ''' nothing yields False; outside a transaction the connection is closed right after execution.
    ''' </summary>
    Public Function ExecuteQuery(ByVal strCmdTxt As String) As Boolean
        If conn.State = ConnectionState.Closed Then
            Connect()
        End If
        Cmd = New OleDbCommand
        Cmd.Connection = conn
        Cmd.CommandText = strCmdTxt
        Cmd.CommandType = CommandType.Text
        Dim nRowsAffected As Integer
        If Not isTran Then
            nRowsAffected = Cmd.ExecuteNonQuery()
            conn.Close()
        Else
            Cmd.Transaction = trans
            nRowsAffected = Cmd.ExecuteNonQuery
        End If
        If nRowsAffected > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function ExecuteAndGetDataTable(ByVal strCmdTxt As String) As DataTable
        Dim dt As DataTable
        If conn.State = ConnectionState.Closed Then
            Connect()
        End If
        Try
            Cmd = New OleDbCommand
            Cmd.Connection = conn
            Cmd.CommandText = strCmdTxt
            Cmd.CommandType = CommandType.Text
            If isTran Then Cmd.Transaction = trans
            Dim da As New OleDbDataAdapter(Cmd)
            dt = New DataTable
            da.Fill(dt)
            ' Stores the returned row count, e.g. a query returning 3 rows leaves afetados = 3.
            _afetados = dt.Rows.Count
            Return dt
        Catch ex As OleDbException
            Throw ex
        Finally
            ' Outside a transaction the connection is closed even when Fill throws.
            If Not isTran Then conn.Close()
        End Try
    End Function

    ''' <summary>
    ''' The connection stays open after return so the caller can read the rows; the caller must
    ''' close the reader, and the next non-transactional ExecuteQuery or ExecuteAndGetDataTable
    ''' closes the connection.
    ''' </summary>
    Public Function ExecuteAndGetReader(ByVal strCmdTxt As String) As OleDbDataReader

        If conn.State = ConnectionState.Closed Then
            Connect()
        End If
        Cmd = New OleDbCommand

        Cmd.Connection = conn

        Cmd.CommandText = strCmdTxt
        Cmd.CommandType = CommandType.Text
        If Not isTran Then
            Return Cmd.ExecuteReader
        Else
            Cmd.Transaction = trans
            Return Cmd.ExecuteReader
        End If

    End Function

    Public Sub New()
        Connect()
    End Sub

    ''' <summary>
    ''' A second call while a transaction is active returns without starting another; the existing
    ''' connection is reopened instead of calling Connect.
    ''' </summary>
    Public Sub BeginTransaction()
        If isTran Then
            Return
        Else
            If conn.State = ConnectionState.Closed Then
                conn.Open()
            End If
            trans = conn.BeginTransaction()
            isTran = True
        End If

    End Sub

    ''' <summary>
    ''' Does nothing without an active transaction; otherwise commits, closes the connection and
    ''' clears the flag so later calls run on their own again.
    ''' </summary>
    Public Sub CommitTransaction()
        If Not isTran Then
            Return
        End If
        trans.Commit()
        conn.Close()
        trans = Nothing
        isTran = False
    End Sub

    ''' <summary>
    ''' Mirrors CommitTransaction but discards the transaction's changes.
    ''' </summary>
    Public Sub RollBackTransaction()
        If Not isTran Then
            Return
        End If
        trans.Rollback()
        conn.Close()
        trans = Nothing
        isTran = False
    End Sub

End Class
