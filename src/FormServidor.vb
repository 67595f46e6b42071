' Runs a TCP listener for this form on a background thread and tracks the IP addresses of
' connecting clients. The accept thread puts each new client's address into the hidden list lstIP,
' under a lock. A timer then copies that list into the visible ListIP and numbers the entries.
' Each accepted connection gets the next Id and is passed to a new RotinasMicroterminal before the
' next accept. Two other buttons list or delete comandas through FuncoesComanda.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading


Public Class FormServidor

    Public ServidorThread As Thread
    Dim Rotinas As RotinasMicroterminal
    Dim Comanda As New FuncoesComanda()
    Dim lstIP As New ListBox
    ''' <summary>
    ''' Parsed when the form is constructed, so a malformed IpServidor setting throws before the
    ''' form exists.
    ''' </summary>
    Dim IpServidor As IPAddress = IPAddress.Parse(My.Settings.IpServidor)
    Dim Porta As Integer = 1001

    Private Servidor As New TcpListener(IpServidor, Porta)
    Dim Microterminal As TcpClient = Nothing
    Dim Id As Long

    Private Sub BtnIniciar_Click(sender As Object, e As EventArgs) Handles BtnIniciar.Click
        Try
            ' The button caption doubles as the running state, and both branches depend on these
            ' exact strings.
            If BtnIniciar.Text = "Iniciar Servidor" Then

                BtnIniciar.Text = "Parar Servidor"
                ServidorThread = New Thread(AddressOf ServerConnectionRequest)
                ' The listener must be started before the thread runs, because AcceptTcpClient on
                ' an unstarted listener throws.
                Servidor.Start()
                ServidorThread.IsBackground = True
                ServidorThread.Start()

                ListIP.Items.Clear()

                PreencheLista.Enabled = True

            Else

                BtnIniciar.Text = "Iniciar Servidor"
                lstIP.Items.Clear()
                ListIP.Items.Clear()
                ' Stopping the listener makes the blocking accept fail with Interrupted, and the
                ' accept thread then clears lstIP and exits.
                Servidor.Stop()
                PreencheLista.Enabled = False

                ServidorThread.Abort()

                MsgBox("Inicie o Servidor e Reinicie os Microterminais.", MsgBoxStyle.OkCancel + MsgBoxStyle.Critical, "Servidor parado")

            End If

        Catch ex As System.Net.Sockets.SocketException
            ' The caption is restored because it was changed before Start failed.
            If ex.SocketErrorCode = SocketError.AddressNotAvailable Or ex.SocketErrorCode = SocketError.AddressAlreadyInUse Then
                MsgBox("Verifique o número do IP e da porta do Servidor", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Servidor não encontrado...")

                BtnIniciar.Text = "Iniciar Servidor"
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the visible list from scratch on each tick, so its numbering always matches the
    ''' current order of lstIP.
    ''' </summary>
    Private Sub PreencheLista_Tick(sender As Object, e As EventArgs) Handles PreencheLista.Tick

        ListIP.Items.Clear()
        ' The accept thread changes lstIP: it is held while it is copied and numbered.
        SyncLock lstIP
            ListIP.Items.AddRange(lstIP.Items)

            Dim n As Integer
            For n = 0 To lstIP.Items.Count - 1
                ' For example, if lstIP holds A then B, the visible entries become "1-A" and
                ' "2-B".
                ListIP.Items(n) = CStr(n + 1) & "-" & ListIP.Items(n)
            Next
        End SyncLock

    End Sub
    Private Sub ServerConnectionRequest()

        While True
            Try

                ' Blocks until a client connects and overwrites the shared Microterminal field
                ' with the newest client.
                Microterminal = Servidor.AcceptTcpClient()

                Dim endpoint As IPEndPoint = CType(Microterminal.Client.RemoteEndPoint, IPEndPoint)

                If Not (endpoint Is Nothing) Then
                    ' Counts only connections with a known endpoint, so the first such client gets
                    ' Id 1.
                    Id = Id + 1
                    Dim Address As String = endpoint.Address.ToString
                    SyncLock lstIP
                        ' A reconnecting address is moved to the end rather than added twice, so
                        ' the list keeps one entry per address, ordered by latest connection.
                        If Not (lstIP.Items.Contains(Address)) Then
                            lstIP.Items.Add(Address)
                        Else
                            lstIP.Items.Remove(Address)
                            lstIP.Items.Add(Address)
                        End If
                    End SyncLock
                End If

            Catch ex As System.Net.Sockets.SocketException

                ' Stop interrupts the blocking accept.
                If ex.SocketErrorCode = SocketError.Interrupted Then
                    lstIP.Items.Clear()
                    If Microterminal IsNot Nothing Then Microterminal.Close()
                    Exit Sub
                End If
            End Try

            ' IniciarRotinas runs on the accept thread, so the next client cannot be accepted
            ' until it returns.
            Rotinas = New RotinasMicroterminal
            Rotinas.IniciarRotinas(Microterminal, Id)

        End While

    End Sub

    Private Sub FormServidor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = " SERVIDOR: " + IpServidor.ToString + " PORTA: " + CStr(Porta)
    End Sub

    Private Sub BtnVisualizar_Click(sender As Object, e As EventArgs) Handles BtnVisualizar.Click
        ListCom.Items.Clear()
        Comanda.ListarComandas(ListCom)
    End Sub

    Private Sub BtnExcluir_Click(sender As Object, e As EventArgs) Handles BtnExcluir.Click
        ListCom.Items.Clear()
        Comanda.ApagarComandas()
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBox1.SelectedIndexChanged

    End Sub
End Class
