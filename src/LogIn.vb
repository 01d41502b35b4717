Imports Microsoft.Win32
Imports System.IO
Imports MySql.Data.MySqlClient
Imports System.Configuration
Imports System.Net
Imports EnterpriseDT.Util
Imports EnterpriseDT.Net.Ftp
Imports System.Security.Principal
Imports System.Runtime.InteropServices

''' <summary>
''' Runs the sign-in and launch sequence for a Word add-in workspace. On load it stops if a Word
''' window is already open or if local install files are missing. It then reads service-account
''' credentials from MySQL, impersonates that account to write machine registry values, and either
''' launches straight from a command line or resets the form for manual sign-in. The login button
''' works in two stages by caption: first it validates the user and fills the project list, then it
''' copies project and config files, pings two servers and starts Word. Module-level globals carry
''' user, project and setup data between these steps. Each impersonated block runs GetServerDetails,
''' LogonUser, ImpersonateLoggedOnUser, the work, then RevertToSelf.
''' </summary>
Public Class LogIn
    ''' <summary>
    ''' Service-account credentials passed to every LogonUser call. GetServerDetails fills them from
    ''' the last row its query returns; if that query fails they keep their previous values, which
    ''' start as Nothing.
    ''' </summary>
    Dim CrestUserName As String = Nothing
    Dim CrestPassword As String = Nothing
    Dim CrestDomain As String = Nothing
    ''' <summary>
    ''' Form-level recordset reused by ValidateUserInfoFromDatabase, which opens and closes it
    ''' within each call.
    ''' </summary>
    Dim rs As New ADODB.Recordset
    Dim EnteredUserId As String = Nothing
    Dim Password As String = Nothing
    ''' <summary>
    ''' User ID read from HKLM\Software\Catalyst\Catalyst_User_Login_ID at load and used to prefill
    ''' the user box; the Start stage writes it back.
    ''' </summary>
    Dim PrevUserLoginID As String = Nothing
    Dim UserInfoStr As String = Nothing
    ''' <summary>
    ''' Scratch buffer in DownloadProjectFromServer: it first holds the short local target path,
    ''' then the relative server path.
    ''' </summary>
    Dim strTemp As String = Nothing

    ''' <summary>
    ''' Set when arguments were passed on the command line, in which case LogIn_Load hands them
    ''' straight to StartCatalyst(args) and skips the sign-in form.
    ''' </summary>
    Dim CatalystStartedWithCommandLine As Boolean = False
    Dim CmdLineStr As String
    Dim RegKey As RegistryKey
    Dim AppPath As String = Nothing
    Dim FolderCompareErrorArray() As String
    Dim TextLine As String = Nothing
    Dim UserLoginCounter As Integer = 0
    Dim LocalGlobalHistory() As String
    Dim ServerGlobalHistory() As String
    Dim UniqueDownloadableFileList As ArrayList

    ''' <summary>
    ''' Auto charset binds the Unicode or ANSI export to match the platform. phToken receives a
    ''' token handle that the caller must release with CloseHandle.
    ''' </summary>
    Private Declare Auto Function LogonUser Lib "advapi32.dll" (ByVal lpszUsername As String, ByVal lpszDomain As String, ByVal lpszPassword As String, ByVal dwLogonType As Integer, ByVal dwLogonProvider As Integer, ByRef phToken As IntPtr) As Boolean

    ''' <summary>
    ''' Logon type 2 (interactive) is what all three LogonUser calls in this form pass; type 3 is
    ''' declared beside it.
    ''' </summary>
    Const LOGON32_LOGON_INTERACTIVE As Long = 2
    Const LOGON32_LOGON_NETWORK As Long = 3

    ' Logon providers.
    Const LOGON32_PROVIDER_DEFAULT As Long = 0
    ''' <summary>
    ''' Of the provider values, only LOGON32_PROVIDER_DEFAULT (0) is passed to LogonUser in this
    ''' form.
    ''' </summary>
    Const LOGON32_PROVIDER_WINNT50 As Long = 3
    Const LOGON32_PROVIDER_WINNT40 As Long = 2
    Const LOGON32_PROVIDER_WINNT35 As Long = 1

    ' Function to impersonate a logged on user.
    Private Declare Auto Function ImpersonateLoggedOnUser Lib "advapi32.dll" (ByVal phToken As IntPtr) As Boolean

    ' Function to release the user.
    Private Declare Function RevertToSelf Lib "advapi32.dll" () As Boolean

    ' Function to release the token that LogonUser hands out.
    Private Declare Function CloseHandle Lib "kernel32" (ByVal hObject As IntPtr) As Boolean

    ''' <summary>
    ''' Escape kills Word through KillWordProc and then ends the process with End, so no FormClosing
    ''' or Closed handlers run.
    ''' </summary>
    Private Sub LogIn_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            KillWordProc()
            End
        End If
    End Sub
    ''' <summary>
    ''' Guard checks come first. The impersonated registry writes follow, then either the
    ''' command-line launch or a reset of the sign-in fields. Any exception shows its message,
    ''' closes the form and reverts impersonation.
    ''' </summary>
    Private Sub LogIn_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            'Check Whether Catalyst Is Already Running
            Dim processes() As Process = System.Diagnostics.Process.GetProcesses
            Dim Uindex As Integer = 0

            For Uindex = 0 To UBound(processes)
                If processes(Uindex).ProcessName.ToLower = "winword" Then
                    If processes(Uindex).MainWindowTitle.Contains("Microsoft Word") Then
                        MsgBox("Catalyst Version 4.0 is already Running", MsgBoxStyle.Exclamation, "Catalyst Word Automation Tool")
                        Me.Close()
                        Exit Sub
                    End If
                End If
            Next

            ' DoEvents lets the status label repaint before slow work. arrLoadEvents holds status
            ' texts read by index as the flow advances: 0 here, 1 after login, 3 after file copy,
            ' 4 to 6 during StartCatalyst.
            Application.DoEvents()
            lblLoadEvents.Text = arrLoadEvents.GetValue(0).ToString.Trim

            ' The fixed C:\Catalyst folder is required. It also becomes CatalystFolderInitialPath,
            ' the prefix of FinalCatalystFilePath built in the Start stage.
            If Not Directory.Exists("C:\Catalyst") Then
                MsgBox("Catalyst is not installed Properly (Code:Catalyst01)...Please Check Catalyst Folder", MsgBoxStyle.Information, "Catalyst Word Automation Tool")
                Me.Close()
                Exit Sub
            Else
                CatalystFolderInitialPath = "C:\Catalyst"

                AppPath = Application.StartupPath.Trim
                If AppPath.EndsWith("\") = False Then
                    AppPath = AppPath & "\"
                Else
                End If
                AllContants.ApplicationExePath = AppPath

                ' ServerFolder is appended to rather than assigned. Its configured prefix gains
                ' "Catalyst/", for example "" becomes "Catalyst/", so running this handler twice
                ' in one process would append the segment twice.
                AllContants.ServerFolder = AllContants.ServerFolder & "Catalyst"
                If AllContants.ServerFolder.EndsWith("/") = False Then
                    AllContants.ServerFolder = AllContants.ServerFolder & "/"
                Else
                End If

                If AllContants.ApplicationExePath.EndsWith("\") = False Then
                    AllContants.ApplicationExePath = AllContants.ApplicationExePath & "\"
                Else
                    AllContants.ApplicationExePath = AllContants.ApplicationExePath
                End If

                ' The support folder path is passed through GetShortPath because
                ' DownloadProjectFromServer joins paths with plain spaces on a batch command line
                ' with no quoting.
                AllContants.PhpFolderPath = AllContants.ApplicationExePath & "Support\"

                AllContants.PhpFolderPath = AllContants.GetShortPath(AllContants.PhpFolderPath)

                Dim AppPathFolderName As String = Nothing
                ' Stored in the registry as Catalyst_AppFolder_Path once impersonation succeeds.
                AppPathFolderName = "Application"
                Dim CatalystDatabasePath As String = Nothing
                CatalystDatabasePath = AllContants.ApplicationExePath & "Catalyst.mdb"
                ' Dir$ returns an empty string when the file does not exist, so a missing
                ' Catalyst.mdb next to the executable aborts startup.
                If (Dir$(CatalystDatabasePath) = "") Then
                    MsgBox("Insufficient Information to open Catalyst (Code:Catalyst02)", MsgBoxStyle.Information, "Catalyst Word Automation Tool")
                    Me.Close()
                    Exit Sub
                Else
                End If

                ' The project picker stays hidden and disabled until the first login stage
                ' succeeds.
                cmbProjects.Visible = False
                cmbProjects.Enabled = False
                lblProjects.Visible = False
                Dim UserName As WindowsIdentity = WindowsIdentity.GetCurrent()
                Dim UserID As String = UserName.Name.Replace("EXAMPLE-DOMAIN\", "")
                'Check Server Connection & Validate User

                Try
                    ' GetServerDetails shows its own message and swallows its errors. When it
                    ' fails, the credentials stay unset, LogonUser returns False, and Load skips
                    ' the registry writes, the command-line check and the field reset.
                    GetServerDetails()
                Catch ex As Exception
                    MsgBox("Server Not Connected")
                End Try

                Dim TokenHandle As New IntPtr(0)
                ' TokenHandle receives the service account's logon token only if logonSuccessfull
                ' is True.
                Dim logonSuccessfull As Boolean = LogonUser(CrestUserName, CrestDomain, CrestPassword, LOGON32_LOGON_INTERACTIVE, LOGON32_PROVIDER_DEFAULT, TokenHandle)

                If (logonSuccessfull = True) Then
                    Dim ImpersonationSuccess As Boolean = ImpersonateLoggedOnUser(TokenHandle)
                    ' The token is closed immediately after the impersonation call; all three
                    ' impersonation blocks here follow this same order.
                    CloseHandle(TokenHandle)

                    If (ImpersonationSuccess = True) Then

                        ' These HKEY_LOCAL_MACHINE writes happen while impersonating, since
                        ' writing under that hive normally needs administrative rights that the
                        ' signed-in user may lack.
                        RegKey = Registry.LocalMachine.CreateSubKey("Software\Catalyst")
                        RegKey.SetValue("Catalyst_AppExe_Path", ApplicationExePath)
                        RegKey.SetValue("Catalyst_AppFolder_Path", AppPathFolderName)
                        RegKey.SetValue("Catalyst_UsrFolder_Path", "C:\Catalyst\")
                        RegKey.Close()

                        CatalystStartedWithCommandLine = False
                        ' Command() returns the raw argument text. Callers encode spaces as
                        ' "<eql>" so the whole string arrives as one token; for example
                        ' "A<eql>ProjA<eql>R<eql>Server<eql>u1<eql>ProjA|ProjB" becomes "A ProjA R
                        ' Server u1 ProjA|ProjB", which StartCatalyst(args) splits on spaces.
                        CmdLineStr = Command().Trim
                        If Not Trim(CmdLineStr) = "" Then
                            CatalystStartedWithCommandLine = True
                            CmdLineStr = Replace(CmdLineStr, "<eql>", " ")
                            Process.Start(ApplicationExePath & "Process", "-k cmd.exe")
                            ' This path returns while impersonation is still active.
                            ' StartCatalyst(args) calls RevertToSelf inside its Word-launch
                            ' blocks, which ends it there.
                            StartCatalyst(CmdLineStr)
                            Exit Sub
                        Else
                            ' Interactive path: clear the globals and fields, keep Login disabled
                            ' until a password is typed, and place the button and link for the
                            ' one-row layout.
                            CatalystStartedWithCommandLine = False
                            lblProjects.Visible = False
                            cmbProjects.Visible = False
                            CurrentProjectName = Nothing
                            EnteredUserId = Nothing
                            Password = Nothing
                            CatalystSetupType = Nothing
                            cmbProjects.Items.Clear()
                            txtUserID.Text = ""
                            txtPassword.Text = ""
                            btnLogin.Enabled = False
                            btnLogin.Location = New Point(331, 299)
                            lnkChangePassword.Location = New Point(51, 301)

                            PrevUserLoginID = Nothing

                            RegKey = Registry.LocalMachine.CreateSubKey("Software\Catalyst")
                            ' GetValue returns Nothing when the value is absent, so on first use
                            ' the user box stays empty and focus is not moved to the password box.
                            PrevUserLoginID = RegKey.GetValue("Catalyst_User_Login_ID")
                            RegKey.Close()
                            If Not PrevUserLoginID Is Nothing Then
                                txtUserID.Text = PrevUserLoginID
                                txtPassword.Focus()
                                txtPassword.Select()
                            Else
                            End If
                            ' Impersonation ends here only on the interactive path; the
                            ' command-line path above leaves it to StartCatalyst(args).
                            RevertToSelf()

                        End If
                    Else

                    End If
                End If
            End If
        Catch ex As Exception
            ' The form is closed before RevertToSelf, so impersonation is dropped even when an
            ' error occurs midway.
            MsgBox(ex.Message, MsgBoxStyle.Information, "Catalyst Word Automation Tool")
            Me.Close()
            RevertToSelf()
        End Try
    End Sub

    ''' <summary>
    ''' The button's caption selects the stage: "&amp;Login" validates the user and lists projects,
    ''' then switches the caption to "&amp;Start", whose click copies files and launches Word.
    ''' </summary>
    Private Sub btnLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogin.Click
        If btnLogin.Text = "&Login" Then
            EnteredUserId = txtUserID.Text.Trim
            Password = txtPassword.Text.Trim
            ' DialogResult None keeps the form open after a validation message, since the Start
            ' stage sets DialogResult OK to close it.
            If EnteredUserId = "" Then
                MsgBox("Please enter User ID", MsgBoxStyle.Information, "Catalyst Word Automation Tool")
                txtUserID.Focus()
                DialogResult = Windows.Forms.DialogResult.None
                Exit Sub
            Else
                ' CatalystUserID is set before the password check; StartCatalyst() later requires
                ' it and puts it into the argument string.
                CatalystUserID = Nothing
                CatalystUserID = EnteredUserId
            End If
            If Password = "" Then
                MsgBox("Please enter Password", MsgBoxStyle.Information, "Catalyst Word Automation Tool")
                txtUserID.Focus()
                DialogResult = Windows.Forms.DialogResult.None
                Exit Sub
            Else

                Dim ValidityState As Boolean = Nothing
                ' On success this fills CatalystUserType, CatalystUserRights, CatalystSetupType
                ' and ProjectsAssignedToUser from the user's row.
                ValidityState = ValidateUserInfoFromServer(EnteredUserId, Password)

                If ValidityState = True Then
                    ' The Setup_Type read from the row is replaced with "Server", and the Start
                    ' stage branches on this value.
                    CatalystSetupType = "Server"
                Else
                    txtUserID.Text = ""
                    txtPassword.Text = ""
                    txtUserID.Focus()
                    DialogResult = Windows.Forms.DialogResult.None
                    MsgBox("Invalid User ID / Password Combination Entered.  Please Correct and Reenter. ", MsgBoxStyle.Information, "Catalyst Word Automation Tool")
                    Exit Sub
                End If
                txtUserID.ReadOnly = True
                txtPassword.ReadOnly = True
                cmbProjects.Visible = True
                cmbProjects.Enabled = True
                lblProjects.Visible = True

                Dim index As Integer = 0
                Dim AssignedProjects() As String
                ' ReDim to -1 yields an empty array before Split assigns the real one.
                ReDim Preserve AssignedProjects(-1)
                index = 0

                ' Microsoft.VisualBasic.Split always returns at least one element, with an empty
                ' string for empty input, so the Length check passes. For example "ProjA|ProjB"
                ' adds two items and leaves ProjA selected.
                AssignedProjects = Split(ProjectsAssignedToUser, "|")
                If AssignedProjects.Length > 0 Then
                    For index = 0 To UBound(AssignedProjects)
                        cmbProjects.Items.Add(AssignedProjects(index))
                        cmbProjects.SelectedIndex = 0
                    Next
                    ReDim Preserve AssignedProjects(-1)
                End If
                btnLogin.Location = New Point(331, 299)
                lnkChangePassword.Location = New Point(51, 324)
                lblProjects.Visible = True
                cmbProjects.Visible = True
                Application.DoEvents()
                lblLoadEvents.Text = arrLoadEvents.GetValue(1).ToString.Trim
                Application.DoEvents()
                ' From here on, the next click (or Enter, via AcceptButton) runs the Start stage.
                btnLogin.Text = "&Start"
                cmbProjects.Select()
            End If
        ElseIf btnLogin.Text = "&Start" Then
            ' Server setup: copy the project folder if needed, then reload credentials and
            ' impersonate for registry and file work.
            If CatalystSetupType = "Server" Then

                Try

                    Dim Path As String
                    Dim PathDownLoadFrom As String
                    Dim PathDownLoadTo As String
                    ' The project folder is copied from the configured source only when the local
                    ' destination does not yet exist, so an existing local copy is not refreshed.
                    ' Any error here, including a missing selection, is discarded.
                    Path = ConfigurationSettings.AppSettings("Folder_downloaderPath")
                    PathDownLoadFrom = Path & cmbProjects.SelectedItem.ToString.Trim()
                    PathDownLoadTo = ConfigurationSettings.AppSettings("Dest_Folder_downloaderPath") & cmbProjects.SelectedItem.ToString.Trim()

                    If Not Directory.Exists(PathDownLoadTo) Then
                        If Directory.Exists(PathDownLoadFrom) Then
                            Function_DownloadFile(PathDownLoadFrom, PathDownLoadTo)
                        End If
                    End If

                Catch ex As Exception

                End Try

                Dim TokenHandle As New IntPtr(0)

                Dim UserName As WindowsIdentity = WindowsIdentity.GetCurrent()

                Dim UserID As String = UserName.Name.Replace("EXAMPLE-DOMAIN\", "")

                ' Credentials are fetched again rather than reused from Load, so any change in the
                ' administration table takes effect.
                GetServerDetails()

                Dim logonSuccessfull As Boolean = LogonUser(CrestUserName, CrestDomain, CrestPassword, LOGON32_LOGON_INTERACTIVE, LOGON32_PROVIDER_DEFAULT, TokenHandle)

                If logonSuccessfull = True Then
                    Dim ImpersonationSuccess As Boolean = ImpersonateLoggedOnUser(TokenHandle)
                    CloseHandle(TokenHandle)
                    If ImpersonationSuccess = True Then

                        Try

                            ' Saves the user ID so the next start can prefill it in LogIn_Load.
                            RegKey = Registry.LocalMachine.CreateSubKey("Software\Catalyst")
                            RegKey.SetValue("Catalyst_User_Login_ID", txtUserID.Text)
                            RegKey.Close()


                            Dim MyRegKey As RegistryKey

                            ' Create MyRegKey in current user and store value in registry.
                            MyRegKey = Registry.CurrentUser.CreateSubKey("Software\Microsoft\Office\Word\Addins\Catalyst2007Addin")


                            Dim strLoad As String = Nothing

                            strLoad = MyRegKey.GetValue("LoadBehavior", "").ToString.Trim()
                            If (strLoad <> "3") Then
                                MyRegKey.SetValue("LoadBehavior", "3")
                            End If


                            Dim strMan As String = Nothing

                            ' If Manifest is set but lacks the suffix, it keeps the text up to and
                            ' including the first "." and appends "vsto|vstolocal". For example
                            ' "C:\Addin\Cat.dll.manifest" becomes "C:\Addin\Cat.vsto|vstolocal".
                            ' With no dot, InStr gives 0 and the value becomes only the suffix.
                            strMan = MyRegKey.GetValue("Manifest", "").ToString.Trim()

                            If strMan <> "" And Not strMan.Contains("vsto|vstolocal") Then
                                Dim strTmp As String = strMan.Substring(0, InStr(strMan, "."))
                                strTmp = strTmp + "vsto|vstolocal"
                                MyRegKey.SetValue("Manifest", strTmp)
                            End If

                            ' Close the key.
                            MyRegKey.Close()

                            ' Checks C:, D: and E: in that order for the install folder. If none
                            ' exists, strDrive stays empty and the target names below resolve
                            ' against the current directory.
                            Dim strDrive As String = ""
                            If Directory.Exists("C:\Catalyst2007") Then
                                strDrive = "C:\Catalyst2007\"
                            ElseIf Directory.Exists("D:\Catalyst2007") Then
                                strDrive = "D:\Catalyst2007\"
                            ElseIf Directory.Exists("E:\Catalyst2007") Then
                                strDrive = "E:\Catalyst2007\"
                            End If
                            Dim Path As String
                            Dim ServerPath As String
                            ' Each line of the mapping file reads "source<eql>target", and only
                            ' the first two fields are used. For example
                            ' "dot\Cat.dotm<eql>Templates\Cat.dotm" copies ServerPath +
                            ' "dot\Cat.dotm" over strDrive + "Templates\Cat.dotm".
                            ServerPath = ConfigurationSettings.AppSettings("CrestINIFolder_downloaderPath")
                            Path = ServerPath & "CatalystINIFile.txt"

                            If File.Exists(Path) Then

                                Dim tr As StreamReader = New StreamReader(Path)
                                Dim line As String = Nothing
                                Dim lineCount As Integer = 0

                                Dim arrReadbackSource() As String
                                Dim arrReadbackTarget() As String
                                ' The arrays are resized to lineCount on every line read, but
                                ' lineCount advances only on lines containing "<eql>". A trailing
                                ' invalid line, or an empty file, leaves a final slot holding
                                ' Nothing.
                                ReDim Preserve arrReadbackSource(0)
                                ReDim Preserve arrReadbackTarget(0)


                                line = tr.ReadLine()
                                While Not line Is Nothing

                                    ReDim Preserve arrReadbackSource(lineCount)
                                    ReDim Preserve arrReadbackTarget(lineCount)

                                    If Split(line, "<eql>").Length > 1 Then
                                        arrReadbackSource(lineCount) = Split(line, "<eql>")(0)
                                        arrReadbackTarget(lineCount) = Split(line, "<eql>")(1)
                                        lineCount = lineCount + 1
                                    End If
                                    line = tr.ReadLine()


                                End While
                                tr.Close()

                                ' The ReDim above makes the array non-Nothing, so this test always
                                ' passes. A Nothing slot becomes the bare ServerPath, which fails
                                ' File.Exists as a file, and is skipped.
                                If Not IsNothing(arrReadbackSource) Then


                                    For lineCount = 0 To arrReadbackSource.Length - 1
                                        If File.Exists(ServerPath & arrReadbackSource(lineCount)) = True Then
                                            File.Copy(ServerPath & arrReadbackSource(lineCount), strDrive & arrReadbackTarget(lineCount), True)
                                        End If

                                    Next



                                End If
                            End If

                            ' Impersonation ends before the folder checks and server pings, so
                            ' those run as the signed-in user.
                            RevertToSelf()

                            Application.DoEvents()
                            lblLoadEvents.Text = arrLoadEvents.GetValue(3).ToString.Trim

                            UserID = txtUserID.Text
                            ValidateFoldersAvailability()

                            Dim serverConn As Boolean
                            ' ValidateServerConnection either returns True or ends the whole
                            ' process with End after its own message.
                            serverConn = ValidateServerConnection()
                            If (serverConn = False) Then
                                MsgBox("Authentication Failed (Code:Catalyst04)", MsgBoxStyle.Exclamation, "Catalyst Word Automation Tool")
                                Me.Close()
                                Exit Sub
                            End If

                        Catch ex As Exception
                            ' Reverting here covers exceptions raised while still impersonating;
                            ' calling RevertToSelf again after it has run has no further effect.
                            RevertToSelf()
                            MsgBox(ex.Message, MsgBoxStyle.Critical, "Catalyst Word Automation Tool")
                        End Try

                    End If

                End If

            Else

                ' Non-server setup requires a per-machine file such as
                ' C:\Catalyst\CatalystApp\PC01_CatalystInfoLog.ini for host PC01. If the file is
                ' missing, the process ends immediately.
                Dim ReadBackFilePath As String = ApplicationExePath & IIf(ApplicationExePath.EndsWith("\"), "", "\") & "Application"
                Dim UserInfoINIFile As String = Nothing
                Dim UserDetailsinServer As String = Nothing
                Dim HostName As String = System.Net.Dns.GetHostName
                UserDetailsinServer = "C:\Catalyst\CatalystApp\" & HostName & "_CatalystInfoLog.ini"
                MsgBox(UserDetailsinServer)
                If Not File.Exists(UserDetailsinServer) Then
                    MsgBox("Catalyst license has expired. Please contact Contoso Administrator. - Step 1", MsgBoxStyle.Critical, "Catalyst Word Automation Tool")
                    End
                End If

                Dim streamOpen As New StreamReader(UserDetailsinServer)
                UserInfoINIFile = streamOpen.ReadToEnd
                streamOpen.Close()


            End If

            ' For project "ProjA" this yields "C:\Catalyst\ProjA\", which StartCatalyst() checks
            ' with Dir$ before launching.
            CurrentProjectName = Nothing
            CurrentProjectName = cmbProjects.SelectedItem.ToString.Trim
            FinalCatalystFilePath = Nothing
            FinalCatalystFilePath = CatalystFolderInitialPath & IIf(CatalystFolderInitialPath.EndsWith("\"), "", "\")
            FinalCatalystFilePath = FinalCatalystFilePath & CurrentProjectName & IIf(CurrentProjectName.EndsWith("\"), "", "\")

            StartCatalyst()

            ' OK closes the form if it was shown as a dialog.
            DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Server 1 is pinged first, then server 2. Any failure shows a numbered message and ends the
    ''' process with End, so this function only ever returns True.
    ''' </summary>
    Private Function ValidateServerConnection() As Boolean
        Dim bCheckServer1 As Boolean
        bCheckServer1 = checkServer1()
        If (bCheckServer1 = False) Then
            MsgBox("Unable to login to Catalyst. Consult Administrator (01)", MsgBoxStyle.Critical, "Catalyst 2.0")
            ValidateServerConnection = False
            End
        End If

        Dim bCheckServer2 As Boolean
        bCheckServer2 = checkServer2()
        If (bCheckServer2 = False) Then
            MsgBox("Unable to login to Catalyst. Consult Administrator (02)", MsgBoxStyle.Critical, "Catalyst 2.0")
            ValidateServerConnection = False
            End
        End If

        Return True
    End Function

    ''' <summary>
    ''' Sends one ICMP echo with a 25-byte ASCII payload, DontFragment set and a 120 ms timeout to
    ''' the Server1_IPAddress setting. Any status other than Success returns False. An exception,
    ''' such as a missing or invalid address setting, ends the process.
    ''' </summary>
    Private Function checkServer1() As Boolean
        Try

            Dim ping As System.Net.NetworkInformation.Ping = New System.Net.NetworkInformation.Ping
            Dim pingOptions As New System.Net.NetworkInformation.PingOptions
            pingOptions.DontFragment = True
            Dim data As String = "aaaaaaaaaaaaaaaaaaaaaaaaa"
            Dim buffer As Byte() = System.Text.Encoding.ASCII.GetBytes(data)
            Dim timeOut As Integer = 120
            Dim reply As System.Net.NetworkInformation.PingReply = ping.Send(ConfigurationSettings.AppSettings("Server1_IPAddress"), timeOut, buffer, pingOptions)
            If reply.Status = System.Net.NetworkInformation.IPStatus.Success Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            MsgBox("Server Not Available!!!")
            End
        End Try
    End Function

    ''' <summary>
    ''' Same probe as checkServer1, aimed at the Server2_IPAddress setting.
    ''' </summary>
    Private Function checkServer2() As Boolean
        Try

            Dim ping As System.Net.NetworkInformation.Ping = New System.Net.NetworkInformation.Ping
            Dim pingOptions As New System.Net.NetworkInformation.PingOptions
            pingOptions.DontFragment = True
            Dim data As String = "aaaaaaaaaaaaaaaaaaaaaaaaa"
            Dim buffer As Byte() = System.Text.Encoding.ASCII.GetBytes(data)
            Dim timeOut As Integer = 120
            Dim reply As System.Net.NetworkInformation.PingReply = ping.Send(ConfigurationSettings.AppSettings("Server2_IPAddress"), timeOut, buffer, pingOptions)
            If reply.Status = System.Net.NetworkInformation.IPStatus.Success Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            MsgBox("Server Not Available!!!")
            End
        End Try
    End Function

    Private Sub txtUserID_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUserID.Enter
        txtUserID.SelectAll()
    End Sub
    Private Sub txtPassword_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPassword.Enter
        txtPassword.SelectAll()
    End Sub
    ''' <summary>
    ''' Login is enabled and bound to Enter only while the password box has text; clearing the box
    ''' unbinds it.
    ''' </summary>
    Private Sub txtPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged
        If Not txtPassword.Text = "" Then
            btnLogin.Enabled = True
            AcceptButton = btnLogin
        Else
            btnLogin.Enabled = False
            AcceptButton = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Enter in the user box moves focus to the password box instead of submitting.
    ''' </summary>
    Private Sub txtUserID_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtUserID.KeyDown
        If e.KeyCode = Keys.Enter Then txtPassword.Focus()
    End Sub

    ''' <summary>
    ''' Builds the space-separated argument string from the globals set during login and passes it
    ''' to StartCatalyst(args).
    ''' </summary>
    Private Function StartCatalyst()
        Application.DoEvents()
        lblLoadEvents.Text = arrLoadEvents.GetValue(4).ToString.Trim
        Application.DoEvents()

        ' Dir$ on a path ending in "\" returns the first file in that folder. An empty project
        ' folder is therefore reported as not found, the same as a missing one.
        If Dir$(FinalCatalystFilePath) = "" Then
            MsgBox("Selected Project not found on local Machine", MsgBoxStyle.Critical, "Catalyst Word Automation Tool")
            Me.Close()
        Else
            AppPath = Nothing
            AppPath = Application.StartupPath
            AppPath = Trim(AppPath)
            If AppPath.EndsWith("\") = False Then
                AppPath = AppPath & "\"
            End If

            ' Resets the shared ApplicationExePath to the executable folder with exactly one
            ' trailing backslash.
            ApplicationExePath = Nothing
            ApplicationExePath = AppPath

            If ApplicationExePath.EndsWith("\") = False Then
                ApplicationExePath = ApplicationExePath & "\"
            Else
            End If

            ' Only these four values must be non-empty; CatalystUserRights and CatalystSetupType
            ' are inserted even when empty.
            If Not CatalystUserID = "" And Not CatalystUserType = "" And Not CurrentProjectName = "" And Not ProjectsAssignedToUser = "" Then
                Dim buildstr As String = Nothing
                buildstr = Nothing
                ' Field order is UserType, Project, Rights, SetupType, UserID, Projects, for
                ' example "Editor ProjA Admin Server u1 ProjA|ProjB" (6 parts). A value containing
                ' spaces splits into extra parts.
                buildstr = CatalystUserType & " " & CurrentProjectName & " " & CatalystUserRights & " " & CatalystSetupType & " " & CatalystUserID & " " & ProjectsAssignedToUser

                StartCatalyst(buildstr)

            Else
                MsgBox("Unable to Start Catalyst (Code:PE14)", MsgBoxStyle.Critical, "Catalyst Word Automation Tool")
                Me.Close()
            End If
        End If

    End Function
    ''' <summary>
    ''' Shared launch path for the command-line start in LogIn_Load and the interactive start. It
    ''' needs at least five space-separated parts, writes them to a file, sets the add-in load flag
    ''' and starts Word.
    ''' </summary>
    Public Sub StartCatalyst(ByVal args As String)
        Try
            Application.DoEvents()
            lblLoadEvents.Text = arrLoadEvents.GetValue(5).ToString.Trim
            Application.DoEvents()
            AppStartupPath = Nothing
            AppStartupPath = Application.StartupPath
            If AppStartupPath.EndsWith("\") = False Then
                AppStartupPath = AppStartupPath & "\"
            Else
            End If
            ' AppStartupPath is replaced by the VB6 compatibility GetPath result, so the trailing
            ' backslash added above is lost. The file path below adds its own "\".
            AppStartupPath = Microsoft.VisualBasic.Compatibility.VB6.Support.GetPath()
            Application.DoEvents()
            lblLoadEvents.Text = arrLoadEvents.GetValue(6).ToString.Trim
            Application.DoEvents()

            Dim str As String = Nothing
            str = Trim(args)
            If Trim(str) = "" Then
                MsgBox("Insufficient Information to run Catalyst", MsgBoxStyle.Critical, "Catalyst Word Automation Tool")
                Exit Sub
            End If
            Dim strArr() As String
            ReDim Preserve strArr(-1)
            strArr = Split(str, " ")
            ' Fewer than five parts shows the count and returns without closing the form.
            If strArr.Length < 5 Then
                MsgBox("Insufficient Information to run Catalyst," & strArr.Length, MsgBoxStyle.Critical, "Catalyst Word Automation Tool")
                Exit Sub
            End If

            ' The StreamWriter constructor overwrites any earlier CmdLineArg.ini with the full
            ' argument string, on one line.
            Dim sWriter As New StreamWriter(AppStartupPath & "\CmdLineArg.ini")
            sWriter.WriteLine(args)
            sWriter.Close()

            ' Server setup impersonates once more for the registry write. RevertToSelf runs before
            ' Word starts, so Word runs as the signed-in user.
            If CatalystSetupType = "Server" Then
                GetServerDetails()

                Dim TokenHandle As New IntPtr(0)
                Dim logonSuccessfull As Boolean = LogonUser(CrestUserName, CrestDomain, CrestPassword, LOGON32_LOGON_INTERACTIVE, LOGON32_PROVIDER_DEFAULT, TokenHandle)

                If logonSuccessfull = True Then
                    Dim ImpersonationSuccess As Boolean = ImpersonateLoggedOnUser(TokenHandle)
                    CloseHandle(TokenHandle)
                    If ImpersonationSuccess = True Then

                        Try
                            ''Add-In load unload issue
                            Dim MyRegKey As RegistryKey

                            ' Create MyRegKey in current user and store value in registry.
                            MyRegKey = Registry.CurrentUser.CreateSubKey("Software\Microsoft\Office\Word\Addins\Catalyst2007Addin")

                            ' Name: LoadBehavior 
                            ' Type: REG_DWORD
                            ' Value: 3
                            MyRegKey.SetValue("LoadBehavior", "3", RegistryValueKind.DWord)

                            ' Close the key.
                            MyRegKey.Close()


                            RevertToSelf()
                            'till here

                            Dim caller As New System.Diagnostics.Process
                            ' "/q" starts Word without its splash screen, and Word is located by
                            ' name through the usual executable search.
                            caller.StartInfo.Arguments = "/q"
                            caller.StartInfo.FileName = "Winword.exe"
                            caller.Start()
                            caller = Nothing
                        Catch ex As Exception
                            RevertToSelf()
                            MsgBox(ex.Message, MsgBoxStyle.Critical, "Catalyst Word Automation Tool")
                        End Try

                    End If
                End If
            Else
                ' Same registry write and launch without impersonation. The RevertToSelf call here
                ' also ends any impersonation left active by the command-line path in LogIn_Load.
                Try
                    ''Add-In load unload issue
                    Dim MyRegKey As RegistryKey

                    ' Create MyRegKey in current user and store value in registry.
                    MyRegKey = Registry.CurrentUser.CreateSubKey("Software\Microsoft\Office\Word\Addins\Catalyst2007Addin")

                    ' Name: LoadBehavior 
                    ' Type: REG_DWORD
                    ' Value: 3
                    MyRegKey.SetValue("LoadBehavior", "3", RegistryValueKind.DWord)

                    ' Close the key.
                    MyRegKey.Close()


                    RevertToSelf()
                    'till here
                    Dim caller As New System.Diagnostics.Process
                    caller.StartInfo.Arguments = "/q"
                    caller.StartInfo.FileName = "Winword.exe"
                    caller.Start()
                    caller = Nothing
                Catch ex As Exception
                    RevertToSelf()
                    MsgBox(ex.Message, MsgBoxStyle.Critical, "Catalyst Word Automation Tool")
                End Try

            End If

            ' The form closes after either branch, including when the launch itself failed and was
            ' only reported.
            Me.Close()

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "Catalyst Word Automation Tool")
            ' Any unexpected failure kills Word through KillWordProc and ends the process.
            AllContants.KillWordProc()
            End
        End Try
    End Sub
    ''' <summary>
    ''' Reads the dbproductionconnectionstring setting and selects the administration row for
    ''' application 'server'. Each row read overwrites the credential fields, so the last row wins.
    ''' Errors show a message and leave the fields unchanged. The connection is closed in Finally as
    ''' well.
    ''' </summary>
    Private Function GetServerDetails()
        Dim ConnectStr As String = ""
        Dim connDatabase As New MySqlConnection

        Try
            ConnectStr = ConfigurationSettings.AppSettings("dbproductionconnectionstring")
        Catch ex As Exception
        End Try
        Try
            connDatabase = New MySqlConnection(ConnectStr)
            connDatabase.Open()
            Dim cmd As New MySqlCommand("select username,password,domain from dbproduction.tbladministrationit where application='server'", connDatabase)
            Dim dr As MySqlDataReader = cmd.ExecuteReader()

            If dr.HasRows Then
                While dr.Read()
                    CrestUserName = dr("username").ToString()
                    CrestPassword = dr("password").ToString()
                    CrestDomain = dr("domain").ToString()
                End While
            End If

            connDatabase.Close()
            connDatabase.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Server not Connected")
        Finally
            connDatabase.Close()
            connDatabase.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Runs Download.bat synchronously with four space-separated arguments: support folder, log
    ''' folder, "./" plus the server path, and the local target. It then reads peditlogTemp.txt from
    ''' the log folder. The first DOWNLOAD: or CONNECTIVITY: line with a recognised status decides
    ''' the result. The log is deleted whenever it was opened.
    ''' </summary>
    Private Function DownloadProjectFromServer(ByVal TargetPath As String, ByVal ProjectName As String) As Boolean
        Application.DoEvents()

        Dim S As StreamReader
        Dim Info As String = Nothing

        Dim LogFilePath As String = Nothing

        Dim DownloadCmdString As String = Nothing
        DownloadCmdString = Nothing

        Dim batchFolder As String = Nothing
        Dim LogFolderPath As String = Nothing
        batchFolder = AllContants.PhpFolderPath
        LogFolderPath = AllContants.GetShortPath(AllContants.ApplicationExePath)
        strTemp = AllContants.GetShortPath(TargetPath)
        TargetPath = Nothing
        TargetPath = strTemp
        strTemp = Nothing

        TargetPath = TargetPath & IIf(TargetPath.EndsWith("\"), "", "\") & ProjectName
        strTemp = Nothing
        ' For ServerFolder "Catalyst/" and project "ProjA", strTemp becomes "./Catalyst/ProjA", a
        ' path relative to the server's starting directory.
        strTemp = AllContants.ServerFolder & IIf(AllContants.ServerFolder.EndsWith("/"), "", "/") & ProjectName
        strTemp = "./" & strTemp

        DownloadCmdString = batchFolder & IIf(batchFolder.EndsWith("\"), "", "\") & "Download.bat" & " " & AllContants.PhpFolderPath & " " & LogFolderPath & " " & strTemp & " " & TargetPath
        ' The third Shell argument makes this wait until the batch process exits before the log is
        ' read.
        Microsoft.VisualBasic.Shell(DownloadCmdString, AppWinStyle.NormalFocus, True)

        LogFilePath = LogFolderPath & IIf(LogFolderPath.EndsWith("\"), "", "\") & "peditlogTemp.txt"

        ' A missing log means the batch never wrote one, and this counts as failure.
        If Not File.Exists(LogFilePath) Then
            Return False
        End If

        Dim varphpout As String = Nothing
        S = New StreamReader(LogFilePath)

        varphpout = S.ReadLine
        While Not varphpout Is Nothing
            varphpout = Microsoft.VisualBasic.Trim$(varphpout)
            ' Matching is exact on the text after the prefix: the line was trimmed as a whole, but
            ' the remainder is compared as is. "DOWNLOAD:SUCCESS" returns True, while "DOWNLOAD:
            ' SUCCESS" matches neither status and reading continues.
            If InStr(varphpout, "DOWNLOAD:") > 0 Then
                Info = Nothing
                Info = varphpout.Replace("DOWNLOAD:", "")
                Info.Trim()
                If Info = "FAILURE" Then
                    S.Close()
                    If File.Exists(LogFilePath) Then
                        File.Delete(LogFilePath)
                    End If
                    Return False
                ElseIf Info = "SUCCESS" Then
                    S.Close()
                    If File.Exists(LogFilePath) Then
                        File.Delete(LogFilePath)
                    End If
                    Return True
                End If
            End If
            If InStr(varphpout, "CONNECTIVITY:") > 0 Then
                Info = Nothing
                Info = varphpout.Replace("CONNECTIVITY:", "")
                Info.Trim()
                If Info = "FAILURE(WRONG PARAMETERS)" Then
                    S.Close()
                    If File.Exists(LogFilePath) Then
                        File.Delete(LogFilePath)
                    End If
                    Return False
                ElseIf Info = "FAILURE" Then
                    S.Close()
                    If File.Exists(LogFilePath) Then
                        File.Delete(LogFilePath)
                    End If
                    Return False
                ElseIf Info = "SUCCESS" Then
                    S.Close()
                    If File.Exists(LogFilePath) Then
                        File.Delete(LogFilePath)
                    End If
                    Return True
                End If
            End If
            varphpout = S.ReadLine
        End While

        ' Reaching the end with no decisive line counts as failure.
        S.Close()
        If File.Exists(LogFilePath) Then
            File.Delete(LogFilePath)
        End If
        Return False
    End Function
    ''' <summary>
    ''' Ensures Application\CatalystSystem\CommonPerl and Application\HTML exist under the
    ''' executable folder. CreateDirectory also creates the missing parent folders, and errors are
    ''' discarded.
    ''' </summary>
    Private Sub ValidateFoldersAvailability()

        Try
            Dim strApplicationPath As String = Nothing
            strApplicationPath = Application.StartupPath
            strApplicationPath = strApplicationPath & IIf(strApplicationPath.EndsWith("\"), "", "\") & "Application\"

            If Not Directory.Exists(strApplicationPath & "CatalystSystem\CommonPerl") Then
                Directory.CreateDirectory(strApplicationPath & "CatalystSystem\CommonPerl")
            End If

            If Not Directory.Exists(strApplicationPath & "HTML") Then
                Directory.CreateDirectory(strApplicationPath & "HTML")
            End If
        Catch ex As Exception

        End Try

        Try
            If Not Directory.Exists(AllContants.FinalCatalystFilePath) Then

            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Destination comes first in the parameter list. Files are copied with overwrite and
    ''' subfolders by recursion. A failing file is skipped silently, while a directory-level error
    ''' shows its message and stops that level.
    ''' </summary>
    Public Sub CopyFolder(ByVal destinationpath As String, ByVal sourcepath As String)
        Try
            If Not System.IO.Directory.Exists(destinationpath) Then
                System.IO.Directory.CreateDirectory(destinationpath)
            End If

            For Each filename As String In System.IO.Directory.GetFiles(sourcepath)
                Try

                    Dim dest As String = System.IO.Path.Combine(destinationpath, System.IO.Path.GetFileName(filename))
                    System.IO.File.Copy(filename, dest, True)
                Catch
                End Try
            Next

            For Each folder As String In System.IO.Directory.GetDirectories(sourcepath)
                Dim dest As String = System.IO.Path.Combine(destinationpath, System.IO.Path.GetFileName(folder))
                CopyFolder(dest, folder)
            Next

        Catch ex As Exception

            MessageBox.Show(ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Source comes first. The destination's parent folder must exist. With Overwrite False,
    ''' existing destination files are kept. Every exception, including the two raised here, is
    ''' caught at the end and discarded, so callers get no error signal.
    ''' </summary>
    Public Sub CopyDirectory(ByVal SourcePath As String, ByVal DestPath As String, Optional ByVal Overwrite As Boolean = False)

        Try
            Dim SourceDir As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(SourcePath)
            Dim DestDir As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(DestPath)

            ' the source directory must exist, otherwise throw an exception
            If SourceDir.Exists Then

                ' if destination SubDir's parent SubDir does not exist throw an exception
                If Not DestDir.Parent.Exists Then
                    Throw New System.IO.DirectoryNotFoundException _
                    ("Destination directory does not exist: " & DestDir.Parent.FullName)
                End If

                If Not DestDir.Exists Then
                    DestDir.Create()
                End If

                ' copy all the files into the new destination
                For Each TempFile As System.IO.FileInfo In SourceDir.GetFiles
                    If Overwrite Then
                        TempFile.CopyTo(System.IO.Path.Combine(DestDir.FullName, TempFile.Name), True)
                    Else
                        If Not System.IO.File.Exists(System.IO.Path.Combine(DestDir.FullName, TempFile.Name)) Then
                            TempFile.CopyTo(System.IO.Path.Combine(DestDir.FullName, TempFile.Name), False)
                        End If
                    End If
                Next

                ' copy all the sub-directories by recursively calling this same routine
                For Each SourceSubDir As System.IO.DirectoryInfo In SourceDir.GetDirectories
                    CopyDirectory(SourceSubDir.FullName, System.IO.Path.Combine(DestDir.FullName, _
                        SourceSubDir.Name), Overwrite)
                Next
            Else
                Throw New System.IO.DirectoryNotFoundException _
                    ("Source directory does not exist: " & SourceDir.FullName)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Downloads one file over FTP. The local target is C:\Catalyst\ plus filename, the remote
    ''' folder is G:\ plus filename with the last segment removed, and the remote name is that last
    ''' segment. Errors are shown in a message box.
    ''' </summary>
    Private Function downloadINI(ByVal filename As String, ByVal projectName As String) As String
        Dim ftp As New FTPConnection
        Dim strFolderPath As String
        Dim strFilePath As String = ""


        strFolderPath = filename
        strFilePath = "C:\Catalyst\" & filename
        strFolderPath = "G:\" & filename

        ' The lazy group keeps everything before a final "\name.ext", where the extension is 2 or
        ' 3 lowercase letters. "G:\ProjA\cfg\set.ini" becomes "G:\ProjA\cfg", but
        ' "G:\ProjA\set.INI" is left unchanged.
        strFolderPath = System.Text.RegularExpressions.Regex.Replace(strFolderPath, "(.+?)\\[a-zA-Z0-9_ ]+\.([a-z]{2,3})", "$1")
        Try
            Dim fInfo As New FileInfo(filename)

            ftp.ServerAddress = "192.168.84.8"
            ftp.UserName = ""
            ftp.Password = ""
            ftp.ServerDirectory = strFolderPath
            ftp.Connect()

            ftp.DownloadFile(strFilePath, fInfo.Name)

            ftp.Close()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Checks the user ID and password against the local UserInfo table through clsMain's
    ''' connection and returns True if any row matches. Single quotes are doubled, so O'Brien
    ''' becomes O''Brien. It shows message boxes with the user ID and the result.
    ''' </summary>
    Private Function ValidateUserInfoFromDatabase(ByVal UserId As String, ByVal Password As String) As Boolean
        MsgBox("ValidateUserInfoFromDatabase - UserId :" & UserId)
        Application.DoEvents()
        Dim CeCatalystObject As New clsMain
        CeCatalystObject.OpenConnect()
        Dim SqlString As String = Nothing
        SqlString = Nothing
        SqlString = "SELECT * FROM UserInfo WHERE Allowed_Users='" & Replace(UserId, "'", "''") & "' and Password='" & Replace(Password, "'", "''") & "'"

        Try
            rs.Open(SqlString, cnConnection, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Catch ex As Exception
            CeCatalystObject.CloseDatabase()
            MsgBox("ValidateUserInfoFromDatabase :" & ex.Message, MsgBoxStyle.Critical, "Catalyst Word Automation Tool")
            Return False
        End Try
        If rs.EOF Then
            rs.Close()
            CeCatalystObject.CloseDatabase()
            MsgBox("ValidateUserInfoFromDatabase :False")
            Return False
        Else
            rs.Close()
            CeCatalystObject.CloseDatabase()
            MsgBox("ValidateUserInfoFromDatabase :True")
            Return True
        End If
    End Function

    ''' <summary>
    ''' Clears the user globals first, so a failed login leaves them Nothing. It then runs a
    ''' parameterised lookup on the user ID and password. Each matching row overwrites the globals,
    ''' so the last row wins, and the result is returned through the function name.
    ''' </summary>
    Private Function ValidateUserInfoFromServer(ByVal UserId As String, ByVal Password As String) As Boolean

        CatalystUserType = Nothing
        CatalystUserRights = Nothing
        CatalystSetupType = Nothing
        ProjectsAssignedToUser = Nothing
        ProjectsAssigned = Nothing


        Dim connStr As String = ""


        Dim tableUserInfo As New DataTable()
        Dim Adapter As New MySqlDataAdapter()

        connStr = ConfigurationSettings.AppSettings("dbcatalystconnectionstring")

        Dim MyConnection As MySqlConnection = Nothing
        Try

            MyConnection = New MySqlConnection(connStr)

            MyConnection.Open()


            Dim SqlStr As String
            SqlStr = "SELECT * FROM tbcatalystlive.userinfo where User_ID=@UserId and Password=@Password "

            Dim cmd1 As New MySqlCommand(SqlStr, MyConnection)
            cmd1.Parameters.AddWithValue("@UserId", UserId)
            cmd1.Parameters.AddWithValue("@Password", Password)

            Adapter.SelectCommand = cmd1

            Adapter.Fill(tableUserInfo)
            If tableUserInfo.Rows.Count > 0 Then

                For Each userInfoRow As Object In tableUserInfo.Rows

                    ' Projects feeds both ProjectsAssigned and ProjectsAssignedToUser. User_Type
                    ' goes to CatalystUserRights and PE_User to CatalystUserType.
                    ProjectsAssigned = userInfoRow("Projects")

                    ProjectsAssignedToUser = userInfoRow("Projects")
                    CatalystUserRights = userInfoRow("User_Type")
                    CatalystSetupType = userInfoRow("Setup_Type")
                    CatalystUserType = userInfoRow("PE_User")

                Next
                ValidateUserInfoFromServer = True
            Else

                ValidateUserInfoFromServer = False
            End If

            MyConnection.Dispose()
            MyConnection.Close()
        Catch ex As Exception
            ' Any connection or query error closes the connection if it was created, shows the
            ' message and returns False.
            If Not MyConnection Is Nothing Then MyConnection.Close()
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Catalyst Word Automation Tool")
            Return False

        End Try

    End Function
    ''' <summary>
    ''' Looks up the user ID alone in the local UserInfo table. On a match it sets ProjectsAssigned
    ''' to the trimmed Projects value of the first row and returns True; otherwise it sets
    ''' ProjectsAssigned to Nothing and returns False.
    ''' </summary>
    Public Function ExtractUserInfoFromDatabase(ByVal UserID As String) As Boolean
        Application.DoEvents()
        Dim rs1 As New ADODB.Recordset
        Dim CeCatalystObject As New clsMain
        CeCatalystObject.OpenConnect()
        Dim SqlString As String = Nothing
        SqlString = Nothing
        SqlString = "SELECT * FROM UserInfo WHERE Allowed_Users='" & Replace(UserID, "'", "''") & "'"
        Try
            ' The final argument 1 is ADO's adCmdText, marking the source as SQL text.
            rs1.Open(SqlString, cnConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, 1)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Catalyst Word Automation Tool")
            Return False
        End Try

        If rs1.EOF Then
            rs1.Close()
            CeCatalystObject.CloseDatabase()

            ProjectsAssigned = Nothing
            Return False
        Else
            ProjectsAssigned = Nothing

            ProjectsAssigned = rs1.Fields("Projects").Value
            ProjectsAssigned = Trim(ProjectsAssigned)

            rs1.Close()
            CeCatalystObject.CloseDatabase()
            Return True
        End If

    End Function

    Private Sub cmbProjects_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbProjects.SelectedIndexChanged
    End Sub
    ''' <summary>
    ''' Recursively copies a folder tree and overwrites existing files. A failure on one file is
    ''' skipped, a failure listing the files is ignored, and a subfolder error shows a message. The
    ''' Start stage calls it only when the destination does not exist yet.
    ''' </summary>
    Private Sub Function_DownloadFile(ByVal Source_Folder As String, ByVal Destination_Folder As String)
        ' Now Create all of the directories
        Directory.CreateDirectory(Destination_Folder)

        Dim dir As New DirectoryInfo(Source_Folder)
        Dim dirdet As New DirectoryInfo(Destination_Folder)

        Try
            'Get Files
            For Each TempFile As FileInfo In dir.GetFiles
                Try
                    TempFile.CopyTo(Path.Combine(dirdet.FullName, TempFile.Name), True)
                Catch ex As Exception

                End Try

            Next
        Catch ex As Exception

        End Try

        Try


            For Each dbr As DirectoryInfo In dir.GetDirectories
                Directory.CreateDirectory(dirdet.FullName & "\" & dbr.Name)
                Function_DownloadFile(dbr.FullName, dirdet.FullName & "\" & dbr.Name)
            Next


        Catch ex As Exception
            MsgBox("Function_DownloadFile :" & ex.Message)
        End Try


    End Sub
End Class
