<Collection("Program")>
Public Class CertificateTests

    Private ReadOnly stage As Stage

    Public Sub New(ByVal stage As Stage)
        Me.stage = stage
    End Sub

    ' Types code into TextBox1 of a shown Form1 and presses Enter there; returns what the message boxes said.
    Private Shared Function Enter(ByVal code As String, Optional ByRef left As String = Nothing) As List(Of String)
        Dim remaining As String = Nothing
        Dim said As List(Of String) = Stage.Run(
            Sub()
                Dim form As New Form1
                form.Show()
                form.TextBox1.Text = code
                GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form.TextBox1, {New KeyEventArgs(Keys.Enter)})
                remaining = form.TextBox1.Text
            End Sub)
        left = remaining
        Return said
    End Function

    Private Shared Function AddressBook() As X509Certificate2Collection
        Dim store As New X509Store("AddressBook")
        store.Open(OpenFlags.ReadWrite)
        Dim all As New X509Certificate2Collection(store.Certificates)
        store.Close()
        Return all
    End Function

    Private Shared Sub Remove(ByVal cert As X509Certificate2)
        Dim store As New X509Store("AddressBook")
        store.Open(OpenFlags.ReadWrite)
        store.Remove(cert)
        store.Close()
    End Sub

    <Fact>
    Public Sub KnownCodeInstallsItsCertificateAndDeletesOldCookies()
        Dim cert As New X509Certificate2(Path.Combine(stage.Stubs, "certs/7701.cer"))
        Remove(cert)
        Dim cookie As String = Path.Combine(stage.Profile, "Cookies/user@83.229.189.139[1].txt")
        File.WriteAllText(cookie, "")

        Dim said As List(Of String) = Enter("7701")

        Assert.Equal({"Удалить все сертификаты из хранилища 'Другие пользователи'? (включая старые сертификаты ИФНС)", "Установка завершена"}, said)
        Assert.Contains(cert, AddressBook().Cast(Of X509Certificate2))
        Assert.False(File.Exists(cookie))
        Assert.False(File.Exists(Path.Combine(Application.StartupPath, "tmp.cer")))
        Remove(cert)
    End Sub

    <Fact>
    Public Sub UnknownCodeInstallsNothing()
        Dim before As Integer = AddressBook().Count

        Dim said As List(Of String) = Enter("9999")

        Assert.StartsWith("Не удалось скачать файл сертификата", said(1))
        Assert.Equal("Сертификат не установлен!", said(2))
        Assert.Equal(before, AddressBook().Count)
    End Sub

    <Fact>
    Public Sub NonNumericCodeIsRefusedAndCleared()
        Dim left As String = Nothing

        Dim said As List(Of String) = Enter("77a1", left)

        Assert.Equal({"Вы должны ввести 4-хзначный код ИФНС"}, said)
        Assert.Equal("", left)
    End Sub

End Class
