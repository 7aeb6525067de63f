''' <summary>
''' The jobs that compute from their arguments alone: names, formats, key filters, arrays, hashes.
''' </summary>
Public Class FormattingTests

    <Fact>
    Public Sub GetShortFilename_TakesTheTextAfterTheLastBackslash()
        ' The result is the text after the last backslash; a name with no backslash gives an empty
        ' string.
        Assert.Equal("farm.mdb", ClsGlobal.GetShortFilename("C:\Data\2024\farm.mdb"))
        Assert.Equal("", ClsGlobal.GetShortFilename("farm.mdb"))
    End Sub

    <Fact>
    Public Sub GetFormattedData_FormatsEachTypeFamily()
        ' No token table is loaded here, so the currency formats use the $ sign.
        Dim oGlobal As New ClsGlobal
        With oGlobal
            ' Integer and Long round to whole numbers with thousands separators; Long puts a space
            ' before a negative's parentheses and Double does not.
            Assert.Equal("1,234", .GetFormattedData("1234.4", "Integer"))
            Assert.Equal(" (1,234)", .GetFormattedData("-1234", "Long"))
            ' Single, Double, Treble and Quadruple keep one, two, three and four decimals.
            Assert.Equal("1,234.6", .GetFormattedData("1234.56", "Single"))
            Assert.Equal("(1,234.57)", .GetFormattedData("-1234.567", "Double"))
            Assert.Equal("1,234.568", .GetFormattedData("1234.5678", "Treble"))
            Assert.Equal("1.2346", .GetFormattedData("1.23456", "Quadruple"))
            Assert.Equal("$ 1,234.50", .GetFormattedData("1234.5", "Currency"))
            Assert.Equal("($ 1,234.500)", .GetFormattedData("-1234.5", "Currency3"))
            Assert.Equal("$ 1.2346", .GetFormattedData("1.23456", "Currency4"))
            Assert.Equal("$ 1,234", .GetFormattedData("1234.4", "Dollars"))
            ' Cents keeps one decimal and ends with ¢; a zero in Accounting2 shows as $ -.
            Assert.Equal("12.3 ¢", .GetFormattedData("12.34", "Cents"))
            Assert.Equal("($ 1,234.50)", .GetFormattedData("-1234.5", "Accounting2"))
            Assert.Equal("$ 1,234", .GetFormattedData("1234.4", "Accounting"))
            Assert.Equal("$ -", .GetFormattedData("0", "Accounting2"))
            ' The percent types multiply by 100, so 0.125 becomes 12.5, shown with one to four
            ' decimals.
            Assert.Equal("12.5 %", .GetFormattedData("0.125", "Percent"))
            Assert.Equal("12.50 %", .GetFormattedData("0.125", "Perd"))
            Assert.Equal("12.500 %", .GetFormattedData("0.125", "Pert"))
            Assert.Equal("12.5000 %", .GetFormattedData("0.125", "Perq"))
            ' Types outside the families return the text unchanged, while Double drops the
            ' non-numeric tail of 12.5x and gives 12.50.
            Assert.Equal("12.5x", .GetFormattedData("12.5x", "String"))
            Assert.Equal("abc", .GetFormattedData("abc", "Int"))
            Assert.Equal("12.5", .GetFormattedData("12.5", "Date"))
            Assert.Equal("12.50", .GetFormattedData("12.5x", "Double"))

            Assert.True(.DataTypeShouldBeRightAligned("Currency3"))
            Assert.True(.DataTypeShouldBeRightAligned("Perq"))
            Assert.False(.DataTypeShouldBeRightAligned("String"))
            Assert.False(.DataTypeShouldBeRightAligned("Int"))
            Assert.False(.DataTypeShouldBeRightAligned(Nothing))
        End With
    End Sub

    <Fact>
    Public Sub NumericKey_LetsThroughTopRowDigitsAndEditingKeysOnly()
        ' Top-row digits, the keypad minus and Backspace pass through; keypad digits, the main
        ' minus key and letters give Keys.None.
        Assert.Equal(Keys.D7, ClsGlobal.NumericKey(Keys.D7))
        Assert.Equal(Keys.Subtract, ClsGlobal.NumericKey(Keys.Subtract))
        Assert.Equal(Keys.Back, ClsGlobal.NumericKey(Keys.Back))
        Assert.Equal(Keys.None, ClsGlobal.NumericKey(Keys.NumPad7))
        Assert.Equal(Keys.None, ClsGlobal.NumericKey(Keys.OemMinus))
        Assert.Equal(Keys.None, ClsGlobal.NumericKey(Keys.A))
    End Sub

    <Fact>
    Public Sub NumericKey_AcceptsFormulaCharactersOnlyWhereTheyBelong()
        ' "=" only where it becomes the first character
        Assert.True(ClsGlobal.NumericKey("="c, "", 0, ""))
        ' The selection covers all of 12, so the = replaces it and becomes the first character.
        Assert.True(ClsGlobal.NumericKey("="c, "12", 1, "12"))
        Assert.False(ClsGlobal.NumericKey("="c, "12", 2, ""))
        ' operators only inside a formula, after its "="
        Assert.True(ClsGlobal.NumericKey("+"c, "=1", 2, ""))
        Assert.False(ClsGlobal.NumericKey("*"c, "12", 2, ""))
        ' A ( at position 0 would stand before the =, outside the formula.
        Assert.False(ClsGlobal.NumericKey("("c, "=1", 0, ""))
        ' "-" inside a formula, or leading a plain number
        Assert.True(ClsGlobal.NumericKey("-"c, "=1", 2, ""))
        Assert.True(ClsGlobal.NumericKey("-"c, "12", 0, ""))
        Assert.False(ClsGlobal.NumericKey("-"c, "12", 2, ""))
        Assert.False(ClsGlobal.NumericKey("-"c, "=1", 0, ""))
        ' one point in the number under the caret
        Assert.False(ClsGlobal.NumericKey("."c, "=1.5+2", 3, ""))
        Assert.True(ClsGlobal.NumericKey("."c, "=1.5+2", 5, ""))
        Assert.True(ClsGlobal.NumericKey("."c, "=1.5+2", 6, ""))
        ' 2+1.5 has no =, and the caret sits at the end of 1.5, which already has a point.
        Assert.False(ClsGlobal.NumericKey("."c, "2+1.5", 5, ""))
        Assert.False(ClsGlobal.NumericKey("."c, "=1+2", 0, ""))
        ' The selected 1.5 is replaced, and its point goes with it.
        Assert.True(ClsGlobal.NumericKey("."c, "1.5", 0, "1.5"))
        ' digits and editing characters always, anything else never
        Assert.True(ClsGlobal.NumericKey("7"c, "=1.5", 4, ""))
        Assert.True(ClsGlobal.NumericKey(ChrW(8), "", 0, ""))
        Assert.False(ClsGlobal.NumericKey("a"c, "", 0, ""))
    End Sub

    <Fact>
    Public Sub RemoveExtraDecimals_AddsALeadingZeroAndKeepsOnePointANumber()
        ' The leading .5 gains a zero and 1.2.3 keeps only its first point; after an = no zero is
        ' added.
        Assert.Equal("0.5+1.23", ClsGlobal.RemoveExtraDecimals(".5+1.2.3"))
        Assert.Equal("=.5", ClsGlobal.RemoveExtraDecimals("=.5"))
    End Sub

    <Fact>
    Public Sub BuildSQLString_DoublesSingleQuotes()
        Assert.Equal("O''Brien''s", ClsGlobal.BuildSQLString("O'Brien's"))
    End Sub

    <Fact>
    Public Sub SplitToolTip_WrapsAfterSeventyAndJoinsAShortTailWithItsSpace()
        Dim sLine As String = String.Join(" ", Enumerable.Repeat("abcdefghi", 8))
        Dim sTail As String = String.Join(" ", Enumerable.Repeat("abcdefghi", 3))
        ' Eight words make 79 characters, past 70, so a break follows them; every word keeps a
        ' trailing space, and a three-character tail stays on the line.
        Assert.Equal(sLine & " " & Environment.NewLine & sTail & " ", ClsGlobal.SplitToolTip(sLine & " " & sTail))
        Assert.Equal(sLine & " end ", ClsGlobal.SplitToolTip(sLine & " end"))
    End Sub

    <Fact>
    Public Sub CastArray_ConvertsEachElementAndKeepsTheShape()
        ' The 2 by 2 shape is kept, with 2 and 4 converted from text and 3.0 from Double.
        Dim src(,) As Object = {{1, "2"}, {3.0, "4"}}
        Dim result As Integer(,) = ClsGlobal.CastArray(Of Integer(,))(src)
        Assert.Equal(New Integer(,) {{1, 2}, {3, 4}}, result)
        Assert.Null(ClsGlobal.CastArray(Of Integer())(Nothing))
        ' Assert.Throws matches the exact type, so the unconvertible x must raise System.Exception
        ' itself and not a subclass.
        Assert.Throws(Of Exception)(Function() ClsGlobal.CastArray(Of Integer())(New Object() {1, "x"}))
    End Sub

    <Fact>
    Public Sub MD5CalcFile_GivesTheLowerCaseHexOfTheFile()
        Dim sFile As String = Path.Combine(ScratchDir(), "abc.txt")
        ' WriteAllText writes UTF-8 with no byte order mark, so the file holds exactly the three
        ' bytes abc whose MD5 is asserted.
        File.WriteAllText(sFile, "abc")
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", ClsGlobal.MD5CalcFile(sFile))
    End Sub

End Class
