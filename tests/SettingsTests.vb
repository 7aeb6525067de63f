''' <summary>
''' ClsSettings.Load and Save against the user's settings store (under the scratch HOME).
''' </summary>
Public Class SettingsTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test and each one
    ''' starts with no BRISALIN settings; an absent key raises ArgumentException, which is ignored.
    ''' </summary>
    Public Sub New()
        ' Start with nothing stored.
        Try
            DeleteSetting("BRISALIN")
        Catch ex As ArgumentException
        End Try
    End Sub

    <Fact>
    Public Sub SaveThenLoad_GivesBackEverySetting()
        Dim oSaved As New ClsSettings
        ' Loading first fills the properties not set below with their defaults, so Save writes a
        ' complete set.
        oSaved.Load()
        With oSaved
            .ImmediateCalculations = True
            .CompressDB = False
            .CalculationDepth = 17
            .TopmostTabHeight = 480
            .Locality = "UK"
            .Server = "127.0.0.1"
            .DatabaseType = ClsSettings.EDatabaseType.DTSQLServer
            .OpeningBalance = 2.5
            .FinalReturnMonth(3) = True
            .FundsReceived = ClsSettings.EMonthsLater.M3MonthsLater
            .SpanishTranslation = True
            .Save()
        End With

        Dim oLoaded As New ClsSettings
        oLoaded.Load()
        With oLoaded
            Assert.True(.ImmediateCalculations)
            Assert.False(.CompressDB)
            Assert.Equal(17, .CalculationDepth)
            Assert.Equal(480, .TopmostTabHeight)
            Assert.Equal("UK", .Locality)
            Assert.Equal("127.0.0.1", .Server)
            Assert.Equal(ClsSettings.EDatabaseType.DTSQLServer, .DatabaseType)
            Assert.Equal(2.5, .OpeningBalance)
            Assert.True(.FinalReturnMonth(3))
            Assert.False(.FinalReturnMonth(4))
            Assert.Equal(ClsSettings.EMonthsLater.M3MonthsLater, .FundsReceived)
            Assert.True(.SpanishTranslation)
        End With
    End Sub

    <Fact>
    Public Sub Load_GivesTheDefaultsWhenNothingIsStored()
        Dim oSettings As New ClsSettings
        oSettings.Load()
        With oSettings
            Assert.True(.CompressDB)
            Assert.True(.HideBreedType2)
            Assert.False(.ImmediateCalculations)
            ' These defaults only appear because the constructor cleared the store before this
            ' test.
            Assert.Equal(2000, .CalculationDepth)
            Assert.Equal(550, .TopmostTabHeight)
            Assert.Equal(4, .YearStart)
            Assert.Equal("AppUser", .UserID)
            Assert.Equal("DoNotUse", .Password)
            ' The default paths are the application folder joined with Windows-style backslash
            ' subpaths.
            Assert.Equal(My.Application.Info.DirectoryPath & "\Database\BrisaLin.mdb", .Database)
            Assert.Equal(My.Application.Info.DirectoryPath & "\Database\BrisaLinImport.xls", .ImportPath)
            Assert.False(.FinalReturnMonth(12))
        End With
    End Sub

    <Fact>
    Public Sub Load_StopsAtABadStoredBoolean()
        ' "maybe" cannot be read as a Boolean, so Load stops reading at ShowSplash.
        SaveSetting("BRISALIN", "Settings", "ShowSplash", "maybe")
        Dim oSettings As New ClsSettings
        ' Load shows a modal message for the bad value; the timer closes it so the test is not
        ' blocked.
        Using oTimer As Timer = CloseModalSoon()
            oSettings.Load()
        End Using
        ' CompressDB comes before ShowSplash and is read; HideBreedType2 comes after and is not.
        Assert.True(oSettings.CompressDB)
        Assert.False(oSettings.ShowSplash)
        ' HideBreedType2 defaults to True, so False here shows that the properties after the bad
        ' value keep their values from New rather than getting defaults.
        Assert.False(oSettings.HideBreedType2)
    End Sub

    <Fact>
    Public Sub Load_SetsTheMonthsPastAShortFinalReturnMonthsListFalse()
        SaveSetting("BRISALIN", "Settings", "FinalReturnMonths", "True,False")
        Dim oSettings As New ClsSettings
        ' Month 12 is made True first, so a False result after Load proves Load cleared it.
        oSettings.FinalReturnMonth(12) = True
        oSettings.Load()
        Assert.True(oSettings.FinalReturnMonth(1))
        Assert.False(oSettings.FinalReturnMonth(2))
        Assert.False(oSettings.FinalReturnMonth(12))
    End Sub

End Class
