''' <summary>
''' Holds process-wide state that the rest of the program reads and sets: kernel32 declarations,
''' path, server and user settings that start as Nothing, keyword constants, startup message texts,
''' and the shared Word and ADODB objects. GetShortPath turns a path into its short form through the
''' kernel32 call, and KillWordProc ends a running Word process.
''' </summary>
Module AllContants
#Region "API CALLS"

    ''' <summary>
    ''' The API value is unsigned, but it is declared as Integer here, so tick counts past 2^31
    ''' milliseconds read as negative numbers.
    ''' </summary>
    Public Declare Function GetTickCount Lib "kernel32" () As Integer

    ''' <summary>
    ''' With the ANSI alias, strings are marshalled as ANSI, and lpszShortPath is filled in place,
    ''' so callers must pass a string that is already sized.
    ''' </summary>
    Public Declare Function GetShortPathName Lib "kernel32" Alias "GetShortPathNameA" (ByVal lpszLongPath As String, ByVal lpszShortPath As String, ByVal cchBuffer As Integer) As Integer


#End Region

   
    Public AppStartupPath As String = Nothing
    Public TemplatePath As String = Nothing
    Public UserPETemplatePath As String = Nothing
    Public ApplicationFolderExist As Boolean = False
    Public ProjectFolderExist As Boolean = False
    Public PhpFolderPath As String = Nothing
    Public ApplicationExePath As String = Nothing

    Public CatalystDummyServerIP As String = Nothing
    Public CatalystDummyServerUID As String = Nothing
    Public CatalystDummyServerPass As String = Nothing

    Public FinalCatalystFilePath As String = Nothing
    Public CatalystFolderInitialPath As String = Nothing
    Public CurrentProjectName As String = Nothing

    Public CatalystServerIP As String = Nothing
    Public CatalystServerUID As String = Nothing
    Public CatalystServerPass As String = Nothing
    Public ProjectsAssignedToUser As String = Nothing
    Public CatalystSetupType As String = Nothing
    Public CatalystUserRights As String = Nothing
    Public CatalystUserType As String = Nothing
    Public ProjectsAssigned As String = Nothing
    Public CatalystUserID As String = Nothing
    Public ServerFolder As String = Nothing


    'replaced key words
    Public Const cnPatch As String = "Patch"
    Public Const cnApplication As String = "Application"
    Public Const cnSupport As String = "Support"
    Public Const cnLocal As String = "Local"


    Public arrLoadEvents() As String = New String() {"Welcome to Catalyst 4.3.0.0", "User Successfully Authenticated", "Unregistering previous project output for COM Interop...", "Preparing resources...", "Updating references...", "Performing main compilation...", "Building satellite assemblies...", "Registering project output for COM Interop...", "Loading Catalyst 4.3.0.0.", "Downloading updates from server..."}

    Public oWord As Word.ApplicationClass
    Public NewHistoryFilesArray() As String
    ''' <summary>
    ''' OpenConnect in clsMain assigns this connection and CloseDatabase closes it.
    ''' </summary>
    Public cnConnection As ADODB.Connection

    Public Function GetShortPath(ByVal longPath As String) As String
        ' Lets pending UI messages run before the blocking API call.
        System.Windows.Forms.Application.DoEvents()
        ' The long path's length plus one for the terminating null usually holds the short form.
        ' For example, an 18-character path gets a 19-character buffer.
        Dim bufflen As Integer = Len(longPath) + 1
        Dim ret As Integer
        Dim shortPath As String = New String(Chr(0), bufflen)
        ret = GetShortPathName(longPath, shortPath, bufflen)
        ' A short form longer than the buffer is not written; the API then returns the size it
        ' needs, so ask again with that much room.
        If ret > bufflen Then
            bufflen = ret
            shortPath = New String(Chr(0), bufflen)
            ret = GetShortPathName(longPath, shortPath, bufflen)
        End If
        ' ret is the number of characters written, excluding the null, so Left drops the padding.
        ' If the call fails, ret is 0 and an empty string comes back.
        Return Microsoft.VisualBasic.Left(shortPath, ret)
    End Function

    Public Function KillWordProc()
        Try
            Dim myProcessArray As System.Diagnostics.Process() = System.Diagnostics.Process.GetProcesses()
            Dim intProcess As Integer = Nothing
            Dim SearchProcess As String = Nothing
            SearchProcess = "winword"

            ' ProcessName has no ".exe", and it is compared after ToLower. Exit For stops after
            ' the first match, so only one Word process is killed.
            For intProcess = 0 To UBound(myProcessArray)
                If myProcessArray(intProcess).ProcessName.ToLower.Trim = SearchProcess Then
                    myProcessArray(intProcess).Kill()
                    Exit For
                End If
            Next
        Catch ex As Exception

        End Try
    End Function


End Module
