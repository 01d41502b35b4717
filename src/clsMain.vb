''' <summary>
''' Opens the shared cnConnection to the password-protected Catalyst.mdb in the startup folder
''' through Jet OLE DB, and closes it again. OpenConnect must run before CloseDatabase.
''' </summary>
Public Class clsMain
    Public Function OpenConnect() As ADODB.Connection
        System.Windows.Forms.Application.DoEvents()

        Dim myMDBPath As String = Nothing
        myMDBPath = Application.StartupPath
        myMDBPath = Trim(myMDBPath)
        ' Makes sure one backslash separates the folder from the file name.
        If Not myMDBPath.EndsWith("\") Then
            myMDBPath = myMDBPath & "\"
        End If
        Dim myMDBFile As String = Nothing
        myMDBFile = myMDBPath & "Catalyst.mdb"

        cnConnection = New ADODB.ConnectionClass

        Try
            cnConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0; Data source ='" & myMDBFile & "'; Jet OLEDB:database password=DB_PASSWORD_PLACEHOLDER")
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Catalyst Word Automation Tool")
        End Try

    End Function

    Public Function CloseDatabase()
        cnConnection.Close()
    End Function
End Class
