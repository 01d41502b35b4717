Imports Mono.Data.Sqlite

''' <summary>
''' Runs the login form's database and folder-copy helpers directly, without showing the form.
''' </summary>
Public Class FileTests
    ' A new folder holding a.txt with Text in it and Sub/b.txt.
    Private Shared Function NewTree(ByVal Text As String) As String
        ' NewFolder gives a new, uniquely named temporary folder, so trees from earlier runs never
        ' mix in.
        Dim Source As String = NewFolder()
        Directory.CreateDirectory(Path.Combine(Source, "Sub"))
        File.WriteAllText(Path.Combine(Source, "a.txt"), Text)
        File.WriteAllText(Path.Combine(Source, "Sub", "b.txt"), "b")
        Return Source
    End Function

    <Fact>
    Public Sub ExtractUserInfoFromDatabase_ReadsProjectsOfAKnownUserOnly()
        ' Catalyst.mdb beside the test assembly is opened here as a SQLite file, and its rows are
        ' rewritten before the form is made.
        Dim Database As String = Path.Combine(Application.StartupPath, "Catalyst.mdb")
        Using Connection As New SqliteConnection("Data Source=" & Database)
            Connection.Open()
            ' The DELETE runs first, so the single row (user, password, projects joined by '|') is
            ' all that UserInfo holds.
            Using Command As New SqliteCommand("DELETE FROM UserInfo; INSERT INTO UserInfo VALUES ('jdoe', 'secret', 'Alpha|Beta')", Connection)
                Command.ExecuteNonQuery()
            End Using
        End Using
        Using Form As New LogIn
            Assert.True(Form.ExtractUserInfoFromDatabase("jdoe"))
            ' ProjectsAssigned is shared state that the call sets, not a return value.
            Assert.Equal("Alpha|Beta", ProjectsAssigned)
            Assert.False(Form.ExtractUserInfoFromDatabase("nobody"))
            ' After a known user set it to Alpha|Beta, this expects an unknown user to reset it to
            ' Nothing, not leave the old list.
            Assert.Null(ProjectsAssigned)
        End Using
    End Sub

    <Fact>
    Public Sub CopyFolder_CopiesTheWholeTree()
        Dim Source As String = NewTree("a")
        ' Destination does not exist yet, so CopyFolder must create it. Note that CopyFolder takes
        ' the destination first, while CopyDirectory takes the source first.
        Dim Destination As String = Path.Combine(NewFolder(), "Copy")
        Using Form As New LogIn
            Form.CopyFolder(Destination, Source)
        End Using
        Assert.Equal("a", File.ReadAllText(Path.Combine(Destination, "a.txt")))
        Assert.Equal("b", File.ReadAllText(Path.Combine(Destination, "Sub", "b.txt")))
    End Sub

    <Fact>
    Public Sub CopyDirectory_WithoutOverwrite_KeepsAFileAlreadyThere()
        Dim Source As String = NewTree("new")
        Dim Destination As String = NewFolder()
        ' a.txt already exists with other text. With overwrite False it must survive, while
        ' Sub/b.txt, which was not there, is still copied.
        File.WriteAllText(Path.Combine(Destination, "a.txt"), "old")
        Using Form As New LogIn
            Form.CopyDirectory(Source, Destination, False)
        End Using
        Assert.Equal("old", File.ReadAllText(Path.Combine(Destination, "a.txt")))
        Assert.Equal("b", File.ReadAllText(Path.Combine(Destination, "Sub", "b.txt")))
    End Sub
End Class
