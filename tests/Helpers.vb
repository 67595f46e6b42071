Imports System.Collections.Generic
Imports TerminaisIP_VT100

' Test helpers: the stand-in database and the program's modal message boxes.
Public Module Helpers

    ''' <summary>Runs SQL on the stand-in database through the program's own data layer.</summary>
    Public Sub Sql(ByVal ParamArray statements() As String)
        Dim db As New FuncoesDatabase
        For Each s As String In statements
            db.ExecuteQuery(s)
        Next
    End Sub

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
