''' <summary>
''' Drives Form1's code entry end to end: Enter types a code and presses Enter on a UI thread from
''' Stage.Run, and AddressBook takes a snapshot of the current user's AddressBook store and can edit
''' it. The tests check the message boxes in order, the text left in TextBox1, the store's contents
''' and leftover files. Being in the Program collection, they share one Stage and run one after
''' another.
''' </summary>
<Collection("Program")>
Public Class CertificateTests

    Private ReadOnly stage As Stage

    Public Sub New(ByVal stage As Stage)
        Me.stage = stage
    End Sub

    ' Types code into TextBox1 of a shown Form1 and raises Enter on its KeyDown; returns what the message boxes
    ' said, then what TextBox1 holds.
    Private Shared Function Enter(ByVal code As String) As List(Of String)
        Dim left As String = Nothing
        Dim said As List(Of String) = Stage.Run(
            Sub()
                Dim form As New Form1
                form.Show()
                form.TextBox1.Text = code
                ' OnKeyDown is protected, so it is called by reflection; this raises TextBox1's
                ' KeyDown as a real Enter press would.
                GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form.TextBox1, {New KeyEventArgs(Keys.Enter)})
                ' Read inside body, because Run closes the form afterwards.
                left = form.TextBox1.Text
            End Sub)
        said.Add(left)
        Return said
    End Function

    ' The AddressBook store's certificates, before change is made to it.
    Private Shared Function AddressBook(Optional ByVal change As Action(Of X509Store) = Nothing) As X509Certificate2Collection
        Dim store As New X509Store("AddressBook")
        store.Open(OpenFlags.ReadWrite)
        ' Copied before change runs, so removals made by change do not show in the returned
        ' collection.
        Dim all As New X509Certificate2Collection(store.Certificates)
        If change IsNot Nothing Then change(store)
        store.Close()
        Return all
    End Function

    <Fact>
    Public Sub KnownCodeInstallsItsCertificateAndDeletesOldCookies()
        Dim cert As New X509Certificate2(Path.Combine(stage.Stubs, "certs/7701.cer"))
        ' Starts without the certificate; the later check removes it again so every run begins the
        ' same way.
        AddressBook(Sub(store) store.Remove(cert))
        Dim cookie As String = Path.Combine(stage.Profile, "Cookies/user@83.229.189.139[1].txt")
        File.WriteAllText(cookie, "")

        Assert.Equal({"Удалить все сертификаты из хранилища 'Другие пользователи'? (включая старые сертификаты ИФНС)", "Установка завершена", "7701"}, Enter("7701"))
        Assert.Contains(cert, AddressBook(Sub(store) store.Remove(cert)).Cast(Of X509Certificate2))
        Assert.False(File.Exists(cookie))
        Assert.False(File.Exists(Path.Combine(Application.StartupPath, "tmp.cer")))
    End Sub

    <Fact>
    Public Sub UnknownCodeInstallsNothing()
        Dim before As Integer = AddressBook().Count

        Dim said As List(Of String) = Enter("9999")

        ' The first box, the delete question, is not checked here.
        Assert.StartsWith("Не удалось скачать файл сертификата", said(1))
        Assert.Equal({"Сертификат не установлен!", "9999"}, said.Skip(2))
        Assert.Equal(before, AddressBook().Count)
    End Sub

    <Fact>
    Public Sub NonNumericCodeIsRefusedAndCleared()
        Assert.Equal({"Вы должны ввести 4-хзначный код ИФНС", ""}, Enter("77a1"))
    End Sub

End Class
