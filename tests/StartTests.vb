Imports Microsoft.Win32

Public Class StartTests
    ''' <summary>
    ''' ProgramFolder is the built program's output folder, four levels above the test assembly. The
    ''' command-line tests run the program from there as a separate mono process, so its files land
    ''' there.
    ''' </summary>
    Private Shared ReadOnly ProgramFolder As String = Path.GetFullPath(Path.Combine(Application.StartupPath, "..", "..", "..", "..", "src", "bin", "Debug", "net48"))
    ''' <summary>
    ''' The Word add-in's settings under the current user, which Start is expected to rewrite.
    ''' </summary>
    Private Const AddinKey As String = "Software\Microsoft\Office\Word\Addins\Catalyst2007Addin"

    ' A machine with the server's projects Alpha (one file) and Beta (none), its INI list, and the
    ' Word add-in's key as Word leaves it when it has unloaded the add-in.
    Private Shared Sub MakeStartMachine()
        ' Creates links for both C:\Catalyst and C:\Catalyst2007. The relative paths below land in
        ' the fresh current folder that MakeMachine sets.
        MakeMachine("Catalyst", "Catalyst2007")
        Directory.CreateDirectory("Server/Projects/Alpha")
        Directory.CreateDirectory("Server/Projects/Beta")
        Directory.CreateDirectory("Server/INI")
        File.WriteAllText("Server/Projects/Alpha/Alpha.txt", "Alpha")
        ' The list holds one entry with two names joined by <eql>.
        ' Start_PreparesTheProjectAndStartsWord expects Server/INI/Catalyst.ini to end up as
        ' C:/Catalyst2007/Catalyst.ini.
        File.WriteAllText("Server/INI/CatalystINIFile.txt", "Catalyst.ini<eql>Catalyst.ini" & vbLf)
        File.WriteAllText("Server/INI/Catalyst.ini", "[Catalyst]")
        Dim Addin As RegistryKey = Registry.CurrentUser.CreateSubKey(AddinKey)
        ' LoadBehavior 2 and a manifest without "|vstolocal" are the values Start is expected to
        ' change to 3 and to the manifest with "|vstolocal" appended.
        Addin.SetValue("LoadBehavior", 2, RegistryValueKind.DWord)
        Addin.SetValue("Manifest", "file:///C:/Catalyst2007/Catalyst2007Addin.vsto")
        Addin.Close()
        ' The file is removed from both folders so each test checks only what its own run writes.
        ' File.Delete does nothing when the file is absent.
        File.Delete(Path.Combine(Application.StartupPath, "CmdLineArg.ini"))
        File.Delete(Path.Combine(ProgramFolder, "CmdLineArg.ini"))
    End Sub

    ' The arguments of the one Word stand-in that runs, which is then ended.
    Private Shared Function EndWord() As String
        Dim Word As Diagnostics.Process = Assert.Single(Diagnostics.Process.GetProcessesByName("Winword"))
        ' /proc/<id>/cmdline separates the arguments with NUL characters. Replacing them with
        ' spaces and trimming gives a plain command line, such as one ending "Winword.exe /q".
        Dim Arguments As String = File.ReadAllText("/proc/" & Word.Id & "/cmdline").Replace(vbNullChar, " ").Trim
        Word.Kill()
        ' Waiting for exit ensures the next test's search by name no longer finds this process.
        Word.WaitForExit()
        Return Arguments
    End Function

    Private Shared Function StartProgram(ByVal Arguments As String) As Diagnostics.Process
        ' The path is quoted so a folder with spaces still reaches mono as one argument. The
        ' remaining arguments follow unchanged.
        Return Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("mono", """" & Path.Combine(ProgramFolder, "Catalyst2007LogIn.exe") & """ " & Arguments) With {.UseShellExecute = False})
    End Function

    Private Shared Function XDoTool(ByVal Arguments As String) As String
        Dim Tool As Diagnostics.Process = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("xdotool", Arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Output is read to the end before waiting, so a full pipe cannot stall xdotool. The wait
        ' is capped at 30 seconds.
        Dim Output As String = Tool.StandardOutput.ReadToEnd
        Assert.True(Tool.WaitForExit(30000))
        Return Output.Trim
    End Function

    ' The shown X window named Name, waited for. The X requests of this process go out first, so
    ' that no window of a form it has closed is left to be found.
    Private Shared Function ShownWindow(ByVal Name As String) As String
        ' DoEvents sends this process's pending window requests, so a form it has just closed no
        ' longer shows.
        Application.DoEvents()
        ' --sync waits until a match exists, and the anchors require the whole title. xdotool
        ' prints one window ID per line, so Single demands exactly one window.
        Return Assert.Single(XDoTool("search --sync --onlyvisible --name '^" & Name & "$'").Split(ChrW(10)))
    End Function

    ''' <summary>
    ''' Logs in, picks Project and presses the button again, which by then reads &amp;Start. The
    ''' form must have disposed itself. Returns any message boxes shown.
    ''' </summary>
    Private Shared Function StartedAfterLogin(ByVal Project As String) As List(Of String)
        Using Form As LogIn = ShownLogIn()
            Assert.Empty(LogInWith(Form, UserId, UserPassword))
            CType(Form.Controls("cmbProjects"), ComboBox).SelectedItem = Project
            Dim Shown As List(Of String) = Answered(AddressOf CType(Form.Controls("btnLogin"), Button).PerformClick)
            Assert.True(Form.IsDisposed)
            Return Shown
        End Using
    End Function

    <Fact>
    Public Sub Start_PreparesTheProjectAndStartsWord()
        MakeStartMachine()
        Assert.Empty(StartedAfterLogin("Alpha"))
        ' The project's file was copied from Server/Projects/Alpha into the user folder under
        ' C:/Catalyst.
        Assert.Equal("Alpha", File.ReadAllText("C:/Catalyst/Alpha/Alpha.txt"))
        Assert.Equal(UserId, Registry.LocalMachine.OpenSubKey("Software\Catalyst").GetValue("Catalyst_User_Login_ID"))
        Dim Addin As RegistryKey = Registry.CurrentUser.OpenSubKey(AddinKey)
        Assert.Equal(3, Addin.GetValue("LoadBehavior"))
        Assert.Equal("file:///C:/Catalyst2007/Catalyst2007Addin.vsto|vstolocal", Addin.GetValue("Manifest"))
        Assert.Equal("[Catalyst]", File.ReadAllText("C:/Catalyst2007/Catalyst.ini"))
        Assert.True(Directory.Exists(Path.Combine(Application.StartupPath, "Application", "CatalystSystem", "CommonPerl")))
        Assert.True(Directory.Exists(Path.Combine(Application.StartupPath, "Application", "HTML")))
        ' The arguments are written to CmdLineArg.ini as words separated by spaces, the project
        ' list staying one word.
        Assert.Equal("PE Alpha Admin Server " & UserId & " Alpha|Beta", File.ReadAllText(Path.Combine(Application.StartupPath, "CmdLineArg.ini")).Trim)
        ' Word is expected to be started with the /q switch.
        Assert.EndsWith("Winword.exe /q", EndWord())
    End Sub

    <Fact>
    Public Sub Start_OfAProjectWithNoFile_SaysItIsNotFound()
        MakeStartMachine()
        ' Beta has no file on the server, so the one message is expected and no Word is started.
        Assert.Equal("Selected Project not found on local Machine", Assert.Single(StartedAfterLogin("Beta")))
        Assert.Empty(Diagnostics.Process.GetProcessesByName("Winword"))
    End Sub

    <Fact>
    Public Sub CommandLine_WritesTheArgumentsEndsCmdAndStartsWord()
        MakeStartMachine()
        AddServerRows()
        File.Copy(Path.Combine(ProgramFolder, "Word", "Winword.exe"), "cmd.exe")
        Dim Cmd As Diagnostics.Process = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo(Path.GetFullPath("cmd.exe")) With {.UseShellExecute = False})
        ' All six words arrive as one argument joined by <eql>.
        Dim Program As Diagnostics.Process = StartProgram("PE<eql>Alpha<eql>Admin<eql>Local<eql>" & UserId & "<eql>Alpha|Beta")
        Assert.True(Program.WaitForExit(60000))
        ' This run is its own process, so CmdLineArg.ini is written to ProgramFolder rather than
        ' beside the tests.
        Assert.Equal("PE Alpha Admin Local " & UserId & " Alpha|Beta", File.ReadAllText(Path.Combine(ProgramFolder, "CmdLineArg.ini")).Trim)
        Assert.True(Cmd.WaitForExit(5000))
        Assert.EndsWith("Winword.exe /q", EndWord())
    End Sub

    <Fact>
    Public Sub CommandLine_WithFewerThanFiveWords_SaysSoAndStartsNothing()
        MakeStartMachine()
        AddServerRows()
        ' Only two words are passed, fewer than the five the test name requires.
        Dim Program As Diagnostics.Process = StartProgram("PE<eql>Alpha")
        Try
            ' The message box belongs to another process, so Answered cannot reach it. xdotool
            ' presses Return on it instead.
            XDoTool("key --window " & ShownWindow("Catalyst Word Automation Tool") & " Return")
            ' After the message, the login window is expected to open instead of Word.
            ShownWindow("LogIn")
            Assert.False(Program.HasExited)
            Assert.False(File.Exists(Path.Combine(ProgramFolder, "CmdLineArg.ini")))
            Assert.Empty(Diagnostics.Process.GetProcessesByName("Winword"))
        Finally
            ' The program is still expected to be running here, so it is ended in the Finally
            ' block to keep it from outliving the test.
            If Not Program.HasExited Then Program.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub Escape_EndsWordAndTheProgram()
        MakeStartMachine()
        AddServerRows()
        Dim Word As Diagnostics.Process = Diagnostics.Process.Start("Winword.exe")
        ' With no arguments, the program shows its login window, where Escape is expected to end
        ' both processes within the limits below.
        Dim Program As Diagnostics.Process = StartProgram("")
        Try
            XDoTool("key --window " & ShownWindow("LogIn") & " Escape")
            Assert.True(Program.WaitForExit(30000))
            Assert.True(Word.WaitForExit(5000))
        Finally
            If Not Program.HasExited Then Program.Kill()
            If Not Word.HasExited Then Word.Kill()
        End Try
    End Sub
End Class
