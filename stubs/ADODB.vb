' STAND-IN for Microsoft ActiveX Data Objects (the COM libraries ADODB and ADOR), which do not
' exist on this machine and are not served by NuGet. Only the members ElriDor and its example
' call are here. The work is handed on to MariaDB through MySqlConnector; the rows of a
' recordset are held in memory in a DataTable, and a DataView gives Filter and Find.
Imports MySqlConnector

Namespace ADODB

    Public Enum CursorTypeEnum
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    Public Enum LockTypeEnum
        adLockReadOnly = 1
        adLockBatchOptimistic = 4
    End Enum

    Public Enum CommandTypeEnum
        adCmdText = 1
        adCmdTable = 2
        adCmdStoredProc = 4
    End Enum

    Public Class Connection
        Friend MySql As MySqlConnection

        ''' <summary>
        ''' The connection string is in MySqlConnector's syntax, e.g.
        ''' "Server=127.0.0.1;Port=3306;Database=BrisaLin;User ID=AppUser".
        ''' </summary>
        Public Sub Open(ConnectionString As String)
            MySql = New MySqlConnection(ConnectionString)
            MySql.Open()
        End Sub

        ''' <summary>
        ''' Runs the SQL text, or CALLs the procedure named by sql with the values as its
        ''' parameters, and returns every row of the first result.
        ''' </summary>
        Friend Function Query(sql As String, bProcedure As Boolean, Optional values As Object() = Nothing) As DataTable
            Dim names As New List(Of String)
            Using cmd As New MySqlCommand("", MySql)
                If values IsNot Nothing Then
                    For i As Integer = 0 To values.Length - 1
                        names.Add("@p" & i)
                        cmd.Parameters.AddWithValue("@p" & i, values(i))
                    Next
                End If
                cmd.CommandText = If(bProcedure, "CALL " & sql & "(" & String.Join(",", names) & ")", sql)
                Dim table As New DataTable
                Using adapter As New MySqlDataAdapter(cmd)
                    adapter.Fill(table)
                End Using
                Return table
            End Using
        End Function
    End Class

    Public Class Command
        Public ActiveConnection As Connection
        Public CommandText As String = ""
        Public CommandType As CommandTypeEnum

        ''' <summary>
        ''' A stored procedure (adCmdStoredProc, or no CommandType and a CommandText that is one
        ''' name) is called with the values of Parameters; anything else runs as SQL text.
        ''' </summary>
        Public Function Execute(Optional ByRef RecordsAffected As Object = Nothing, Optional ByRef Parameters As Object = Nothing) As Recordset
            Dim bProcedure As Boolean = CommandType = CommandTypeEnum.adCmdStoredProc OrElse
                (CommandType = 0 AndAlso Not CommandText.Trim.Contains(" "))
            Dim rs As New Recordset
            rs.Load(ActiveConnection.Query(CommandText, bProcedure, Parameters), ActiveConnection)
            Return rs
        End Function
    End Class

    Public Class Recordset
        Inherits ADOR.Recordset
    End Class

    Public Class Field
        Private ReadOnly mRs As ADOR.Recordset
        Private ReadOnly mColumn As DataColumn

        Friend Sub New(rs As ADOR.Recordset, column As DataColumn, index As Object)
            If column Is Nothing Then Throw New ArgumentException("The recordset has no field " & index & ".")
            mRs = rs
            mColumn = column
        End Sub

        ''' <summary>
        ''' The value in the current row; NULL is DBNull. Raises an error at BOF or EOF.
        ''' </summary>
        Public ReadOnly Property Value As Object
            Get
                Return mRs.CurrentRow(mColumn.Ordinal)
            End Get
        End Property

        ''' <summary>
        ''' Provider properties such as "Optimize". They are hints only: the rows are in memory.
        ''' </summary>
        Public ReadOnly Property Properties(name As String) As [Property]
            Get
                Return New [Property]
            End Get
        End Property
    End Class

    Public Class [Property]
        Public Value As Object
    End Class

End Namespace

Namespace ADOR

    Public Enum CursorTypeEnum
        adOpenDynamic = 2
    End Enum

    Public Enum LockTypeEnum
        adLockReadOnly = 1
    End Enum

    ''' <summary>
    ''' Rows held in memory; ADODB.Recordset is the same class.
    ''' </summary>
    Public Class Recordset
        Private mView As DataView
        Private miPos As Integer
        Private miState As Integer
        Public ActiveConnection As ADODB.Connection

        ''' <summary>
        ''' Options adCmdTable (2) opens a whole table and adCmdStoredProc (4) calls a procedure;
        ''' anything else runs Source as SQL text.
        ''' </summary>
        Public Sub Open(Source As String, ActiveConnection As ADODB.Connection, Optional CursorType As Integer = -1, Optional LockType As Integer = -1, Optional Options As Integer = -1)
            Dim sql As String = If(Options = ADODB.CommandTypeEnum.adCmdTable, "SELECT * FROM " & Source, Source)
            Load(ActiveConnection.Query(sql, Options = ADODB.CommandTypeEnum.adCmdStoredProc), ActiveConnection)
        End Sub

        Friend Sub Load(table As DataTable, connection As ADODB.Connection)
            mView = New DataView(table)
            ActiveConnection = connection
            miPos = 0
            miState = 1
        End Sub

        Friend ReadOnly Property CurrentRow As DataRowView
            Get
                Return mView(miPos)
            End Get
        End Property

        ''' <summary>1 when open, 0 when closed.</summary>
        Public ReadOnly Property State As Integer
            Get
                Return miState
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return miPos >= mView.Count
            End Get
        End Property

        Public ReadOnly Property BOF As Boolean
            Get
                Return miPos < 0 OrElse mView.Count = 0
            End Get
        End Property

        Public Sub MoveFirst()
            miPos = 0
        End Sub

        Public Sub MoveNext()
            miPos += 1
        End Sub

        Public Sub MoveLast()
            miPos = mView.Count - 1
        End Sub

        ''' <summary>
        ''' Moves to the first row, from the current one on, that meets the criteria, such as
        ''' "Description='Column Sizing'"; to EOF when none does.
        ''' </summary>
        Public Sub Find(Criteria As String)
            Dim matches As New HashSet(Of DataRow)(mView.Table.Select(Criteria))
            While miPos < mView.Count AndAlso Not matches.Contains(mView(miPos).Row)
                miPos += 1
            End While
        End Sub

        ''' <summary>
        ''' Shows only the rows that meet the criteria, such as "CalculationId=2", and moves to the
        ''' first of them. An empty string shows every row.
        ''' </summary>
        Public Property Filter As String
            Get
                Return mView.RowFilter
            End Get
            Set(value As String)
                mView.RowFilter = value
                miPos = 0
            End Set
        End Property

        ''' <summary>
        ''' A field by name, in any case, or by index.
        ''' </summary>
        Public ReadOnly Property Fields(Index As Object) As ADODB.Field
            Get
                Return New ADODB.Field(Me, mView.Table.Columns(Index), Index)
            End Get
        End Property

        Public Sub Close()
            miState = 0
            mView = Nothing
        End Sub
    End Class

End Namespace
