Imports System.Configuration
Imports MySql.Data.MySqlClient

' What the tests set up as a user's machine would have it: a working folder that stands in for
' drive C:, the server's rows, and someone to answer the program's message boxes.
Friend Module Machine
    Public Const UserId As String = "testuser"
    Public Const UserPassword As String = "secret"

    Public Function NewFolder() As String
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "catalyst-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Folder)
        Return Folder
    End Function

    ' A new working folder holding, for each name, a folder C:/Name and a link named C:\Name to it.
    Public Sub MakeMachine(ByVal ParamArray Folders() As String)
        Dim Root As String = NewFolder()
        For Each Name As String In Folders
            Directory.CreateDirectory(Path.Combine(Root, "C:", Name))
            Dim Link As New Mono.Unix.UnixSymbolicLinkInfo(Path.Combine(Root, "C:\" & Name))
            Link.CreateSymbolicLinkTo("C:/" & Name)
        Next
        Environment.CurrentDirectory = Root
    End Sub

    ' The service account and the test user, with two projects, on the MariaDB server.
    Public Sub AddServerRows()
        Using Connection As New MySqlConnection(ConfigurationManager.AppSettings("dbcatalystconnectionstring"))
            Connection.Open()
            Dim Command As New MySqlCommand("DELETE FROM dbproduction.tbladministrationit WHERE username = @Service; " &
                "INSERT INTO dbproduction.tbladministrationit VALUES (@Service, 'servicepass', 'EXAMPLE-DOMAIN', 'server'); " &
                "DELETE FROM tbcatalystlive.userinfo WHERE User_ID = @User; " &
                "INSERT INTO tbcatalystlive.userinfo VALUES (@User, @Password, 'Alpha|Beta', 'Admin', 'Local', 'PE')", Connection)
            Command.Parameters.AddWithValue("@Service", "catalyst-test-service")
            Command.Parameters.AddWithValue("@User", UserId)
            Command.Parameters.AddWithValue("@Password", UserPassword)
            Command.ExecuteNonQuery()
        End Using
    End Sub

    ' Runs Action on this thread, closing each message box it shows as a user pressing OK would;
    ' returns their texts.
    Public Function Answered(ByVal Action As Action) As List(Of String)
        Dim Shown As New List(Of String)
        Dim Closer As New Timer With {.Interval = 100}
        AddHandler Closer.Tick, Sub()
                                    For Each Box As Form In Application.OpenForms.Cast(Of Form).ToList
                                        If Box.GetType.Name = "MessageBoxForm" Then
                                            Shown.Add(CStr(Box.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Box)))
                                            Box.Close()
                                        End If
                                    Next
                                End Sub
        Closer.Start()
        Try
            Action()
        Finally
            Closer.Dispose()
        End Try
        Return Shown
    End Function

    ' Types User and Password into the login screen and presses its button; returns the message
    ' boxes shown.
    Public Function LogInWith(ByVal Form As LogIn, ByVal User As String, ByVal Password As String) As List(Of String)
        Form.Controls("txtUserID").Text = User
        Form.Controls("txtPassword").Text = Password
        Return Answered(AddressOf CType(Form.Controls("btnLogin"), Button).PerformClick)
    End Function

    ' A LogIn form shown with the server's rows, as a user starts it.
    Public Function ShownLogIn() As LogIn
        AddServerRows()
        Dim Form As New LogIn
        Assert.Empty(Answered(AddressOf Form.Show))
        Return Form
    End Function
End Module
