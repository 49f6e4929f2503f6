''' <summary>
''' Runs the program's entry point and, after 300 ms, reads the first open form's type and title,
''' then closes it so Application.Run returns.
''' </summary>
<Collection("Program")>
Public Class StartTests

    <Fact>
    Public Sub ProgramStartsWithForm1AsItsMainForm()
        Dim shown As String = Nothing
        Stage.Run(
            Sub()
                Dim look As New Timer With {.Interval = 300}
                AddHandler look.Tick,
                    Sub()
                        ' Stopped first so the check runs only once.
                        look.Stop()
                        Dim main As Form = Application.OpenForms(0)
                        shown = main.GetType().Name & ": " & main.Text
                        main.Close()
                    End Sub
                look.Start()
                GetType(Form1).Assembly.EntryPoint.Invoke(Nothing, {New String() {}})
            End Sub)
        Assert.Equal("Form1: Установка сертификатов ИФНС", shown)
    End Sub

End Class
