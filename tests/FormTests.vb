Imports System.Net.Sockets
Imports TerminaisIP_VT100

Public Class FormTests
    Implements IDisposable

    ''' <summary>
    ''' A new window for each test, built in the constructor after the tables are reset and closed
    ''' in Dispose.
    ''' </summary>
    Private f As FormServidor

    Public Sub New()
        ' The test host does not read App.config: the setting points at this machine as it does.
        Global.TerminaisIP_VT100.My.MySettings.Default("IpServidor") = "127.0.0.1"
        Reset()
        f = New FormServidor
        f.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stops a server the test left running, so port 1001 is free for the next test; stopping
        ' opens a message box, hence Answering.
        If f.BtnIniciar.Text = "Parar Servidor" Then Answering(Sub() f.BtnIniciar.PerformClick())
        f.Close()
    End Sub

    Private Function Connect() As TcpClient
        Dim c As New TcpClient("127.0.0.1", 1001)
        ' If the prompt never comes, the read throws after five seconds instead of blocking the
        ' test.
        c.ReceiveTimeout = 5000
        Dim s As String = "", buf(1023) As Byte
        ' The OPERADOR: prompt shows that the server has started a terminal session on this
        ' connection.
        While Not s.Contains("OPERADOR:")
            s &= Text.Encoding.ASCII.GetString(buf, 0, c.GetStream().Read(buf, 0, buf.Length))
        End While
        Return c
    End Function

    <Fact>
    Public Sub MainWindowLoadsItsTitle()
        Assert.Equal(" SERVIDOR: 127.0.0.1 PORTA: 1001", f.Text)
    End Sub

    <Fact>
    Public Sub IniciarListsEachTerminalAddressOnce()
        f.BtnIniciar.PerformClick()
        Assert.Equal("Parar Servidor", f.BtnIniciar.Text)
        Dim c1 = Connect()
        ' The entry appears only as window messages are processed, so Pump runs them until it
        ' does.
        Assert.True(Pump(Function() f.ListIP.Items.Count = 1))
        Dim c2 = Connect()
        ' Waits a full second with nothing to wait for, giving the second connection time to reach
        ' the list, which must still show one entry.
        Pump(Function() False, 1)
        Assert.Equal(New Object() {"1-127.0.0.1"}, f.ListIP.Items.Cast(Of Object).ToArray())
        c1.Close() : c2.Close()
    End Sub

    <Fact>
    Public Sub PararStopsWithAndWithoutTerminalsAndStartsAgain()
        f.BtnIniciar.PerformClick()
        Assert.Equal({"Servidor parado"}, Answering(Sub() f.BtnIniciar.PerformClick()))
        Assert.Equal("Iniciar Servidor", f.BtnIniciar.Text)
        f.BtnIniciar.PerformClick()
        Dim c = Connect()
        Assert.True(Pump(Function() f.ListIP.Items.Count = 1))
        Assert.Equal({"Servidor parado"}, Answering(Sub() f.BtnIniciar.PerformClick()))
        Assert.Empty(f.ListIP.Items)
        ' Once the server is stopped, nothing listens on port 1001, so the connection is refused.
        Assert.Throws(Of SocketException)(Function() New TcpClient("127.0.0.1", 1001))
        Pump(Function() False, 1)
        f.BtnIniciar.PerformClick()
        Connect().Close()
        c.Close()
    End Sub

    <Fact>
    Public Sub IniciarWarnsWithAnAddressNotOnThisMachineOrABusyPort()
        ' Holds the loopback port first, so starting the server must fail with a warning.
        Dim busy As New TcpListener(Net.IPAddress.Loopback, 1001)
        busy.Start()
        Dim captions = Answering(Sub() f.BtnIniciar.PerformClick())
        busy.Stop()
        Assert.Equal({"Servidor não encontrado..."}, captions)
        Assert.Equal("Iniciar Servidor", f.BtnIniciar.Text)
        Dim settings = Global.TerminaisIP_VT100.My.MySettings.Default
        settings("IpServidor") = "192.0.2.1"
        Try
            ' A new window, created after the setting changes, picks up an address this machine
            ' does not have.
            Dim g As New FormServidor
            g.Show()
            Assert.Equal({"Servidor não encontrado..."}, Answering(Sub() g.BtnIniciar.PerformClick()))
            Assert.Equal("Iniciar Servidor", g.BtnIniciar.Text)
            g.Close()
        Finally
            ' The settings object is shared by all tests, so the address is put back even when an
            ' assertion fails.
            settings("IpServidor") = "127.0.0.1"
        End Try
    End Sub

    <Fact>
    Public Sub VisualizarListsFinalizedComandasOnce()
        ' Comanda 12 has items 2 × 7.50 and 1 × 3.00, totalling 18.00; comanda 14's operator 9 has
        ' no OPERADORES row, since Reset adds only operator 1.
        Sql("INSERT INTO COMANDAS (CODIGO,TERM,OPER,COMANDA,TOTAL) VALUES (1,3,1,'12','18')",
            "INSERT INTO COMANDAS (CODIGO,TERM,OPER,COMANDA,TOTAL) VALUES (2,3,1,'13','0')",
            "INSERT INTO COMANDAS (CODIGO,TERM,OPER,COMANDA,TOTAL) VALUES (3,3,9,'14','5')",
            "INSERT INTO ITENS (ITE,COM,OPE,PRO,QTD,PRE,TOT) VALUES (1,1,1,1,2,'7.5',15)",
            "INSERT INTO ITENS (ITE,COM,OPE,PRO,QTD,PRE,TOT) VALUES (2,1,1,2,1,3,3)")
        f.BtnVisualizar.PerformClick()
        ' A second click must not add lines: the count below stays 17.
        f.BtnVisualizar.PerformClick()
        Dim l = f.ListCom.Items.Cast(Of String).ToList()
        Assert.Equal(17, l.Count)
        Assert.Equal("COMANDA: 12    TERM: 3", l(0))
        Assert.Matches("^DATA: \d\d/\d\d/\d{4}   HORA: \d\d:\d\d:\d\d$", l(1))
        Assert.Equal("OPER: 1 - ANA", l(2))
        Assert.Matches("^1 +1 +CERVEJA +2 +R\$ 7\.50 +R\$ 15\.00$", l(6))
        Assert.Matches("^2 +2 +AGUA +1 +R\$ 3\.00 +R\$ 3\.00$", l(7))
        Assert.EndsWith("TOTAL: R$ 18.00", l(9))
        ' Comanda 14's operator has no row: no header, and no total carried over from comanda 12.
        Assert.EndsWith("TOTAL: R$ .00", l(15))
    End Sub

    <Fact>
    Public Sub ExcluirDeletesAllComandasAndWarnsOnlyWhenThereWereSome()
        Sql("INSERT INTO COMANDAS (TERM,OPER,COMANDA,TOTAL) VALUES (1,1,'12','18')")
        f.BtnVisualizar.PerformClick()
        Assert.Equal({"Atenção"}, Answering(Sub() f.BtnExcluir.PerformClick()))
        Assert.Empty(f.ListCom.Items)
        Assert.Equal(0, New FuncoesDatabase().ExecuteAndGetDataTable("SELECT * FROM COMANDAS").Rows.Count)
        ' With the table already empty, no message box may open.
        Assert.Empty(Answering(Sub() f.BtnExcluir.PerformClick()))
    End Sub
End Class
