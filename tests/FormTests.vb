''' <summary>
''' The jobs that work on Windows Forms controls and dialogs.
''' </summary>
Public Class FormTests

    <Fact>
    Public Sub Seltext_SelectsAllTheText()
        Dim txt As New TextBox With {.Text = "1,234.50"}
        ' The whole text, commas and point included, is expected to end up selected.
        ClsGlobal.Seltext(txt)
        Assert.Equal("1,234.50", txt.SelectedText)
    End Sub

    <Fact>
    Public Sub SaveDialogAndOpenDialog_ReturnEmptyOnCancel()
        ' Both calls run while the timer lives; each dialog must close with no file chosen for the
        ' empty results to hold.
        Using oTimer As Timer = CloseModalSoon()
            Assert.Equal("", ClsGlobal.SaveDialog("Text files|*.txt", "Save report", ScratchDir()))
            Assert.Equal("", ClsGlobal.OpenDialog("Text files|*.txt", "Open report", ScratchDir()))
        End Using
    End Sub

    <Fact>
    Public Sub SetHelpText_MakesTheToolTipABalloonThatStays()
        Dim oTT As New ToolTip
        ' Call is needed to invoke a method on a New expression as a statement; this overload
        ' takes only the ToolTip.
        Call New ClsGlobal().SetHelpText(oTT)
        Assert.True(oTT.IsBalloon)
        Assert.Equal(500000000, oTT.AutoPopDelay)
    End Sub

    <Fact>
    Public Sub SaveFormSettingsThenLoadFormSettings_KeepTheBoundsInTwips()
        Dim frmSaved As New Form With {.Name = "frmStock", .StartPosition = FormStartPosition.Manual,
                                       .Bounds = New Rectangle(100, 50, 300, 200)}
        ' At 96 DPI, 15 twips to a pixel, a left of 100 pixels is stored as 1500.
        ClsSettings.SaveFormSettings("ElriDorTests", frmSaved)
        Assert.Equal("1500", GetSetting("ElriDorTests", "Settings", "frmStockLeft"))

        Dim frmLoaded As New Form With {.Name = "frmStock", .StartPosition = FormStartPosition.Manual}
        ClsSettings.LoadFormSettings("ElriDorTests", frmLoaded, 0, 0, 9000, 9000)
        Assert.Equal(New Rectangle(100, 50, 300, 200), frmLoaded.Bounds)

        ' Nothing saved: the defaults, in twips; -1 leaves the bound as it is.
        Dim frmNew As New Form With {.Name = "frmNew", .StartPosition = FormStartPosition.Manual,
                                     .Bounds = New Rectangle(7, 7, 250, 250)}
        ' No frmNew settings exist, so the defaults apply: 1500, 4500 and 3000 twips give 100, 300
        ' and 200 pixels, and the -1 top keeps 7.
        ClsSettings.LoadFormSettings("ElriDorTests", frmNew, 1500, -1, 4500, 3000)
        Assert.Equal(New Rectangle(100, 7, 300, 200), frmNew.Bounds)
    End Sub

End Class
