' Reads comandas from an OLE DB database through FuncoesDatabase and renders them as text lines in
' a ListBox, or deletes them all. For each comanda with a positive TOTAL, ListarComandas runs a
' header query joined to OPERADORES and an item query joined to PRODUTOS. It writes the results as
' a table with a closing total. Lines are built in a private buffer and copied to the caller's
' ListBox at the end.
Imports System.Data.OleDb



Public Class FuncoesComanda

    Private lstcom As New ListBox
    Private dr, dr1 As OleDbDataReader
    Private db As New FuncoesDatabase
    Public Sub ApagarComandas()
        ' Removes every row of COMANDAS, and the message appears only when ExecuteQuery reports
        ' success.
        If db.ExecuteQuery("DELETE FROM COMANDAS") Then
            MsgBox("Todas as comandas da lista foram excluidas.", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Information, "Atenção")
        End If
    End Sub
    Public Sub ListarComandas(ByVal cListCom As ListBox)

        ' Clears the buffer so that repeated calls do not carry over lines from an earlier
        ' listing.
        lstcom.Items.Clear()

        ' This outer reader stays open while an inner reader is opened for each row, and its first
        ' column is used as the comanda code.
        dr1 = db.ExecuteAndGetReader("SELECT * FROM COMANDAS WHERE TOTAL > 0 ")

        While dr1.Read()

            dr = db.ExecuteAndGetReader("SELECT COMANDAS.TERM,COMANDAS.DATA,COMANDAS.HORA,COMANDAS.OPER, OPERADORES.NOME, COMANDAS.COMANDA, COMANDAS.TOTAL, COMANDAS.CODIGO FROM OPERADORES INNER JOIN COMANDAS ON OPERADORES.OPERDOR = COMANDAS.OPER WHERE COMANDAS.CODIGO = " & dr1(0))
            ' TOT keeps the TOTAL of the last header row, so it stays 0 and no header lines appear
            ' when the operator join finds no match.
            Dim TOT As Double = 0
            While dr.Read()
                lstcom.Items.Add("COMANDA: " & dr(5) & "    TERM: " & dr(0))
                lstcom.Items.Add("DATA: " & Format(dr(1), "dd/MM/yyyy") & "   HORA: " & Format(dr(2), "HH:mm:ss"))
                lstcom.Items.Add("OPER: " & dr(3) & " - " & dr(4))
                TOT = dr(6)
            End While
            dr.Close()
            dr = db.ExecuteAndGetReader("SELECT PRODUTOS.CODIGO, PRODUTOS.DESCRICAO,ITENS.ITE, ITENS.QTD, ITENS.PRE, ITENS.TOT, ITENS.COM  FROM PRODUTOS INNER JOIN ITENS ON PRODUTOS.CODIGO = ITENS.PRO  WHERE ITENS.COM = " & dr1(0))

            lstcom.Items.Add("---------------------------------------------------------------------------------------------------------------------------")
            lstcom.Items.Add("ITEM   |   CODIGO    |   DESCRIÇÃO                 |    QUANT.  |    PREÇO    |    TOTAL")
            lstcom.Items.Add("---------------------------------------------------------------------------------------------------------------------------")

            While dr.Read()
                ' With this format, 1234.5 gives "R$ 1,234.50" and -5 gives "(R$ 5.00)", with
                ' separators taken from the current culture. Because # suppresses a leading zero,
                ' 0.5 gives "R$ .50".
                lstcom.Items.Add(dr(2) & "              " & dr(0) & "                  " & dr(1) & "          " & dr(3) & "                   " & CDbl(dr(4)).ToString("R$ #,###.00;(R$ #,###.00)") & "       " & CDbl(dr(5)).ToString("R$ #,###.00;(R$ #,###.00)"))

            End While
            dr.Close()
            lstcom.Items.Add("---------------------------------------------------------------------------------------------------------------------------")
            lstcom.Items.Add("                                                                                                                TOTAL: " & TOT.ToString("R$ #,###.00;(R$ #,###.00)"))
            lstcom.Items.Add("----------------------------------------------------------------------------------------------------------------------------")
        End While
        dr1.Close()


        ' Appends the lines rather than replacing them, so callers clear cListCom first, as both
        ' form buttons do.
        cListCom.Items.AddRange(lstcom.Items)

    End Sub


End Class
