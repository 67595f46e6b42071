Imports System.Net
Imports System.Net.Sockets
Imports TerminaisIP_VT100

Public Class TerminalTests

    ''' <summary>A terminal served by RotinasMicroterminal, as FormServidor hands it an accepted
    ''' connection.</summary>
    Private Class Terminal
        Private client As TcpClient
        ''' <summary>
        ''' Text received but not yet returned by Until; it carries over between calls.
        ''' </summary>
        Private seen As String = ""

        Public Sub New(ByVal term As Integer)
            ' Port 0 lets the system pick a free port, so tests never clash over one.
            Dim l As New TcpListener(IPAddress.Loopback, 0)
            l.Start()
            ' NoDelay sends each one-byte key at once instead of holding it back to join later
            ' bytes.
            client = New TcpClient("127.0.0.1", CType(l.LocalEndpoint, IPEndPoint).Port) With {.NoDelay = True, .ReceiveTimeout = 5000}
            ' The accepted server side goes to the routine with this terminal number; the listener
            ' is not needed after this one connection.
            Call New RotinasMicroterminal().IniciarRotinas(l.AcceptTcpClient(), term)
            l.Stop()
        End Sub

        ''' <summary>Reads until the text comes; returns what was sent up to it.</summary>
        Public Function Until(ByVal wanted As String) As String
            Dim buf(1023) As Byte
            While seen.IndexOf(wanted) < 0
                seen &= Text.Encoding.ASCII.GetString(buf, 0, client.GetStream().Read(buf, 0, buf.Length))
            End While
            ' For seen = "AB OPERADOR: X" and wanted = "OPERADOR:", i is 3 + 9 = 12, so "AB
            ' OPERADOR:" is returned and " X" is kept.
            Dim i = seen.IndexOf(wanted) + wanted.Length
            Until = seen.Substring(0, i)
            seen = seen.Substring(i)
        End Function

        ''' <summary>Sends each key as the keypad does, one at a time.</summary>
        Public Sub Keys(ByVal k As String)
            For Each c As Char In k
                client.GetStream().Write({CByte(AscW(c))}, 0, 1)
                ' A pause after each byte, so keys arrive one by one, as when typed.
                Threading.Thread.Sleep(50)
            Next
        End Sub

        Public Function Login(ByVal senha As String) As String
            Until("OPERADOR:")
            Keys(senha & vbCr)
            ' The text before the COMANDA: prompt carries the operator's number and name, which
            ' the tests check.
            Return Until("COMANDA:")
        End Function
    End Class

    Private Const Esc As String = ChrW(27), Bs As String = ChrW(8)

    Public Sub New()
        Reset()
    End Sub

    Private Function Rows(ByVal sql As String) As DataRowCollection
        Return New FuncoesDatabase().ExecuteAndGetDataTable(sql).Rows
    End Function

    <Fact>
    Public Sub LoginEchoesStarsAndChecksThePassword()
        Dim t As New Terminal(1)
        Assert.Contains("SISTEMA ATIVO", t.Until("OPERADOR:"))
        t.Keys("99")
        Dim cursor = New FuncoesMicroterminal().PosicionaCursorLLCC(2, 1)
        ' Everything sent after the prompt up to the stars must be exactly the sequence
        ' PosicionaCursorLLCC(2, 1) gives, then one star per digit typed.
        Assert.Equal(cursor & "**", t.Until("**"))
        t.Keys(vbCr)
        Dim s = t.Until("OPERADOR:")
        Assert.Contains("SENHA INVALIDA", s)
        Assert.Contains("DIGITE NOVAMENTE", s)
        t.Keys("1234")
        ' After a wrong password the entry starts over from the same cursor position.
        Assert.Equal(cursor & "****", t.Until("****"))
        t.Keys(vbCr)
        Assert.Contains("1 - ANA", t.Until("COMANDA:"))
    End Sub

    <Fact>
    Public Sub SessionStoresTheComandaItsItemsAndItsTotal()
        Dim t As New Terminal(7)
        t.Login("1234")
        t.Keys("12" & vbCr)
        t.Until("PRODUTO:")
        Dim c = Rows("SELECT TERM, COMANDA, OPER, DATA, HORA, CODIGO FROM COMANDAS")
        ' The comanda row exists as soon as its code is entered, before any product.
        Assert.Equal({7, "12", 1, Date.Today}, {c(0)(0), c(0)(1), c(0)(2), c(0)(3)})
        Assert.True(Math.Abs((Date.Now - CDate(c(0)(4))).TotalMinutes) < 1)
        t.Keys("789" & vbCr)
        Assert.Contains("CERVEJA", t.Until("QUANT.:"))
        t.Keys("2" & vbCr)
        t.Until("PRODUTO:")
        t.Keys("790" & vbCr)
        t.Until("QUANT.:")
        t.Keys("3" & vbCr)
        t.Until("PRODUTO:")
        t.Keys(vbCr)
        Dim s = t.Until("OPERADOR:")
        Assert.Contains("COMANDA 12", s)
        Assert.Contains("FINALIZADA!", s)
        Dim i = Rows("SELECT ITE, COM, OPE, PRO, QTD, PRE, TOT FROM ITENS ORDER BY ITE")
        ' COM holds the comanda's CODIGO; 2 × 7.5 = 15 and 3 × 3 = 9.
        Assert.Equal({1, c(0)(5), 1, 1, 2.0, 7.5, 15.0}, i(0).ItemArray)
        Assert.Equal({2, c(0)(5), 1, 2, 3.0, 3.0, 9.0}, i(1).ItemArray)
        ' The total is the sum of the item totals, 15 + 9 = 24.
        Assert.Equal(24.0, Rows("SELECT TOTAL FROM COMANDAS")(0)(0))
        Dim lb As New ListBox
        Call New FuncoesComanda().ListarComandas(lb)
        Assert.Equal("COMANDA: 12    TERM: 7", lb.Items(0))
    End Sub

    <Fact>
    Public Sub MistakenEntriesAskAgain()
        Dim t As New Terminal(1)
        t.Login("1234")
        ' An empty code and 0 are both refused, and the prompt comes again.
        For Each entry In {"", "0"}
            t.Keys(entry & vbCr)
            Dim s = t.Until("COMANDA:")
            Assert.Contains("DIGITE O CODIGO", s)
            Assert.Contains("DA COMANDA.", s)
        Next
        t.Keys("5" & vbCr)
        t.Until("PRODUTO:")
        t.Keys("111" & vbCr)
        Dim p = t.Until("PRODUTO:")
        Assert.Contains("PRODUTO NAO", p)
        Assert.Contains("ENCONTRADO.", p)
        t.Keys("789" & vbCr)
        t.Until("QUANT.:")
        t.Keys(vbCr)
        Assert.Contains("DIGITE A QUANT.", t.Until("QUANT.:"))
        ' No item is stored while its quantity is still missing.
        Assert.Equal(0, Rows("SELECT * FROM ITENS").Count)
    End Sub

    <Fact>
    Public Sub BackspaceAndEscEditAndGoBack()
        Dim t As New Terminal(1)
        t.Login("1234")
        ' Esc at the comanda prompt drops the typed 5 and returns to the OPERADOR: prompt, hence
        ' the second login.
        t.Keys("5" & Esc)
        t.Login("1234")
        ' Backspace removes the 9, so the comanda stored is 13.
        t.Keys("139" & Bs & vbCr)
        t.Until("PRODUTO:")
        t.Keys("789" & vbCr)
        t.Until("QUANT.:")
        t.Keys("2")
        t.Until("2")
        t.Keys(Esc)
        t.Until("PRODUTO:")
        t.Keys("7")
        t.Until("7")
        ' Esc at the quantity returns to PRODUTO:, and Esc there returns to COMANDA:; comanda 13
        ' stays stored with no items.
        t.Keys(Esc)
        t.Until("COMANDA:")
        t.Keys("14" & vbCr)
        t.Until("PRODUTO:")
        Dim c = Rows("SELECT COMANDA FROM COMANDAS ORDER BY CODIGO")
        Assert.Equal({"13", "14"}, {c(0)(0), c(1)(0)})
        Assert.Equal(0, Rows("SELECT * FROM ITENS").Count)
    End Sub

    <Fact>
    Public Sub ComandaWithNoItemsIsFinalizedWithTotalZero()
        Dim t As New Terminal(1)
        t.Login("1234")
        t.Keys("8" & vbCr)
        t.Until("PRODUTO:")
        t.Keys(vbCr)
        Assert.Contains("FINALIZADA!", t.Until("OPERADOR:"))
        Assert.Equal(0.0, Rows("SELECT TOTAL FROM COMANDAS")(0)(0))
        ' The terminal asks for the password again after finalizing, and a new login works.
        t.Keys("1234" & vbCr)
        t.Until("COMANDA:")
    End Sub

    <Fact>
    Public Sub TwoTerminalsKeepTheirOwnSessions()
        Sql("INSERT INTO OPERADORES (OPERDOR,NOME,SENHA) VALUES (2,'BIA','5678')")
        ' Keys to the two terminals are interleaved below, yet each comanda must keep its own
        ' terminal, operator and total.
        Dim a As New Terminal(1), b As New Terminal(2)
        Assert.Contains("1 - ANA", a.Login("1234"))
        Assert.Contains("2 - BIA", b.Login("5678"))
        a.Keys("21" & vbCr)
        a.Until("PRODUTO:")
        b.Keys("22" & vbCr)
        b.Until("PRODUTO:")
        b.Keys("790" & vbCr)
        b.Until("QUANT.:")
        a.Keys("789" & vbCr)
        a.Until("QUANT.:")
        a.Keys("1" & vbCr)
        b.Keys("1" & vbCr)
        a.Until("PRODUTO:")
        b.Until("PRODUTO:")
        a.Keys(vbCr)
        b.Keys(vbCr)
        a.Until("OPERADOR:")
        b.Until("OPERADOR:")
        Dim c = Rows("SELECT TERM, OPER, COMANDA, TOTAL FROM COMANDAS ORDER BY COMANDA")
        ' 1 × 7.5 on terminal 1 and 1 × 3 on terminal 2.
        Assert.Equal({1, 1, "21", 7.5}, c(0).ItemArray)
        Assert.Equal({2, 2, "22", 3.0}, c(1).ItemArray)
    End Sub
End Class
