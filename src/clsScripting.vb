''' <summary>
''' Reads a text file line by line, or appends text to it. Setting FileNameToOpen opens the file:
''' for reading, or for appending when OpenForWriting is True. A failure is not raised; its message
''' is kept in LastError.
''' </summary>
Public Class ClsScripting

    Private mbOpenForWriting As Boolean
    Private mbCreateIt As Boolean
    Private msFileName As String = ""
    Private msLastError As String = ""
    Private mobjReader As StreamReader
    Private mobjWriter As StreamWriter

    Public Property OpenForWriting As Boolean
        Set(ByVal Value As Boolean)
            mbOpenForWriting = Value
        End Set
        Get
            Return mbOpenForWriting
        End Get
    End Property

    ''' <summary>
    ''' Whether a missing file is created when it is opened for writing.
    ''' </summary>
    Public Sub CreateIt(bCreate As Boolean)
        mbCreateIt = bCreate
    End Sub

    Public Property FileNameToOpen As String
        Set(ByVal Value As String)
            On Error GoTo L0
            CloseStream()
            msLastError = ""
            msFileName = Value
            If mbOpenForWriting Then
                Dim fsFile As New FileStream(Value, If(mbCreateIt, FileMode.OpenOrCreate, FileMode.Open), FileAccess.Write)
                fsFile.Seek(0, SeekOrigin.End)
                mobjWriter = New StreamWriter(fsFile)
            Else
                mobjReader = New StreamReader(Value)
            End If
            Exit Property
L0:
            msLastError = Err.Description
        End Set
        Get
            Return msFileName
        End Get
    End Property

    Public ReadOnly Property LastError As String
        Get
            Return msLastError
        End Get
    End Property

    ''' <summary>
    ''' True when nothing more can be read, including when no file is open for reading.
    ''' </summary>
    Public ReadOnly Property EndOfStream As Boolean
        Get
            Return mobjReader Is Nothing OrElse mobjReader.EndOfStream
        End Get
    End Property

    Public Function ReadLine() As String
        Return mobjReader.ReadLine()
    End Function

    Public Sub WriteString(sText As String)
        On Error GoTo L0
        mobjWriter.Write(sText)
        Exit Sub
L0:
        msLastError = Err.Description
    End Sub

    Public Sub CloseStream()
        If Not mobjReader Is Nothing Then mobjReader.Close()
        If Not mobjWriter Is Nothing Then mobjWriter.Close()
        mobjReader = Nothing
        mobjWriter = Nothing
    End Sub

End Class
