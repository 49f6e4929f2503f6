''' <summary>
''' Checks Button3's component install against a Windows tree under Stage.Root. Install points
''' WINDIR at a folder there, presses the button inside Stage.Run, and reports the message boxes
''' plus whether Form2 came up. One test expects the DLL resources in system32 and four zone range
''' keys. The other points at a missing folder and expects a refusal with nothing written.
''' </summary>
<Collection("Program")>
Public Class ComponentsTests

    Private Const Ranges As String = "Software\Microsoft\Windows\CurrentVersion\Internet Settings\ZoneMap\Ranges"
    Private ReadOnly stage As Stage

    Public Sub New(ByVal stage As Stage)
        Me.stage = stage
        ' xUnit builds a new instance for each test, so each test starts without the Ranges key;
        ' False keeps a missing key from throwing.
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(Ranges, False)
    End Sub

    ' Presses Button3 on a shown Form1 with WINDIR at windir in the stand-in tree; returns what the message boxes
    ' said, then whether Form2 was shown.
    Private Function Install(ByVal windir As String) As List(Of String)
        Dim shown As Boolean
        Dim stageWindir As String = Environment.GetEnvironmentVariable("WINDIR")
        ' WINDIR is process-wide, so it is swapped only around the run and then put back for the
        ' other tests.
        Environment.SetEnvironmentVariable("WINDIR", Path.Combine(stage.Root, windir))
        Dim said As List(Of String) = Stage.Run(
            Sub()
                Dim form As New Form1
                form.Show()
                form.Button3.PerformClick()
                ' Checked inside body, since Run closes every open form afterwards.
                shown = Application.OpenForms.OfType(Of Form2).Any(Function(f) f.Visible)
            End Sub)
        Environment.SetEnvironmentVariable("WINDIR", stageWindir)
        said.Add(If(shown, "Form2", ""))
        Return said
    End Function

    <Fact>
    Public Sub Button3InstallsComponentsAndShowsForm2()
        Dim system32 As String = Path.Combine(stage.Root, "c:/Windows/system32")

        Assert.Equal({"Form2"}, Install("c:/Windows"))
        Assert.Equal(Global.IFNSinstall.My.Resources.capicom, File.ReadAllBytes(Path.Combine(system32, "capicom.dll")))
        Assert.Equal(Global.IFNSinstall.My.Resources.CryptoTun, File.ReadAllBytes(Path.Combine(system32, "cryptotun.dll")))
        Assert.False(File.Exists(Path.Combine(stage.Root, "c:/createop.js")))
        For i As Integer = 1 To 4
            Dim range As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(Ranges & "\Range" & i)
            Assert.Equal(2, range.GetValue("https"))
            Assert.NotEmpty(range.GetValue(":Range"))
        Next
    End Sub

    <Fact>
    Public Sub WithoutWritableSystem32NothingIsInstalled()
        ' Stage never creates c:/NoWindows, so system32 cannot be written there.
        Assert.Equal({"Для установки некоторых компонентов необходимы права администратора. Установка не будет произведена.", ""}, Install("c:/NoWindows"))
        Assert.False(Directory.Exists(Path.Combine(stage.Root, "c:/NoWindows")))
        Assert.Null(Microsoft.Win32.Registry.CurrentUser.OpenSubKey(Ranges))
    End Sub

End Class
