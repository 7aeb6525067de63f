Imports System.Runtime.InteropServices
Imports MySqlConnector

''' <summary>
''' What the tests share: ClsGlobal made as a calling program makes it, the private database that
''' stubs/with-mariadb.sh starts (ELRIDOR_DB_*), scratch folders, and closing modal windows.
''' </summary>
Module TestSupport

    ''' <summary>
    ''' Points the user's settings at the private database, creates ClsGlobal by its ProgId and
    ''' opens its connection from its Settings.
    ''' </summary>
    Function NewGlobal() As ClsGlobal
        Dim oSettings As New ClsSettings
        oSettings.Load()
        oSettings.Server = Environ("ELRIDOR_DB_SERVER")
        oSettings.Port = Environ("ELRIDOR_DB_PORT")
        oSettings.Database = Environ("ELRIDOR_DB_DATABASE")
        oSettings.UserID = Environ("ELRIDOR_DB_USERID")
        oSettings.Locality = "NZ"
        oSettings.Save()
        Dim oGlobal As ClsGlobal = CreateObject("ClsGlobal_NET.ClsGlobal")
        With oGlobal.Settings
            oGlobal.ADOGlobalConn.Open("Server=" & .Server & ";Port=" & .Port & ";Database=" & .Database & ";User ID=" & .UserID)
        End With
        Return oGlobal
    End Function

    ''' <summary>
    ''' Empties every table, then adds the locales NZ (ha, kg) and UK (acre, stone).
    ''' </summary>
    Sub ResetDatabase()
        For Each sTable In {"HELPTEXT", "Settings", "[DateTime]", "DynamicField", "DynamicFieldDependancy",
                            "DynamicFieldYEAR", "DynamicFieldYEARMonth", "Locale", "SubstituteToken"}
            Exec("DELETE FROM " & sTable)
        Next
        Exec("INSERT INTO Locale VALUES (@p0, @p1, @p2), (@p3, @p4, @p5)", "NZ", "ha", "kg", "UK", "acre", "stone")
    End Sub

    ''' <summary>
    ''' Runs SQL on the private database with the values as @p0, @p1, ...
    ''' </summary>
    Sub Exec(sql As String, ParamArray values() As Object)
        Using conn As New MySqlConnection("Server=" & Environ("ELRIDOR_DB_SERVER") & ";Port=" & Environ("ELRIDOR_DB_PORT") &
                                          ";Database=" & Environ("ELRIDOR_DB_DATABASE") & ";User ID=" & Environ("ELRIDOR_DB_USERID"))
            conn.Open()
            Using cmd As New MySqlCommand(sql, conn)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Sub AddToken(sToken As String, sText As String, iCalculationId As Integer, bIsOther2 As Boolean, sLocale As String)
        Exec("INSERT INTO SubstituteToken VALUES (@p0, @p1, @p2, @p3, @p4)", sToken, sText, iCalculationId, bIsOther2, sLocale)
    End Sub

    ''' <summary>
    ''' A new folder under the scratch HOME, which stubs/with-mariadb.sh removes.
    ''' </summary>
    Function ScratchDir() As String
        Dim sDir As String = Path.Combine(Environ("HOME"), Path.GetRandomFileName())
        Directory.CreateDirectory(sDir)
        Return sDir
    End Function

    ''' <summary>
    ''' Closes the open forms (a message box, a file dialog) once the modal loop of the call under
    ''' test is running. Dispose the timer after the call.
    ''' </summary>
    Function CloseModalSoon() As Timer
        Dim oTimer As New Timer With {.Interval = 300}
        AddHandler oTimer.Tick, Sub()
                                    For Each oForm As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        oForm.Close()
                                    Next
                                End Sub
        oTimer.Start()
        Return oTimer
    End Function

    ''' <summary>
    ''' Makes a link named by the path exactly as written, backslashes included (P/Invoke is not
    ''' mapped by MONO_IOMAP), for Image.FromFile, which libgdiplus opens without mapping.
    ''' </summary>
    <DllImport("libc")>
    Function symlink(sTarget As String, sLink As String) As Integer
    End Function

End Module
