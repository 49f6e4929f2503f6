' What stubs/start lays out, for the tests: a stand-in Windows tree whose "c:" folder lies in the working folder,
' the profile's folders, stubs/ first on PATH, Mono's certificate stores in the tree with the stand-in server's
' certificate trusted, and the certificate server stand-in as the proxy.
<CollectionDefinition("Program")>
Public Class Stage
    Implements ICollectionFixture(Of Stage), IDisposable

    ''' <summary>
    ''' A fresh folder for each test run, so the tree and its stores never mix with an earlier
    ''' run's.
    ''' </summary>
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "ifns-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Four levels up from the test binaries' folder.
    ''' </summary>
    Public ReadOnly Stubs As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs"))
    Public ReadOnly Profile As String = Path.Combine(Root, "c:/Users/user")
    Private ReadOnly server As Process

    ''' <summary>
    ''' Built once by xUnit for the Program collection and shared by all its test classes; the
    ''' environment it sets stays for the whole process.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Profile, "Cookies"))
        Directory.CreateDirectory(Path.Combine(Root, "c:/Windows/system32"))
        File.Copy(Path.Combine(Stubs, "regsvr32.exe"), Path.Combine(Root, "c:/Windows/system32/regsvr32.exe"))
        ' Relative paths such as "c:/Windows" now resolve inside Root, where "c:" is an ordinary
        ' folder name.
        Environment.CurrentDirectory = Root
        Environment.SetEnvironmentVariable("WINDIR", Path.Combine(Root, "c:/Windows"))
        Environment.SetEnvironmentVariable("PATH", Stubs & ":" & Environment.GetEnvironmentVariable("PATH"))
        Environment.SetEnvironmentVariable("HOMEPATH", Profile)
        Environment.SetEnvironmentVariable("USERPROFILE", Profile)
        ' Set before cert-sync runs, so the user stores it writes land in the tree.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Root, "config"))
        Dim trusted As String = Path.Combine(Root, "server.pem")
        File.WriteAllText(trusted, "-----BEGIN CERTIFICATE-----" & vbLf & Convert.ToBase64String(New X509Certificate2(Path.Combine(Stubs, "certs/server.pfx")).RawData, Base64FormattingOptions.InsertLineBreaks) & vbLf & "-----END CERTIFICATE-----" & vbLf)
        ' Adds the server certificate's public part, PEM-encoded above, to the user's trust so the
        ' TLS handshake with CertServer succeeds.
        Process.Start("cert-sync", "--quiet --user """ & trusted & """").WaitForExit()
        ' Port 0 lets the system pick a free port; the listener is stopped at once so CertServer
        ' can bind it.
        Dim free As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        free.Start()
        Dim port As Integer = CType(free.LocalEndpoint, Net.IPEndPoint).Port
        free.Stop()
        ' Arguments follow CertServer's PORT FOLDER order; it serves server.pfx and NNNN.cer from
        ' that certs folder.
        server = Process.Start("mono", String.Format("""{0}"" {1} ""{2}""", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CertServer.exe"), port, Path.Combine(Stubs, "certs")))
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & port)
        ' Waits up to about five seconds for CertServer to listen; after 50 failed connects the
        ' tests go on anyway.
        For tries As Integer = 1 To 50
            Try
                Dim client As New Net.Sockets.TcpClient("127.0.0.1", port)
                client.Close()
                Exit For
            Catch ex As Net.Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Kill()
        Directory.Delete(Root, True)
    End Sub

    ' Runs body on a UI thread of its own, answering each message box (Yes to its question, OK to the rest),
    ' then closes the forms it left open; returns what the boxes said, in order.
    Public Shared Function Run(ByVal body As Action) As List(Of String)
        Dim said As New List(Of String)
        Dim failure As Exception = Nothing
        Dim thread As New Threading.Thread(
            Sub()
                ' A Windows Forms timer ticks on this thread's message loop, which keeps pumping
                ' while a modal message box is open.
                Dim answering As New Timer With {.Interval = 100}
                AddHandler answering.Tick,
                    Sub()
                        For Each box As Form In Application.OpenForms.Cast(Of Form).ToArray()
                            ' Mono's message box form is found by its type name and read through
                            ' its private fields; the DialogResult check skips a box already
                            ' answered but not yet closed.
                            If box.GetType().Name = "MessageBoxForm" AndAlso box.Visible AndAlso box.DialogResult = DialogResult.None Then
                                said.Add(Field(box, "msgbox_text"))
                                box.DialogResult = If(Field(box, "msgbox_buttons") = MessageBoxButtons.YesNo, DialogResult.Yes, DialogResult.OK)
                            End If
                        Next
                    End Sub
                answering.Start()
                Try
                    body()
                Catch ex As Exception
                    failure = ex
                End Try
                answering.Dispose()
                For Each form As Form In Application.OpenForms.Cast(Of Form).ToArray()
                    form.Close()
                Next
            End Sub)
        ' Windows Forms needs a single-threaded apartment.
        thread.SetApartmentState(Threading.ApartmentState.STA)
        thread.Start()
        thread.Join()
        ' Exceptions from body are rethrown on the test thread, keeping the original as the inner
        ' exception.
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
        Return said
    End Function

    Private Shared Function Field(ByVal box As Form, ByVal name As String) As Object
        Return box.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)
    End Function

End Class
