Imports TerminaisIP_VT100

' The tests share the server's port and the stand-in database: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Test helpers: the stand-in database and the program's modal message boxes.
Public Module Helpers

    ''' <summary>Runs SQL on the stand-in database through the program's own data layer.</summary>
    Public Sub Sql(ByVal ParamArray statements() As String)
        Dim db As New FuncoesDatabase
        For Each s As String In statements
            db.ExecuteQuery(s)
        Next
    End Sub

    ''' <summary>Empties the tables and adds an operator (senha 1234) and two products.</summary>
    Public Sub Reset()
        Sql("DELETE FROM OPERADORES", "DELETE FROM PRODUTOS", "DELETE FROM COMANDAS", "DELETE FROM ITENS",
            "INSERT INTO OPERADORES (OPERDOR,NOME,SENHA) VALUES (1,'ANA','1234')",
            "INSERT INTO PRODUTOS (CODIGO,CODBAR,DESCRICAO,PRECO) VALUES (1,'789','CERVEJA','7.5')",
            "INSERT INTO PRODUTOS (CODIGO,CODBAR,DESCRICAO,PRECO) VALUES (2,'790','AGUA','3')")
    End Sub

    ''' <summary>Lets the window's timers run until the condition holds or the seconds pass.</summary>
    Public Function Pump(ByVal until As Func(Of Boolean), Optional ByVal seconds As Double = 5) As Boolean
        Dim limit = Date.Now.AddSeconds(seconds)
        While Not until() AndAlso Date.Now < limit
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return until()
    End Function

    ''' <summary>Runs an action on this thread, closing each message box that it opens; returns
    ''' their captions.</summary>
    Public Function Answering(ByVal action As Action) As List(Of String)
        Dim captions As New List(Of String)
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   If f.Modal Then
                                       captions.Add(f.Text)
                                       f.Close()
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            action()
        Finally
            t.Stop()
        End Try
        Return captions
    End Function
End Module
