''' <summary>
''' The jobs that read the database, through ClsGlobal's connection to the private MariaDB. Each
''' test starts from empty tables and the locales NZ and UK.
''' </summary>
Public Class DatabaseTests

    ''' <summary>
    ''' xUnit makes a fresh instance for each Fact, so every test gets its own ClsGlobal.
    ''' </summary>
    Private ReadOnly mGlobal As ClsGlobal

    ''' <summary>
    ''' The reset runs before NewGlobal, so whatever the new ClsGlobal reads when it is created
    ''' comes from the reset data.
    ''' </summary>
    Public Sub New()
        ResetDatabase()
        mGlobal = NewGlobal()
    End Sub

    <Fact>
    Public Sub New_LoadsTheSettingsCreatesTheConnectionAndSetsGlobalObj()
        ' Each test creates its own ClsGlobal, so GlobalObj must point at this one and not at one
        ' left by an earlier test.
        Assert.Same(mGlobal, GlobalObj)
        Assert.Equal(Environ("ELRIDOR_DB_PORT"), mGlobal.Settings.Port)
        Assert.NotNull(mGlobal.ADOGlobalConn)
    End Sub

    <Fact>
    Public Sub LoadStaticData_ReadsLicenceSettingsLocaleAndDynamicFields()
        ' Values bind in order to @p0, @p1 and so on, so each pair is a setting name and its text,
        ' which the load must turn into the integers asserted below.
        Exec("INSERT INTO Settings VALUES (@p0, @p1), (@p2, @p3)", "FREE_AREAS_PER_LICENSE", "7", "MONTHS_PER_LICENSE", "24")
        Exec("INSERT INTO DynamicField VALUES (@p0, @p1)", 1, "Rainfall")
        Exec("INSERT INTO DynamicFieldDependancy VALUES (@p0, @p1)", 2, 1)
        TranslationHelper.Translations("Help") = "Ayuda"

        mGlobal.LoadStaticData()

        Assert.Equal(7, mGlobal.Settings.FREE_AREAS_PER_LICENSE)
        Assert.Equal(24, mGlobal.Settings.MONTHS_PER_LICENSE)
        ' No Settings row names this setting, so 10 is the value expected when the table lacks it.
        Assert.Equal(10, mGlobal.Settings.MONTHS_THAT_UPGRADE_ALLOWED)
        Assert.Equal("ha", mGlobal.RSLocale.Fields("AreaUnit").Value)
        Assert.Equal("Rainfall", mGlobal.RSDynamicField.Fields("Name").Value)
        Assert.Equal(1, mGlobal.RSDynamicFieldDependancy.Fields("DependsOnDynamicFieldID").Value)
        ' The translation seeded before the load must be gone afterwards.
        Assert.Empty(TranslationHelper.Translations)
    End Sub

    ''' <summary>
    ''' UnloadStaticData frees the locale and dynamic field recordsets but keeps the dependency one;
    ''' UnloadAll also releases that one and the connection.
    ''' </summary>
    <Fact>
    Public Sub UnloadStaticDataReleasesThreeAndUnloadAllClosesEverything()
        mGlobal.LoadStaticData()
        mGlobal.UnloadStaticData()
        Assert.Null(mGlobal.RSLocale)
        Assert.Null(mGlobal.RSDynamicField)
        Assert.NotNull(mGlobal.RSDynamicFieldDependancy)

        mGlobal.LoadStaticData()
        ' The reference is taken first because UnloadAll leaves RSLocale empty; through it the
        ' test sees State 0, the value Close sets.
        Dim rsLocale As ADODB.Recordset = mGlobal.RSLocale
        mGlobal.UnloadAll()
        Assert.Equal(0, rsLocale.State)
        Assert.Null(mGlobal.RSDynamicFieldDependancy)
        Assert.Null(mGlobal.ADOGlobalConn)
    End Sub

    ''' <summary>
    ''' Numbers come back as given; text after a closing &gt; comes back as it is, empty when
    ''' nothing follows; a trailing space still finds kg; a locale with no row, FR here, gives back
    ''' the name itself.
    ''' </summary>
    <Fact>
    Public Sub FetchConstant_PassesNumbersAndTagsAndReadsTheLocaleRow()
        mGlobal.LoadStaticData()
        Assert.Equal("12.5", mGlobal.FetchConstant("12.5", "NZ"))
        Assert.Equal("Hello", mGlobal.FetchConstant("<x>Hello", "NZ"))
        Assert.Equal("", mGlobal.FetchConstant("<x>", "NZ"))
        Assert.Equal("kg", mGlobal.FetchConstant("WeightUnit ", "NZ"))
        Assert.Equal("acre", mGlobal.FetchConstant("AreaUnit", "UK"))
        Assert.Equal("AreaUnit", mGlobal.FetchConstant("AreaUnit", "FR"))
        Assert.Equal("ha", mGlobal.FetchConstant("AreaUnit", "NZ"))
    End Sub

    <Fact>
    Public Sub LoadDynamicFieldYearValues_LoadsTheYearsAndMonthsOfOneYear()
        ' Two year rows, for 2024 and 2025; the month rows with 1 as their second value belong to
        ' the 2024 row, whose ID is 1.
        Exec("INSERT INTO DynamicFieldYEAR VALUES (1, 2024, 5, 1.5), (2, 2025, 5, 2.5)")
        Exec("INSERT INTO DynamicFieldYEARMonth VALUES (10, 1, 4, 0.1), (11, 2, 4, 0.2), (12, 1, 5, 0.3)")

        mGlobal.LoadDynamicFieldYearValues(2024)

        Assert.Equal({1}, Ids(mGlobal.RSDynamicFieldYear))
        Assert.Equal({10, 12}, Ids(mGlobal.RSDynamicFieldMonth))
    End Sub

    ''' <summary>
    ''' Reads ID from the current row up to EOF, leaving the recordset at EOF, so a second call on
    ''' it would return an empty list.
    ''' </summary>
    Private Shared Function Ids(rs As ADODB.Recordset) As List(Of Integer)
        Dim colIds As New List(Of Integer)
        While Not rs.EOF
            colIds.Add(rs.Fields("ID").Value)
            rs.MoveNext()
        End While
        Return colIds
    End Function

    <Fact>
    Public Sub SubstituteTokens_AppliesNamesTableTokensAndStockTypeRows()
        AddToken("$", "£", 2, False, "NZ")
        AddToken("paddock", "field", 2, False, "NZ")
        AddToken("head", "goat", 3, False, "Goats")
        AddToken("stock", "deer", 3, True, "Deer")
        AddToken("unit", "animal", 3, False, "Default")
        AddToken("herd", "mob", 3, False, "NZ")

        ' The token table must be loaded for NZ, Goats and Deer before SubstituteTokens or
        ' GetFormattedData can use its rows.
        mGlobal.GetTokenExchangeTable("NZ", "Goats", "Deer")

        ' With no fourth argument, <o1> gives the first name as passed, <O2> and <O1> give the
        ' names in capitals, and the NZ paddock token applies.
        Assert.Equal("Goats, DEER, GOATS in the field", mGlobal.SubstituteTokens("<o1>, <O2>, <O1> in the paddock", "Goats", "Deer"))
        ' With 4 the Goats and Default rows apply; the Deer row flagged True and the NZ herd row
        ' do not.
        Assert.Equal("goat stock animal herd", mGlobal.SubstituteTokens("head stock unit herd", "Goats", "Deer", 4))
        ' With 6 only the Deer row flagged True applies; with 3 none does.
        Assert.Equal("head deer unit herd", mGlobal.SubstituteTokens("head stock unit herd", "Goats", "Deer", 6))
        Assert.Equal("head stock unit herd", mGlobal.SubstituteTokens("head stock unit herd", "Goats", "Deer", 3))
        ' Passing Sheep instead of Goats drops the Goats row and keeps the Default one.
        Assert.Equal("head stock animal herd", mGlobal.SubstituteTokens("head stock unit herd", "Sheep", "Deer", 4))
        ' The "$" token changes the currency symbol of the formats
        Assert.Equal("(£ 1,234.50)", mGlobal.GetFormattedData("-1234.5", "Currency"))
    End Sub

    <Fact>
    Public Sub FixedFormat_TurnsCurrencyTextBackIntoAFixedNumber()
        AddToken("$", "$", 2, False, "NZ")
        mGlobal.GetTokenExchangeTable("NZ", "Goats", "Deer")
        ' The formatted text is read back as a number with five decimals, parentheses mark a
        ' negative, and text that is not a number comes back unchanged.
        Assert.Equal("1234.50000", mGlobal.FixedFormat("$ 1,234.50"))
        Assert.Equal("-12.00000", mGlobal.FixedFormat("($ 12.00)"))
        Assert.Equal("n/a", mGlobal.FixedFormat("n/a"))
    End Sub

    <Fact>
    Public Sub GetServerTime_MovesTheLocalTimeByTheAdjustmentReadOnce()
        ' The stored adjustment is 3600 seconds, an hour ahead of the local clock, with five
        ' seconds allowed either way.
        Exec("INSERT INTO [DateTime] VALUES (@p0)", 3600)
        Assert.InRange(SecondsAhead(mGlobal.GetServerTime), 3595, 3605)
        ' Once the row is deleted the time is still an hour ahead, because the first read is kept;
        ' clearing GotServerTime makes the next call read the empty table, and the offset becomes
        ' zero.
        Exec("DELETE FROM [DateTime]")
        Assert.InRange(SecondsAhead(mGlobal.GetServerTime), 3595, 3605)
        mGlobal.GotServerTime = False
        Assert.InRange(SecondsAhead(mGlobal.GetServerTime), -5, 5)
    End Sub

    Private Shared Function SecondsAhead(sTime As String) As Double
        Return (Date.ParseExact(sTime, "dd-MMM-yyyy HH:mm:ss", Globalization.CultureInfo.CurrentCulture) - Date.Now).TotalSeconds
    End Function

    <Fact>
    Public Sub SetColSizingHelpText_ReadsTheColumnSizingRow()
        ' The Area row comes first, so the lookup must pick the Column Sizing row by its key
        ' rather than take the first row.
        Exec("INSERT INTO HELPTEXT VALUES (@p0, @p1), (@p2, @p3)", "Area", "Hectares", "Column Sizing", "Drag a column edge")
        mGlobal.SetColSizingHelpText()
        Assert.Equal("Drag a column edge", mGlobal.ColumnSizingToolTip)
    End Sub

    <Fact>
    Public Sub SetHelpText_SetsTheTipsOfTaggedControlsOnAForm()
        ' Nine nine-letter words make 89 characters, long enough to be broken, so the label's tip
        ' must equal SplitToolTip's output.
        Dim sLong As String = String.Join(" ", Enumerable.Repeat("abcdefghi", 9))
        Exec("INSERT INTO HELPTEXT VALUES (@p0, @p1), (@p2, @p3), (@p4, @p5)", "Rate", "Interest rate", "Long", sLong, "Yes", "Yes")
        Dim frm As New Form
        Dim pnl As New Panel
        Dim txtRate As New TextBox With {.Tag = "Rate"}
        Dim lblLong As New Label With {.Tag = "Long"}
        Dim chkYes As New CheckBox With {.Tag = "Yes"}
        ' txtRate sits inside a panel to show that nested controls are reached; Yes takes its tip
        ' from the dictionary; Missing has no row, so its existing tip must survive.
        Dim btnNone As New Button With {.Tag = "Missing"}
        pnl.Controls.Add(txtRate)
        frm.Controls.AddRange({pnl, lblLong, chkYes, btnNone})
        Dim oTT As New ToolTip
        oTT.SetToolTip(btnNone, "keep")

        mGlobal.SetHelpText(frm, oTT, New Dictionary(Of String, String) From {{"Yes", "Sí"}})

        Assert.Equal("Interest rate", oTT.GetToolTip(txtRate))
        Assert.Equal(ClsGlobal.SplitToolTip(sLong), oTT.GetToolTip(lblLong))
        Assert.Equal("Sí", oTT.GetToolTip(chkYes))
        Assert.Equal("keep", oTT.GetToolTip(btnNone))
        Assert.True(oTT.IsBalloon)
    End Sub

    <Fact>
    Public Sub SetHelpText_SetsTheTipsOfTaggedControlsOnAUserControl()
        ' The same lookup on a UserControl, again with the tagged box nested inside a panel.
        Exec("INSERT INTO HELPTEXT VALUES (@p0, @p1)", "Rate", "Interest rate")
        Dim uc As New UserControl
        Dim pnl As New Panel
        Dim txtRate As New TextBox With {.Tag = "Rate"}
        pnl.Controls.Add(txtRate)
        uc.Controls.Add(pnl)
        Dim oTT As New ToolTip

        mGlobal.SetHelpText(uc, oTT)

        Assert.Equal("Interest rate", oTT.GetToolTip(txtRate))
    End Sub

End Class
