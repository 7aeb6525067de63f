''' <summary>
''' ElriDor's example: what a calling program does. Run it as README.md says, against the private
''' database that stubs/with-mariadb.sh starts with example/sample.sql loaded.
''' Arguments: VALUE TYPE CONSTANT TEXT, e.g. 1234.5 Currency AreaUnit "&lt;O1&gt; per head".
''' </summary>
Module Program

    Sub Main(args As String())
        ' The user's settings point at the database (ELRIDOR_DB_* from stubs/with-mariadb.sh).
        Dim oSettings As New ElriDor.ClsSettings
        oSettings.Load()
        oSettings.Server = Environ("ELRIDOR_DB_SERVER")
        oSettings.Port = Environ("ELRIDOR_DB_PORT")
        oSettings.Database = Environ("ELRIDOR_DB_DATABASE")
        oSettings.UserID = Environ("ELRIDOR_DB_USERID")
        oSettings.Locality = "NZ"
        oSettings.Save()

        Dim oGlobal As Object = CreateObject("ClsGlobal_NET.ClsGlobal")
        With oGlobal.Settings
            oGlobal.ADOGlobalConn.Open("Server=" & .Server & ";Port=" & .Port & ";Database=" & .Database & ";User ID=" & .UserID)
        End With
        oGlobal.LoadStaticData()
        oGlobal.GetTokenExchangeTable(oGlobal.Settings.Locality, "Goats", "Deer")

        Console.WriteLine("GetFormattedData(" & args(0) & ", " & args(1) & "): " & oGlobal.GetFormattedData(args(0), args(1)))
        Console.WriteLine("FetchConstant(" & args(2) & "): " & oGlobal.FetchConstant(args(2), oGlobal.Settings.Locality))
        Console.WriteLine("SubstituteTokens(" & args(3) & "): " & oGlobal.SubstituteTokens(args(3), "Goats", "Deer", 4))
        Console.WriteLine("GetServerTime: " & oGlobal.GetServerTime)
        oGlobal.UnloadAll()
    End Sub

End Module
