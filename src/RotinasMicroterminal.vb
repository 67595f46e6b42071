Imports System.IO
Imports System.Net.Sockets
Imports System.Data.OleDb
''' <summary>
''' One instance serves one connected terminal on its own thread, driving a step-by-step dialog
''' (operator, order, product, quantity) that stores results through its own FuncoesDatabase.
''' </summary>
Public Class RotinasMicroterminal
    Private MicroThread As Threading.Thread
    Private Status As Boolean
    Private Microterminal As System.Net.Sockets.TcpClient
    Private IDM As Integer
    Private db As New FuncoesDatabase
    Private dr As OleDb.OleDbDataReader
    Private frm As FormServidor
    Public lstCom As New ListBox
    ''' <summary>
    ''' The upper bound is 10240, so the buffer has 10241 bytes, which is the most one read can
    ''' deliver.
    ''' </summary>
    Private bytes(10240) As Byte
    Private rx As String
    Private tx As String
    Private cmd As New FuncoesMicroterminal
    ''' <summary>
    ''' Dialog step: odd steps draw a prompt and advance to the next even step, even steps wait for
    ''' input; 1–2 operator password, 3–4 order code, 5–6 product code, 7–8 quantity, 9 closes the
    ''' order.
    ''' </summary>
    Private Rotina As Integer
    Private msg As String = Nothing
    ''' <summary>
    ''' Accumulates everything received since the last prompt; each prompt step resets it.
    ''' </summary>
    Private dados As String = Nothing
    Private sSql As String = Nothing
    Private IDO As Integer = Nothing
    Private IDC As Integer = 0
    Private IDP As Integer = 0
    Private ITE As Integer = 0
    Private COM As String

    ''' <summary>
    ''' Starts the receive loop on a new thread, so it should be called once per instance.
    ''' </summary>
    Public Sub IniciarRotinas(ByVal rMicroterminal As TcpClient, ByVal rID As Integer)
        Microterminal = rMicroterminal
        IDM = rID
        MicroThread = New Threading.Thread(AddressOf ServerReceive)
        MicroThread.Start()
    End Sub

    Private Sub ServerReceive()
        Dim I As Integer
        Dim T_Rede As NetworkStream = Microterminal.GetStream
        ' Clears the screen, shows a greeting for one second, then runs step 1, which draws the
        ' operator prompt and leaves Rotina at 2.
        ServerSend(cmd.ApagaTela)
        ServerCentralizeSendMsg("SISTEMA ATIVO")
        Threading.Thread.Sleep(1000)
        Rotina = 1
        ServerCompareRotina(Rotina)
        Do
            Try
                I = T_Rede.Read(bytes, 0, bytes.Length)
                ' A read of 0 bytes means the terminal closed the connection, which ends the loop.
                If I = 0 Then Exit Do
                ' One read may hold several characters at once; ServerCompareRx treats such a
                ' chunk as complete input.
                rx = System.Text.Encoding.ASCII.GetString(bytes, 0, I)
                ServerCompareRx(rx)
            Catch ex As IOException
                Exit Do
            Catch ex As ObjectDisposedException
                Exit Do
            End Try
        Loop
        ' Once the loop exits, the socket and database connection are closed, ending the thread.
        Microterminal.Close()
        db.CloseConn()
    End Sub

    Private Sub ServerSend(ByVal sTx As String)
        Try
            Dim stream As NetworkStream = Microterminal.GetStream()
            ' ASCII encoding replaces characters outside the 7-bit range with "?" before they
            ' reach the terminal.
            Dim dados As Byte() = System.Text.Encoding.ASCII.GetBytes(sTx)
            stream.Write(dados, 0, dados.Length)
            stream.Flush()

        Catch ex As IOException
            MsgBox(ex.Message)
            Microterminal.Close()
            Exit Sub
        Catch ex As ObjectDisposedException
            Exit Sub
        End Try
    End Sub

    Public Sub ServerCentralizeSendMsg(ByVal sMsg As String)
        ' Centers text on a 16-column line; for "SENHA INVALIDA" (14 characters), (16 - 14) / 2 =
        ' 1 leading space, while Math.Max keeps messages longer than 16 from getting a negative
        ' count.
        msg = Space(Math.Max(0, CInt((16 - Len(sMsg)) / 2))) & sMsg
        ServerSend(msg)
        msg = Nothing
    End Sub

    Private Sub ServerCompareRotina(ByVal sRotina As Integer)
        Select Case sRotina
            Case 1
                rx = ""
                dados = ""
                ServerSend(cmd.ApagaTela)
                ServerSend("OPERADOR:")
                ServerSend(cmd.PosicionaCursorLLCC(2, 1))
                Rotina = 2
            Case 2
                ' Runs only on Enter alone or a multi-character chunk; dados already includes this
                ' input because ServerCompareRx appends before dispatching.
                If rx = vbCr Or Len(rx) > 1 Then
                    dados = Replace(dados, vbCr, "")
                    ' Single quotes are doubled so they stay inside the SQL literal; each matching
                    ' row overwrites IDO, so the last match wins and tRotina counts matches.
                    dr = db.ExecuteAndGetReader("SELECT * FROM OPERADORES WHERE SENHA ='" & Replace(dados, "'", "''") & "'")
                    Dim tRotina As Integer = 0
                    While dr.Read
                        tRotina = tRotina + 1
                        IDO = dr(0)
                        ServerSend(cmd.ApagaTela)
                        ServerSend(dr(0) & " - " & dr(1))
                        Rotina = 3
                    End While
                    dr.Close()
                    If tRotina = 0 Then
                        ServerSend(cmd.ApagaTela)
                        ServerCentralizeSendMsg("SENHA INVALIDA")
                        ServerSend(cmd.PosicionaCursorLLCC(2, 1))
                        ServerCentralizeSendMsg("DIGITE NOVAMENTE")
                        Rotina = 1
                    End If
                    ' The pause keeps the message visible before the recursive call draws the next
                    ' prompt.
                    Threading.Thread.Sleep(500)
                    ServerCompareRotina(Rotina)
                End If
            Case 3
                rx = ""
                dados = ""
                ServerSend(cmd.ApagaTela)
                ServerSend("COMANDA:")
                ServerSend(cmd.PosicionaCursorLLCC(2, 1))
                Rotina = 4
            Case 4
                If rx = vbCr Or Len(rx) > 1 Then
                    dados = Replace(dados, vbCr, "")
                    If Not dados = "" And Not dados = "0" Then
                        COM = dados
                        ' The order row is inserted first, then the highest CODIGO for this
                        ' terminal is read back into IDC as the new order's key.
                        sSql = " INSERT INTO COMANDAS (TERM,COMANDA,OPER) VALUES (" & IDM & ",'" & Replace(dados, "'", "''") & "'," & IDO & ")"
                        If db.ExecuteQuery(sSql) Then
                            dr = db.ExecuteAndGetReader("SELECT MAX(CODIGO) FROM COMANDAS WHERE TERM = " & IDM)
                            While dr.Read
                                IDC = dr(0)
                            End While
                            dr.Close()
                            Rotina = 5
                        End If

                    Else

                        ServerSend(cmd.ApagaTela)
                        ServerCentralizeSendMsg("DIGITE O CODIGO")
                        ServerSend(cmd.PosicionaCursorLLCC(2, 1))
                        ServerCentralizeSendMsg("DA COMANDA.")
                        Threading.Thread.Sleep(1000)
                        Rotina = 3
                    End If
                    ServerCompareRotina(Rotina)
                End If
            Case 5
                rx = ""
                dados = ""
                ServerSend(cmd.ApagaTela)
                ServerSend("PRODUTO:")
                ServerSend(cmd.PosicionaCursorLLCC(2, 1))
                Rotina = 6
            Case 6
                If rx = vbCr Or Len(rx) > 1 Then
                    dados = Replace(dados, vbCr, "")
                    ' An empty code or "0" ends product entry and jumps to step 9 to close the
                    ' order.
                    If Not dados = "" And Not dados = "0" Then
                        dr = db.ExecuteAndGetReader("SELECT * FROM PRODUTOS WHERE  CODBAR ='" & Replace(dados, "'", "''") & "'")
                        Dim tRotina As Integer = 0
                        While dr.Read
                            tRotina = tRotina + 1
                            IDP = dr(0)
                            ServerSend(cmd.ApagaTela)
                            ServerCentralizeSendMsg(dr(2))
                            ServerSend(cmd.PosicionaCursorLLCC(2, 1))
                        End While
                        dr.Close()
                        ' Only exactly one matching product proceeds; zero or several show "not
                        ' found" and return to step 5. Step 7 clears rx, so the later call at 389
                        ' finds Rotina 8 with empty rx and does nothing.
                        If tRotina = 1 Then
                            Rotina = 7
                            ServerCompareRotina(Rotina)
                        Else
                            ServerSend(cmd.ApagaTela)
                            ServerCentralizeSendMsg("PRODUTO NAO")
                            ServerSend(cmd.PosicionaCursorLLCC(2, 1))
                            ServerCentralizeSendMsg("ENCONTRADO.")
                            Rotina = 5
                        End If
                    Else
                        Rotina = 9
                    End If
                    Threading.Thread.Sleep(1000)
                    ServerCompareRotina(Rotina)
                End If
            Case 7
                rx = ""
                dados = ""
                ServerSend(cmd.PosicionaCursorLLCC(2, 1))
                ServerSend(cmd.ApagaLinha)
                ServerSend("QUANT.:")
                Rotina = 8
            Case 8
                If rx = vbCr Or Len(rx) > 1 Then
                    dados = Replace(dados, vbCr, "")
                    If Not dados = "" And Not dados = "0" Then
                        ' The price comes from the fourth column of the product row chosen in step
                        ' 6.
                        dr = db.ExecuteAndGetReader("SELECT * FROM PRODUTOS WHERE CODIGO =" & IDP)
                        Dim pPre As Double = 0.0
                        While dr.Read
                            pPre = dr(3)
                        End While
                        dr.Close()
                        ' Item numbers restart at 1 for each order because step 9 resets ITE.
                        ITE = ITE + 1
                        sSql = " INSERT INTO ITENS (ITE,COM,OPE,PRO,QTD,PRE) VALUES (" & ITE & "," & IDC & "," & IDO & "," & IDP & ",'" & Replace(dados, "'", "''") & "','" & pPre & "')"
                        If db.ExecuteQuery(sSql) Then
                            ' Recomputes TOT for every item of the order, not just the new one.
                            sSql = "UPDATE ITENS SET ITENS.TOT = QTD * PRE WHERE COM =" & IDC
                            If db.ExecuteQuery(sSql) Then
                                Rotina = 5
                            End If
                        End If
                    Else
                        ServerSend(cmd.PosicionaCursorLLCC(2, 1))
                        ServerSend(cmd.ApagaLinha)
                        ServerSend(cmd.PosicionaCursorLLCC(2, 1))
                        ServerCentralizeSendMsg("DIGITE A QUANT.")
                        Threading.Thread.Sleep(1000)
                        Rotina = 7
                    End If
                    ServerCompareRotina(Rotina)
                End If
            Case 9
                If Not IDC = 0 Then
                    Dim tT As Double = 0.0
                    ' The sum is NULL when the order has no items, in which case tT stays 0.
                    dr = db.ExecuteAndGetReader("SELECT SUM(ITENS.TOT) AS Expr1  FROM COMANDAS INNER JOIN ITENS ON COMANDAS.CODIGO = ITENS.COM  WHERE ITENS.COM =" & IDC)
                    While dr.Read
                        If Not IsDBNull(dr(0)) Then tT = dr(0)
                    End While
                    dr.Close()
                    sSql = "UPDATE COMANDAS SET COMANDAS.TOTAL ='" & tT & "' WHERE COMANDAS.CODIGO = " & IDC
                    ' A successful update clears all session IDs and returns to step 1 for the
                    ' next operator.
                    If db.ExecuteQuery(sSql) Then
                        IDO = 0
                        IDC = 0
                        IDP = 0
                        ITE = 0
                        Rotina = 1
                    End If
                End If
                ServerSend(cmd.ApagaTela)
                ServerCentralizeSendMsg("COMANDA " & COM)
                ServerSend(cmd.PosicionaCursorLLCC(2, 1))
                ServerCentralizeSendMsg("FINALIZADA!")
                COM = ""
                Threading.Thread.Sleep(1000)
                ServerCompareRotina(Rotina)

        End Select
    End Sub

    ''' <summary>
    ''' Every received chunk is appended to dados before any key handling, including Enter, Esc and
    ''' the comma.
    ''' </summary>
    Private Sub ServerCompareRx(ByVal sRx As String)

        dados = dados + rx
        If Len(rx) > 1 Then
            ServerCompareRotina(Rotina)
            Exit Sub
        End If
        ' Enter runs the current step, Esc steps back, backspace edits the buffer; only digits
        ' and, during quantity entry, the comma are echoed, so other keys are buffered silently.
        Select Case Asc(sRx)
            Case 13
                ServerCompareRotina(Rotina)
            Case 27
                ' Esc returns to the previous prompt, e.g. Esc while typing a quantity (8) goes to
                ' 5 and redraws the product prompt; other steps simply rerun.
                Select Case Rotina
                    Case 4
                        Rotina = 1
                    Case 6
                        Rotina = 3
                    Case 8
                        Rotina = 5
                    Case 9
                        Rotina = 7
                End Select
                ServerCompareRotina(Rotina)
            Case 8
                ' Removes the buffered backspace itself, then the last real character, echoing
                ' backspace only if something was deleted.
                dados = Replace(dados, Chr(8), "")
                If Not Len(dados) = 0 Then
                    dados = Left(dados, Len(dados) - 1)
                    ServerSend(cmd.Backspace)
                End If
                Debug.Print("Dados Depois" & dados)
            Case 44
                If Rotina = 8 Then
                    ServerSend(",")
                End If
            Case 46

            ' Digits are echoed as typed except during the password step 2, where "*" is shown
            ' instead.
            Case 48
                If Not Rotina = 2 Then
                    ServerSend(rx)
                Else
                    ServerSend("*")
                End If
            Case 49
                If Not Rotina = 2 Then
                    ServerSend(rx)
                Else
                    ServerSend("*")
                End If
            Case 50
                If Not Rotina = 2 Then
                    ServerSend(rx)
                Else
                    ServerSend("*")
                End If
            Case 51
                If Not Rotina = 2 Then
                    ServerSend(rx)
                Else
                    ServerSend("*")
                End If
            Case 52
                If Not Rotina = 2 Then
                    ServerSend(rx)
                Else
                    ServerSend("*")
                End If
            Case 53
                If Not Rotina = 2 Then
                    ServerSend(rx)
                Else
                    ServerSend("*")
                End If
            Case 54
                If Not Rotina = 2 Then
                    ServerSend(rx)
                Else
                    ServerSend("*")
                End If
            Case 55
                If Not Rotina = 2 Then
                    ServerSend(rx)
                Else
                    ServerSend("*")
                End If
            Case 56
                If Not Rotina = 2 Then
                    ServerSend(rx)
                Else
                    ServerSend("*")
                End If
            Case 57
                If Not Rotina = 2 Then
                    ServerSend(rx)
                Else
                    ServerSend("*")
                End If

        End Select
    End Sub
End Class
