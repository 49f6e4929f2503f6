Imports Microsoft.Win32
Imports System.Net

''' <summary>
''' Main installer form: pressing Enter in TextBox1 fetches and installs an inspection certificate,
''' and Button3 prepares the machine (CryptoAPI components, a script-created store, trusted zone
''' entries) before showing Form2.
''' </summary>
Public Class Form1


    ''' <summary>
    ''' Turns raw certificate bytes into an X509Certificate2 and adds it to the current user's
    ''' AddressBook ("Other People") store, which is the store that X509Store(String) opens by
    ''' default.
    ''' </summary>
    Private Sub InstCert(ByVal cert_res() As Byte)
        Dim certStore As New System.Security.Cryptography.X509Certificates.X509Store("AddressBook")
        Dim cert As New System.Security.Cryptography.X509Certificates.X509Certificate2
        cert.Import(cert_res)

        certStore.Open(System.Security.Cryptography.X509Certificates.OpenFlags.MaxAllowed)
        certStore.Add(cert)
        certStore.Close()
    End Sub
    ''' <summary>
    ''' Runs when Enter is pressed on a numeric code. It can wipe the AddressBook store, then
    ''' download a certificate for the code to a temp file, add it to the same store, delete cookie
    ''' files and exit the application.
    ''' </summary>
    Public Sub InstallCertificate()
        Dim result As DialogResult = MessageBox.Show("Удалить все сертификаты из хранилища 'Другие пользователи'? (включая старые сертификаты ИФНС)", "Установка сертификатов ИФНС", MessageBoxButtons.YesNo)

        If result = DialogResult.Yes Then
            Try
                ' Deleting and recreating the registry key empties the current user's AddressBook
                ' certificates before the new one is added. The empty Catch also ignores the case
                ' where the key doesn't exist yet.
                Registry.CurrentUser.DeleteSubKeyTree("Software\Microsoft\SystemCertificates\AddressBook\Certificates\")
                Registry.CurrentUser.CreateSubKey("Software\Microsoft\SystemCertificates\AddressBook\Certificates\")
            Catch
            End Try
        End If

        Dim objStore As System.Security.Cryptography.X509Certificates.X509Store

        Dim wc As New WebClient()

        wc.Proxy = WebRequest.DefaultWebProxy              ' Запрос сети будет автоматически определять настройки прокси сервера из IE
        wc.Proxy.Credentials = CredentialCache.DefaultNetworkCredentials   ' Передача имени пользователя и пароля для аутентификации текущего пользователя

        Try

            ' The code from TextBox1 is appended to the query string as typed; a code of 7701, for
            ' example, ends the URL with code=7701. A failed download only shows a warning and
            ' execution continues.
            wc.DownloadFile("https://cmn-bgp.kontur-extern.ru/inspector/DownloadCertificate.ashx?type=inspection&code=" + TextBox1.Text, Application.StartupPath + "\tmp.cer")

        Catch ex As Exception

            MessageBox.Show("Не удалось скачать файл сертификата, проверьте настройки прокси сервера, корректность введенного значения или установите сертификат в режиме offline", "Установка сертификатов ИФНС", MessageBoxButtons.OK)

        End Try


        ' This is the same current-user AddressBook store whose registry key may have been cleared
        ' above.
        objStore = New System.Security.Cryptography.X509Certificates.X509Store("AddressBook")

        Try
            ' If the download failed, tmp.cer is usually missing, so this constructor throws. The
            ' Catch then reports that nothing was installed and closes the form, and the cookie
            ' cleanup is skipped.
            Dim cert As New System.Security.Cryptography.X509Certificates.X509Certificate2(Application.StartupPath + "\tmp.cer")
            objStore.Open(System.Security.Cryptography.X509Certificates.OpenFlags.ReadWrite)
            objStore.Add(cert)
            objStore.Close()
            ' The temp file is removed only after a successful Add; on failure it stays in the
            ' startup folder.
            Kill(Application.StartupPath + "\tmp.cer")
        Catch ex As Exception
            MessageBox.Show("Сертификат не установлен!", "Установка сертификатов ИФНС", MessageBoxButtons.OK)
            Close()
            Exit Sub
        End Try

        ' Shell is called without Wait, so these del commands run asynchronously and may still be
        ' running when the completion message appears. Numbered copies 1 through 5 are removed for
        ' each of the two host prefixes.
        Shell("cmd /c " + """" + "del %HOMEPATH%\Cookies\*@83.229.189.139[1].txt" + """", AppWinStyle.MinimizedFocus)    ' Удаляем и установливаем cookie
        Shell("cmd /c " + """" + "del %HOMEPATH%\Cookies\*@83.229.189.139[2].txt" + """", AppWinStyle.MinimizedFocus)
        Shell("cmd /c " + """" + "del %HOMEPATH%\Cookies\*@83.229.189.139[3].txt" + """", AppWinStyle.MinimizedFocus)
        Shell("cmd /c " + """" + "del %HOMEPATH%\Cookies\*@83.229.189.139[4].txt" + """", AppWinStyle.MinimizedFocus)
        Shell("cmd /c " + """" + "del %HOMEPATH%\Cookies\*@83.229.189.139[5].txt" + """", AppWinStyle.MinimizedFocus)
        Shell("cmd /c " + """" + "del %HOMEPATH%\Cookies\*@83.229.188.170[1].txt" + """", AppWinStyle.MinimizedFocus)
        Shell("cmd /c " + """" + "del %HOMEPATH%\Cookies\*@83.229.188.170[2].txt" + """", AppWinStyle.MinimizedFocus)
        Shell("cmd /c " + """" + "del %HOMEPATH%\Cookies\*@83.229.188.170[3].txt" + """", AppWinStyle.MinimizedFocus)
        Shell("cmd /c " + """" + "del %HOMEPATH%\Cookies\*@83.229.188.170[4].txt" + """", AppWinStyle.MinimizedFocus)
        Shell("cmd /c " + """" + "del %HOMEPATH%\Cookies\*@83.229.188.170[5].txt" + """", AppWinStyle.MinimizedFocus)

        ' Covers the per-user Roaming cookie folder as well, where the [*] wildcard matches any
        ' copy number instead of just 1 to 5.
        Shell("cmd /c " + """" + "del %USERPROFILE%\AppData\Roaming\Microsoft\Windows\Cookies\*@83.229.189[*].txt" + """", AppWinStyle.MinimizedFocus)    ' Удаляем и установливаем cookie
        Shell("cmd /c " + """" + "del %USERPROFILE%\AppData\Roaming\Microsoft\Windows\Cookies\*@83.229.188[*].txt" + """", AppWinStyle.MinimizedFocus)    ' Удаляем и установливаем cookie

        MessageBox.Show("Установка завершена", "Установка сертификатов ИФНС", MessageBoxButtons.OK)

        Application.Exit()

    End Sub

    ''' <summary>
    ''' Runs only with write access to system32. It installs or replaces capicom.dll, runs a bundled
    ''' script, installs cryptotun.dll and adds trusted-zone ranges, then shows Form2.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim CanWriteInSystem32 As Short, hFile As Short
        Dim objFile As System.Diagnostics.FileVersionInfo

        CanWriteInSystem32 = 0
        ' The same file number is reused for the script file later, which works because it is
        ' closed here first.
        hFile = FreeFile()

        Try
            ' Creating and deleting a test file in system32 serves as the check for administrator
            ' rights. Any failure leaves CanWriteInSystem32 at 0 and skips everything below.
            FileOpen(hFile, Environ("WINDIR") & "\system32\test.txt", OpenMode.Output)
            FileClose(hFile)
            Kill(Environ("WINDIR") & "\system32\test.txt")
            CanWriteInSystem32 = 1
        Catch ex As Exception
            MessageBox.Show("Для установки некоторых компонентов необходимы права администратора. Установка не будет произведена.", "Установка сертификатов ИФНС", MessageBoxButtons.OK)
        End Try

        If CanWriteInSystem32 = 1 Then
            Try
                If Dir(Environ("WINDIR") & "\system32\capicom.dll") <> "" Then
                    objFile = System.Diagnostics.FileVersionInfo.GetVersionInfo(Environ("WINDIR") & "\system32\capicom.dll")
                    ' Reads single characters of a comma-separated version string. For a value
                    ' shaped like "2, 1, 0, 2", index 3 is '1', index 6 is '0' and index 9 is '2',
                    ' so the existing DLL is kept. A string shorter than 10 characters throws,
                    ' which goes to the Catch, then falls through to the label.
                    If Val(objFile.FileVersion.Chars(3)) = 1 And Val(objFile.FileVersion.Chars(6)) = 0 And Val(objFile.FileVersion.Chars(9)) = 2 Then  ' Или слушай меня, или версию не меняй.
                        GoTo AfterDLLCorrect
                    Else

                        ' Wait=True makes unregistration finish before the Kill, so the file isn't
                        ' deleted while it is still registered. The bundled resource is then
                        ' written and registered silently.
                        Shell(Environ("WINDIR") & "\system32\regsvr32.exe " & Environ("WINDIR") & "\system32\capicom.dll /u /s", AppWinStyle.NormalFocus, True) 'Если библ. отл. от установленной - удаляем и регистрируем нашу
                        Kill(Environ("WINDIR") & "\system32\capicom.dll")
                        Dim capicom As New IO.FileStream(Environ("WINDIR") & "\system32\capicom.dll", IO.FileMode.Create, IO.FileAccess.Write)
                        capicom.Write(My.Resources.capicom, 0, My.Resources.capicom.Length)
                        capicom.Close()
                        Shell(Environ("WINDIR") & "\system32\regsvr32.exe " & Environ("WINDIR") & "\system32\capicom.dll /s", AppWinStyle.NormalFocus, True)
                        GoTo AfterDLLCorrect
                    End If
                Else
                    ' With no capicom.dll present, the bundled copy is written and registered
                    ' without any version check.
                    Dim capicom As New IO.FileStream(Environ("WINDIR") & "\system32\capicom.dll", IO.FileMode.Create, IO.FileAccess.Write)
                    capicom.Write(My.Resources.capicom, 0, My.Resources.capicom.Length)
                    capicom.Close()
                    Shell(Environ("WINDIR") & "\system32\regsvr32.exe " & Environ("WINDIR") & "\system32\capicom.dll /s", AppWinStyle.NormalFocus, True)
                End If
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
AfterDLLCorrect:

            Try
                ' The CREATEOP resource is written as a script to the root of C:, run
                ' synchronously through Windows Script Host, then deleted. If wscript is missing,
                ' the error message mentions that the store wasn't created.
                FileOpen(hFile, "c:\createop.js", OpenMode.Output, OpenAccess.Write)
                Print(hFile, My.Resources.CREATEOP)
                FileClose(hFile)
                Shell("wscript c:\createop.js", AppWinStyle.MinimizedFocus, True)
                Kill("c:\createop.js")
            Catch ex As Exception
                MessageBox.Show("Не удалось создать хранилище, возможно не установлен Windows Scripting Host.", "Установка сертификатов ИФНС", MessageBoxButtons.OK)
            End Try

            Try
                ' cryptotun.dll is overwritten each time without a version check. regsvr32 is then
                ' called by name, so it is located via the system search path.
                Dim DllInstaller As New IO.FileStream(Environ("WINDIR") & "\system32\cryptotun.dll", IO.FileMode.Create, IO.FileAccess.Write)
                DllInstaller.Write(My.Resources.CryptoTun, 0, My.Resources.CryptoTun.Length)
                DllInstaller.Close()
                Shell("regsvr32.exe " & Environ("WINDIR") & "\system32\cryptotun.dll /s", AppWinStyle.NormalFocus, True)
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try

            ' Under ZoneMap\Ranges, an "https" value of 2 maps the host in ":Range" to the Trusted
            ' Sites zone for the current user. Four numbered range keys are written, one per host
            ' pattern.
            Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Internet Settings\ZoneMap\Ranges\Range1").SetValue("https", 2)
            Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Internet Settings\ZoneMap\Ranges\Range1").SetValue(":Range", "213.24.62.114")

            Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Internet Settings\ZoneMap\Ranges\Range2").SetValue("https", 2)
            Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Internet Settings\ZoneMap\Ranges\Range2").SetValue(":Range", "213.24.62.114:483")

            Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Internet Settings\ZoneMap\Ranges\Range3").SetValue("https", 2)
            Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Internet Settings\ZoneMap\Ranges\Range3").SetValue(":Range", "213.24.62.98")

            Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Internet Settings\ZoneMap\Ranges\Range4").SetValue("https", 2)
            Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Internet Settings\ZoneMap\Ranges\Range4").SetValue(":Range", "213.24.62.98:491")

            Form2.Visible = True
        End If

    End Sub

    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        ' IsNumeric only checks that the text parses as a number; its length is not checked, so
        ' "77" also starts the installation.
        If e.KeyCode = Keys.Enter And IsNumeric(TextBox1.Text) Then

            InstallCertificate()

        ElseIf e.KeyCode = Keys.Enter And Not (IsNumeric(TextBox1.Text)) Then

            MessageBox.Show("Вы должны ввести 4-хзначный код ИФНС", "Установка сертификатов ИФНС", MessageBoxButtons.OK)
            ' Clearing the box lets the user retype the code right away.
            TextBox1.Text = ""

        End If

    End Sub

End Class
