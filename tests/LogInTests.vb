Imports Microsoft.Win32

Public Class LogInTests
    <Fact>
    Public Sub Load_ShowsTheWelcomeRecordsThePathsAndFillsTheLastUser()
        ' Seeds the last login ID in the machine-wide key, so Load has a name to put into
        ' txtUserID.
        Registry.LocalMachine.CreateSubKey("Software\Catalyst").SetValue("Catalyst_User_Login_ID", "lastuser")
        ' Creates the C:\Catalyst link in a fresh current folder. Without it, Load fails, as the
        ' next test shows.
        MakeMachine("Catalyst")
        Using Form As LogIn = ShownLogIn()
            Assert.Equal("Welcome to Catalyst 4.3.0.0", Form.Controls("lblLoadEvents").Text)
            Dim Key As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Catalyst")
            ' Load records the program's folder with a trailing backslash, the application folder
            ' as the bare name Application, and the user folder as C:\Catalyst\.
            Assert.Equal(Application.StartupPath & "\", Key.GetValue("Catalyst_AppExe_Path"))
            Assert.Equal("Application", Key.GetValue("Catalyst_AppFolder_Path"))
            Assert.Equal("C:\Catalyst\", Key.GetValue("Catalyst_UsrFolder_Path"))
            Assert.Equal("lastuser", Form.Controls("txtUserID").Text)
            ' Login starts disabled and is enabled only once a password is typed.
            Assert.False(Form.Controls("btnLogin").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub Load_WithoutTheCatalystFolder_SaysCatalyst01AndCloses()
        MakeMachine()
        Using Form As New LogIn
            ' Show runs inside Answered, so the message box Load raises is closed and its text
            ' kept. Assert.Single requires exactly one box.
            Dim Shown As List(Of String) = Answered(AddressOf Form.Show)
            Assert.Contains("(Code:Catalyst01)", Assert.Single(Shown))
            ' The form is no longer visible, meaning Load closed it after the message.
            Assert.False(Form.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub Login_WithTheRightPair_ListsTheProjectsAndTurnsIntoStart()
        MakeMachine("Catalyst")
        Using Form As LogIn = ShownLogIn()
            ' ShownLogIn has written the server rows, so this pair matches a user whose projects
            ' Alpha|Beta must appear as two combo items, split on '|'.
            Assert.Empty(LogInWith(Form, UserId, UserPassword))
            Assert.Equal(New Object() {"Alpha", "Beta"}, CType(Form.Controls("cmbProjects"), ComboBox).Items.Cast(Of Object).ToArray)
            Assert.Equal("User Successfully Authenticated", Form.Controls("lblLoadEvents").Text)
            ' The same button now reads &Start, and pressing it again starts the chosen project.
            Assert.Equal("&Start", Form.Controls("btnLogin").Text)
        End Using
    End Sub

    <Fact>
    Public Sub Login_WithAWrongPair_ClearsBothBoxesAndKeepsLogin()
        MakeMachine("Catalyst")
        Using Form As LogIn = ShownLogIn()
            ' A wrong password gives one box and empties both boxes, so the user retypes both.
            Dim Shown As List(Of String) = LogInWith(Form, UserId, "wrong")
            Assert.StartsWith("Invalid User ID / Password Combination Entered.", Assert.Single(Shown))
            Assert.Equal("", Form.Controls("txtUserID").Text)
            Assert.Equal("", Form.Controls("txtPassword").Text)
            Assert.Equal("&Login", Form.Controls("btnLogin").Text)
        End Using
    End Sub

    <Fact>
    Public Sub Login_WithABlankPassword_AsksForItAndKeepsLogin()
        MakeMachine("Catalyst")
        Using Form As LogIn = ShownLogIn()
            ' A password of only spaces counts as blank: it gives exactly this one message and no
            ' login attempt that changes the button.
            Assert.Equal("Please enter Password", Assert.Single(LogInWith(Form, UserId, "   ")))
            Assert.Equal("&Login", Form.Controls("btnLogin").Text)
        End Using
    End Sub

    <Fact>
    Public Sub TypingAPassword_EnablesLoginAsTheEnterButton_AndClearingItDisablesLogin()
        MakeMachine("Catalyst")
        Using Form As LogIn = ShownLogIn()
            Dim Login As Control = Form.Controls("btnLogin")
            ' Setting Text raises TextChanged just as typing would, so the form's handlers run
            ' here.
            Form.Controls("txtPassword").Text = "x"
            Assert.True(Login.Enabled)
            Assert.Same(Login, Form.AcceptButton)
            Form.Controls("txtPassword").Text = ""
            Assert.False(Login.Enabled)
            ' Clearing the password also removes the accept button, so Enter no longer presses
            ' Login.
            Assert.Null(Form.AcceptButton)
        End Using
    End Sub
End Class
