''' <summary>
''' Builds terminal control strings from standard ANSI/VT100 escape sequences (ESC followed by "["
''' and a final letter) and single control characters, returning them as text for a caller to send
''' over its own connection. No method writes output or shares state with another, so calls can be
''' made in any order and concatenated freely.
''' </summary>
Public Class FuncoesMicroterminal
    Private _Campo As Integer
    Public Function CursorHome() As String
        CursorHome = Chr(27) & "[H"
    End Function
    Public Function ApagaTela() As String
        ' Homes the cursor first so that ESC [J, which erases from the cursor to the end of the
        ' screen, clears the whole display.
        ApagaTela = Chr(27) & "[H" & Chr(27) & "[J"
    End Function
    Public Function ApagaLinha() As String
        ' Erases from the cursor to the end of the current line only.
        ApagaLinha = Chr(27) & "[K"
    End Function
    Public Function CursorLinhaCima() As String
        CursorLinhaCima = Chr(27) & "[A"
    End Function
    Public Function CursorDeslocaDireita() As String
        CursorDeslocaDireita = Chr(27) & "[C"
    End Function
    Public Function Backspace() As String
        ' Sends the backspace control character (code 8), which moves the cursor one column left
        ' on the terminal.
        Backspace = Chr(8)
    End Function
    Public Function LineFeed() As String
        LineFeed = Chr(10)
    End Function
    Public Function DesabilitaImpressaoSimultanea() As String
        DesabilitaImpressaoSimultanea = vbNullString

    End Function
    Public Function HabilitaImpressaoSimultanea() As String
        HabilitaImpressaoSimultanea = vbNullString
    End Function
    Public Function SelecionaImpressoraDefaultSerial() As String
        SelecionaImpressoraDefaultSerial = vbNullString
    End Function
    Public Function SelecionaImpressoraDefaultParalela() As String
        SelecionaImpressoraDefaultParalela = vbNullString
    End Function
    Public Function SelecionaImpressoraDefaultAcionamento() As String
        SelecionaImpressoraDefaultAcionamento = vbNullString
    End Function
    Public Function SelecionaImpressoraDefaultSerial0(ByVal opcional As Integer) As String
        SelecionaImpressoraDefaultSerial0 = vbNullString
    End Function
    Public Function PosicionaCursorLLCC(ByVal tlinha As Integer, ByVal tcoluna As Integer) As String
        ' Rows and columns are 1-based and are inserted as decimal text; for example (2, 1) gives
        ' ESC "[2;1H", which moves the cursor to the start of the second line.
        PosicionaCursorLLCC = Chr(27) & "[" & tlinha & ";" & tcoluna & "H"

    End Function
    Public Function SelecionaPortaImpressaoAcionamento() As String
        SelecionaPortaImpressaoAcionamento = vbNullString
    End Function
    Public Function AbrirPortaImpressão() As String
        AbrirPortaImpressão = vbNullString
    End Function
    Public Function FecharPortaImpressão() As String
        FecharPortaImpressão = vbNullString
    End Function
    Public Function LigaAcionamentoLedBuzzer() As String
        LigaAcionamentoLedBuzzer = vbNullString
    End Function
    Public Function DesligaAcionamentoLedBuzzer() As String
        DesligaAcionamentoLedBuzzer = vbNullString
    End Function
End Class
