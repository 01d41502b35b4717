' Stand-in for ADODB (Microsoft ActiveX Data Objects) with the Jet OLE DB provider, which is COM
' and not to be had here. It holds only the members the program calls and runs the given SQL,
' unchanged, on the SQLite file named by "Data source" in the connection string, through
' Mono.Data.Sqlite.
Imports Mono.Data.Sqlite

Namespace Global.ADODB

    Public Enum CursorTypeEnum
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    Public Enum LockTypeEnum
        adLockOptimistic = 3
    End Enum

    Public Class Connection
        Friend Database As SqliteConnection

        Public Sub Open(ByVal ConnectionString As String)
            Dim DataSource As String = Nothing
            For Each Part As String In ConnectionString.Split(";"c)
                Dim Pair() As String = Part.Split(New Char() {"="c}, 2)
                If Pair.Length = 2 AndAlso Pair(0).Trim.Equals("Data source", StringComparison.OrdinalIgnoreCase) Then
                    DataSource = Pair(1).Trim.Trim("'"c).Replace("\"c, IO.Path.DirectorySeparatorChar)
                End If
            Next
            If DataSource Is Nothing OrElse Not IO.File.Exists(DataSource) Then
                Throw New IO.FileNotFoundException("Could not find file '" & DataSource & "'.")
            End If
            Database = New SqliteConnection("Data Source=" & DataSource)
            Database.Open()
        End Sub

        Public Sub Close()
            Database.Close()
        End Sub
    End Class

    Public Class ConnectionClass
        Inherits Connection
    End Class

    Public Class Field
        Public ReadOnly Value As Object

        Friend Sub New(ByVal Value As Object)
            Me.Value = Value
        End Sub
    End Class

    Public Class Recordset
        Private Rows As New DataTable
        Private Position As Integer

        ''' <summary>
        ''' The cursor type, lock type and options are ignored in this stub, and every row is read
        ''' into memory at once, unlike ADODB, which uses them to choose how the recordset's cursor
        ''' moves and locks.
        ''' </summary>
        Public Sub Open(ByVal Source As Object, ByVal ActiveConnection As Object, ByVal CursorType As CursorTypeEnum, ByVal LockType As LockTypeEnum, Optional ByVal Options As Integer = -1)
            Rows = New DataTable
            Using Command As New SqliteCommand(CStr(Source), CType(ActiveConnection, Connection).Database)
                Using Reader As SqliteDataReader = Command.ExecuteReader()
                    Rows.Load(Reader)
                End Using
            End Using
            Position = 0
        End Sub

        Public ReadOnly Property EOF() As Boolean
            Get
                Return Position >= Rows.Rows.Count
            End Get
        End Property

        Public ReadOnly Property Fields(ByVal Name As String) As Field
            Get
                Return New Field(Rows.Rows(Position)(Name))
            End Get
        End Property

        Public Sub Close()
            Rows = New DataTable
        End Sub
    End Class
End Namespace
