Imports TerminaisIP_VT100

Public Class DatabaseTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test and clears codes
    ''' 900 and up, including the row the transaction test commits.
    ''' </summary>
    Public Sub New()
        Sql("DELETE FROM PRODUTOS WHERE CODIGO >= 900")
    End Sub

    <Fact>
    Public Sub ExecuteQueryTellsWhetherRowsWereTouched()
        Dim db As New FuncoesDatabase
        Assert.True(db.ExecuteQuery("INSERT INTO PRODUTOS (CODIGO,CODBAR,DESCRICAO,PRECO) VALUES (900,'900','A','1.5')"))
        ' No row has code 901 here, so nothing is touched and False is expected.
        Assert.False(db.ExecuteQuery("DELETE FROM PRODUTOS WHERE CODIGO = 901"))
    End Sub

    <Fact>
    Public Sub ReaderAndTableGiveTheRows()
        Sql("INSERT INTO PRODUTOS (CODIGO,CODBAR,DESCRICAO,PRECO) VALUES (900,'900','A','1.5')",
            "INSERT INTO PRODUTOS (CODIGO,CODBAR,DESCRICAO,PRECO) VALUES (901,'901','B','2')")
        Dim db As New FuncoesDatabase
        Dim dr = db.ExecuteAndGetReader("SELECT * FROM PRODUTOS WHERE CODIGO >= 900 ORDER BY CODIGO")
        Assert.True(dr.Read())
        Assert.Equal("A", dr(2))
        ' The price went in as the text '1.5' and is expected back as the number 1.5.
        Assert.Equal(1.5, dr(3))
        Assert.True(dr.Read())
        Assert.False(dr.Read())
        dr.Close()
        Dim dt = db.ExecuteAndGetDataTable("SELECT DESCRICAO FROM PRODUTOS WHERE CODIGO >= 900 ORDER BY CODIGO")
        Assert.Equal(2, dt.Rows.Count)
        Assert.Equal("B", dt.Rows(1)(0))
        ' afetados is expected to hold the row count of the last query, as a Long.
        Assert.Equal(2L, db.afetados)
    End Sub

    <Fact>
    Public Sub RolledBackTransactionLeavesNothing()
        Dim db As New FuncoesDatabase
        db.BeginTransaction()
        Assert.True(db.ExecuteQuery("INSERT INTO PRODUTOS (CODIGO,CODBAR,DESCRICAO,PRECO) VALUES (900,'900','A','1')"))
        ' The insert reported a touched row, yet after the rollback the select finds none, while
        ' the committed run that follows must keep it.
        db.RollBackTransaction()
        Assert.Equal(0, db.ExecuteAndGetDataTable("SELECT * FROM PRODUTOS WHERE CODIGO = 900").Rows.Count)
        db.BeginTransaction()
        db.ExecuteQuery("INSERT INTO PRODUTOS (CODIGO,CODBAR,DESCRICAO,PRECO) VALUES (900,'900','A','1')")
        db.CommitTransaction()
        Assert.Equal(1, db.ExecuteAndGetDataTable("SELECT * FROM PRODUTOS WHERE CODIGO = 900").Rows.Count)
    End Sub
End Class
