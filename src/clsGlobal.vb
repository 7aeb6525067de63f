' Shared helpers for a Windows Forms application backed by an ADO connection. They cover folder
' lookup, a hosts file check, number formatting chosen by a data-type prefix, key filtering for
' numeric and formula grid editing, saving and loading grid column widths as XML, tooltip help
' text, array casting and MD5 file hashes. The constructor creates and loads the settings object,
' creates the connection object and publishes the instance through GlobalObj. Nothing in the class
' opens that connection, so it must be opened before LoadStaticData, SetHelpText,
' GetTokenExchangeTable or GetServerTime run. Locale, dynamic-field, help-text and token
' recordsets are cached in fields, filled by those loaders and released by UnloadStaticData or
' UnloadAll. Most methods trap errors with On Error and pass them to RecordError, which shows the
' text and appends it to Error.txt in the application data folder.
Imports System.Windows.Forms.Application
Imports Microsoft.Win32

Imports System.IO
Imports System.Drawing
Imports System.Xml
Imports C1.Win.C1FlexGrid.Classic
Imports System.Windows.Forms
Imports System.Math
Imports System.Security.Cryptography
Imports ADODB

''' <summary>
''' This class should hold methods and properties that are needed by more than one application.
''' </summary>
''' <remarks>
''' DO NOT PUT anything in here that uses constants from the databases
''' as the lack of database constants has caused problems.
''' </remarks>
<System.Runtime.InteropServices.ProgId("ClsGlobal_NET.ClsGlobal")>
Public Class ClsGlobal

#Region "Methods"
#Region "Shared Methods"

#Region "Path Methods"

    ''' <summary>
    ''' Returns the text after the last backslash, e.g. "C:\Data\farm.xml" gives "farm.xml". A path
    ''' with no backslash, such as "farm.xml", gives an empty string rather than the input. A
    ''' Nothing path raises an error, which is logged, and the empty string is returned.
    ''' </summary>
    Public Shared Function GetShortFilename(sFullPath As String) As String

        Dim sFilename = String.Empty
        On Error GoTo L1

        If sFullPath.Contains("\") Then
            sFilename = sFullPath.Substring(sFullPath.LastIndexOf("\"c) + 1)
        End If
L0:
        Return sFilename
L1:
        RecordError(Err.Description & vbCr & vbCr & "Source: " & Err.Source & "GetShortFilename" & vbCr & "Line Number: " & Erl, vbCritical)
        GoTo L0
        Resume Next

    End Function

    ''' <summary>
    ''' The hosts file is searched under the system folder, then the Windows folder, then its I386
    ''' folder. The marker line is appended when absent. Returns True when the file holds the line,
    ''' found or appended. Errors are logged and execution resumes at the next statement.
    ''' </summary>
    Public Shared Function CheckHostsFileOk() As Boolean
        Dim lfFileSystem As ClsScripting
        Dim bHostFound As Boolean
        On Error GoTo NoSuchFile
        Dim sbFile As New System.Text.StringBuilder
        ' The wait cursor is put back to Default both at L0 and in the error handler, so every
        ' exit path restores it.
        Cursor.Current = Cursors.WaitCursor
        'Open file

        Dim sFilename As String = GetSystemDirectory & "Drivers\etc\hosts"

        ' Dir returns an empty string when the file does not exist, so each empty result moves on
        ' to the next candidate location.
        If Dir(sFilename) = "" Then
            sFilename = GetWindowsDirectory & "Hosts"
            If Dir(sFilename) = "" Then
                If Dir(sFilename) = "" Then
                    sFilename = GetWindowsDirectory & "I386\Hosts"
                    ' When no candidate exists the user is warned and the function returns its
                    ' default of False without touching any file.
                    If Dir(sFilename) = "" Then 'Error
                        MessageBox.Show("Cannot find the hosts file. You will not be able to Synchronise.", ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        GoTo L0
                    End If
                End If
            End If
        End If

        ' First pass, read only: every line is trimmed and joined with a leading NewLine, so the
        ' search below works on the whole file as one string.
        lfFileSystem = New ClsScripting
        With lfFileSystem
            .OpenForWriting = False
            .FileNameToOpen = sFilename
            While Not .EndOfStream
                sbFile.Append(Environment.NewLine & .ReadLine().Trim)
            End While
            ' The text is upper-cased, so the match ignores case. The leading space in the search
            ' text means the host name must follow whitespace on its line, as it does after an
            ' address in a hosts entry.
            If sbFile.ToString.ToUpper.Contains(" BRISALIN") Then
                bHostFound = True
            End If
            ' The read stream is closed before the same file is reopened for writing below.
            .CloseStream()
        End With
        lfFileSystem = Nothing


        If bHostFound = False Then

            'Not in there so add it
            Dim lfFileSystem2 As New ClsScripting
            ' Second pass, append only: a new line holding the address and host name goes onto the
            ' end of the file, so existing entries are kept.
            With lfFileSystem2
                .CreateIt(False)
                .OpenForWriting = True
                .FileNameToOpen = sFilename
                .WriteString(Environment.NewLine & "203.0.113.65     BRISALIN")
                ' A non-empty LastError from the writer means the append failed. The message is
                ' shown and the result stays False.
                If .LastError > "" Then
                    MessageBox.Show(.LastError, ProductName)
                Else
                    bHostFound = True
                End If
                .CloseStream()
            End With
            lfFileSystem2 = Nothing

        End If
        ' Assigning to the function name sets the return value before the shared cleanup at L0.
        CheckHostsFileOk = bHostFound
L0:
        Cursor.Current = Cursors.Default
        Exit Function
NoSuchFile:
        Cursor.Current = Cursors.Default
        RecordError("clsGlobal:CheckHostFielOK" & vbCrLf & Err.Description, vbCritical)
        Resume Next

    End Function

    ''' <summary>
    ''' Always ends with a backslash, e.g. "C:\Windows\System32" becomes "C:\Windows\System32\", so
    ''' callers can append a relative path such as "Drivers\etc\hosts" directly. An empty folder
    ''' path becomes "\".
    ''' </summary>
    Public Shared ReadOnly Property GetSystemDirectory As String
        Get
            Dim sSystemDirectory As String =
               Environment.GetFolderPath(Environment.SpecialFolder.System)
            If sSystemDirectory.Length > 0 Then
                If Not sSystemDirectory.EndsWith("\") Then
                    sSystemDirectory = sSystemDirectory & "\"
                End If
            Else
                sSystemDirectory = "\"
            End If
            Return sSystemDirectory
        End Get
    End Property

    ''' <summary>
    ''' Reads windir from the machine-level environment and applies the same trailing-backslash
    ''' rule, so "Hosts" or "I386\Hosts" can be appended in CheckHostsFileOk.
    ''' </summary>
    Public Shared ReadOnly Property GetWindowsDirectory As String
        Get
            Dim sWindowsDirectory As String =
            Environment.GetEnvironmentVariable("windir", EnvironmentVariableTarget.Machine)
            If sWindowsDirectory.Length > 0 Then
                If Not sWindowsDirectory.EndsWith("\") Then
                    sWindowsDirectory = sWindowsDirectory & "\"
                End If
            Else
                sWindowsDirectory = "\"
            End If
            Return sWindowsDirectory
        End Get
    End Property

#End Region

#End Region
#Region "Instance Methods"

#Region "Locality Methods"

    ''' <summary>
    ''' Looks for an image named after the caption: Images\&lt;caption&gt;.bmp, then .gif, then .jpg
    ''' under AppPath, and last a .bmp directly in AppPath. The first file that exists wins, and
    ''' Nothing is returned when none exists. Because sCaption is ByRef, the caller's variable loses
    ''' its angle brackets, e.g. "&lt;Ewe/Lamb&gt;" becomes "Ewe/Lamb". The slash-to-underscore
    ''' change is used only in the file name "Ewe_Lamb.bmp". Image.FromFile keeps the file open
    ''' until the returned image is disposed.
    ''' </summary>
    Public Function GetPicture(ByRef sCaption As String) As Image
        On Error GoTo L1
        Dim sImageFile As String = ""
        Dim oCursor As Cursor

        ' The caller's cursor is saved here and restored at L0, on success and on error alike.
        oCursor = Cursor.Current()

        GetPicture = Nothing

        sCaption = sCaption.Replace("<", "")
        sCaption = sCaption.Replace(">", "")


        'Try BMP
        sImageFile = AppPath & "\Images\" & sCaption.Replace("/"c, "_"c) & ".bmp"
        If Dir(sImageFile) > "" Then
            GetPicture = Image.FromFile(sImageFile)

        Else
            'Try GIF
            sImageFile = AppPath & "\Images\" & sCaption.Replace("/"c, "_"c) & ".gif"
            If Dir(sImageFile) > "" Then
                GetPicture = Image.FromFile(sImageFile)


            Else
                'Try JPG
                sImageFile = AppPath & "\Images\" & sCaption.Replace("/"c, "_"c) & ".jpg"
                If Dir(sImageFile) > "" Then
                    GetPicture = Image.FromFile(sImageFile)
                Else
                    sImageFile = AppPath & "\" & sCaption.Replace("/"c, "_"c) & ".bmp"
                    If Dir(sImageFile) > "" Then
                        GetPicture = Image.FromFile(sImageFile)
                    Else
                        GetPicture = Nothing
                    End If
                End If
            End If

        End If
L0:
        Cursor.Current = oCursor

        Exit Function
L1:
        RecordError("clsGlobal: GetPicture " & vbCrLf & Err.Source & vbCrLf & Err.Description, vbCritical)
        GoTo L0
        Resume Next

    End Function

#End Region

#Region "Numeric Methods"

#Region "Data formatting methods"

    ''' <summary>
    ''' Instance property: it reads from Settings, which exists only after the constructor has run.
    ''' </summary>
    Public ReadOnly Property ConstHIGHLIGHT_BACKCOLOR As Integer
        Get
            Return Settings.SecondRowTabActiveColour
        End Get
    End Property
    ''' <summary>
    ''' Each format has a positive section and a negative section, and negatives show in parentheses
    ''' without a minus sign. The "$" is literal text, which GetFormattedData passes through
    ''' SubstituteTokens, so a token row for "$" can swap it for another symbol.
    ''' </summary>
    Public Shared ReadOnly Property ConstFMT_Currency As String = "{0:$ #,###,##0.00;($ #,###,##0.00)}"
    Public Shared ReadOnly Property ConstFMT_Currency3 As String = "{0:$ #,###,##0.000;($ #,###,##0.000)}"
    Public Shared ReadOnly Property ConstFMT_Currency4 As String = "{0:$ #,###,##0.0000;($ #,###,##0.0000)}"
    Public Shared ReadOnly Property ConstFMT_Accounting0 As String = "{0:$ #,###,##0;($ #,###,##0)}"
    Public Shared ReadOnly Property ConstFMT_Accounting1 As String = "{0:$ #,###,##0.0;($ #,###,##0.0)}"
    Public Shared ReadOnly Property ConstFMT_Accounting2 As String = "{0:$ #,###,##0.00;($ #,###,##0.00)}"
    Public Shared ReadOnly Property ConstFMT_Accounting3 As String = "{0:$ #,###,##0.000;($ #,###,##0.000)}"
    Public Shared ReadOnly Property ConstFMT_Accounting4 As String = "{0:$ #,###,##0.0000;($ #,###,##0.0000)}"
    Public Shared ReadOnly Property ConstFMT_Dollars As String = "{0:$ #,###,##0;($ #,###,##0)}"
    ''' <summary>
    ''' A trailing " ¢" marks cents. The negative section starts with a space, so -2.5 formats as "
    ''' (2.5 ¢)".
    ''' </summary>
    Public Shared ReadOnly Property ConstFMT_Cents As String = "{0:#0.0 ¢; (#0.0 ¢)}"
    Public Shared ReadOnly Property ConstFMT_Percent As String = "{0:0.0 %}"
    Public Shared ReadOnly Property ConstFMT_Percent2 As String = "{0:0.00 %}"
    Public Shared ReadOnly Property ConstFMT_Percent3 As String = "{0:0.000 %}"
    Public Shared ReadOnly Property ConstFMT_Percent4 As String = "{0:0.0000 %}"
    Public Shared ReadOnly Property ConstFMT_Single As String = "{0:#,###,##0.0;(#,###,##0.0)}"
    Public Shared ReadOnly Property ConstFMT_Double As String = "{0:#,###,##0.00;(#,###,##0.00)}"
    Public Shared ReadOnly Property ConstFMT_Treble As String = "{0:#,###,##0.000;(#,###,##0.000)}"
    Public Shared ReadOnly Property ConstFMT_Quadruple As String = "{0:#,###,##0.0000;(#,###,##0.0000)}"
    ''' <summary>
    ''' The negative section starts with a space, so -1234 formats as " (1,234)" while 1234 gives
    ''' "1,234". GetFormattedData uses the same pattern for integer types.
    ''' </summary>
    Public Shared ReadOnly Property ConstFMT_Long As String = "{0:#,###,##0; (#,###,##0)}"

    Public Shared ReadOnly Property StandardControlGap As Integer = 8

    Public Shared ReadOnly Property Const_FullLicenseText As String = ""
    Public Shared ReadOnly Property Const_AnnualReportText As String = "ANNUAL REPORT"
    Public Shared ReadOnly Property Const_UpgradeToPhysicalText As String = "PHYSICAL UPGRADE"
    Public Shared ReadOnly Property Const_UpgradeToFullText As String = "UPGRADE TO FULL"

    ''' <summary>
    ''' SubstituteTokens compares its stock-type argument with estOther (4) and estOther2 (6) to
    ''' decide which CalculationId=3 token rows apply.
    ''' </summary>
    Public Enum EstStockType
        estDairy = 1
        estSheep = 2
        estBeef = 3
        estOther = 4
        estAll = 5
        estOther2 = 6
        estCrop = 7
    End Enum

    ''' <summary>
    ''' Negative for an error, zero for success and positive for a user cancel.
    ''' </summary>
    Public Enum ESynchronise
        eSYNC_ERROR = -1
        eSYNC_OK = 0
        eSYNC_CANCELLED = 1
    End Enum

    ''' <summary>
    ''' Every failure reason is a distinct negative value and only erOK is zero, so callers can test
    ''' for success with a check against zero.
    ''' </summary>
    Public Enum ErResult
        erFAIL_CANCELLED = -1
        erFAIL_INSTANCE_ID = -2
        erFAIL_HT_NOT_CLEAR = -3
        erFAIL_RETRIEVE_USER = -4
        erFAIL_PWD_INCORRECT = -5
        erFAIL_INSERT_HOLDING_TABLE = -6
        erFAIL_USER_DOESNT_EXIST = -7
        erFAIL_USER_EXISTS_LOCALLY = -8
        erFAIL_PROCESS_ERROR = -9
        erOK = 0
    End Enum

    Public Enum EcmConnectMode
        ecmSynch = 1
        ecmCheckUnique = 2
        ecmCheckDetails = 3
        ecmCheckHoldingTable = 4
    End Enum

    Public Enum EmEditMode
        emNew
        emEdit
        emDelete
        emCopy
        emRollover
        emSpecialFunction
    End Enum

    Public Enum ExmExecMode
        exmAdmin = 0
        exmBrisaLin = 1
    End Enum

    Public Enum InTypes
        ValNull = 0 ''vbFalse
        ValString = 1 ''vbString
        ValXString = 2 ''vbExString
        ValBinary = 3 ''vbBinary
        ValDWord = 4 ''vbLong
        ValLink = 6
        ValMultiString = 7 ''vbArray
        ValResList = 8 ''vbArray + vbExString
    End Enum

    ''' <summary>
    ''' Formats a raw value for display according to the first four letters of its data-type name.
    ''' Val reads only the leading numeric part and uses "." as the decimal point, so "1234.5" with
    ''' "Double" gives "1,234.50", "-3" gives "(3.00)", "abc" is treated as 0 and "1,234" as 1. Type
    ''' names shorter than four characters, "Stri" types and unknown prefixes return the value
    ''' unchanged. On an error, such as a Nothing type name, the error is logged and an empty string
    ''' is returned.
    ''' </summary>
    Public Function GetFormattedData(sValue As String, sDataType As String) As String

        On Error GoTo L33
        Dim sFormattedData = ""
        Dim iTypeLength As Integer = sDataType.Length

        If iTypeLength < 4 Then
            Return sValue
        End If

        'Select Case on the first 4 characters of the datatype
        Select Case sDataType.Substring(0, 4)
            Case "Inte", "Long"
                'INT,LONG - format cannot include decimal places
                sFormattedData = String.Format("{0:#,###,##0; (#,###,##0)}", Val(sValue))
            Case "Sing"
                'SINGLE - format to 1 decimal place
                sFormattedData = String.Format("{0:#,###,##0.0;(#,###,##0.0)}", Val(sValue))
            Case "Doub"
                'DOUBLE - format to 2 decimal places
                sFormattedData = String.Format("{0:#,###,##0.00;(#,###,##0.00)}", Val(sValue))
            Case "Treb"
                'TREBBLE - format to 3 decimal places
                sFormattedData = String.Format("{0:#,###,##0.000;(#,###,##0.000)}", Val(sValue))
            Case "Quad"
                'QUADDRUPLE - format to 4 decimal place
                sFormattedData = String.Format("{0:#,###,##0.0000;(#,###,##0.0000)}", Val(sValue))
            ' Currency types read their decimal count from the ninth character: "Currency3" has
            ' "3" at index 8 and gives three decimals. "Currency" is only 8 long, so it takes the
            ' two-decimal branch.
            Case "Curr"
                'prefix with currency symbol
                If iTypeLength < 9 Then
                    ' SubstituteTokens also stores the names it receives into msOtherName and
                    ' msOther2Name. Passing those same fields back leaves them unchanged.
                    sFormattedData = String.Format(SubstituteTokens("{0:$ #,###,##0.00;($ #,###,##0.00)}", msOtherName, msOther2Name), Val(sValue))
                    Exit Select
                End If

                'Check the number of decimal places the datatype defines
                Select Case sDataType.Substring(8, 1)
                    Case "3" 'three decimal places (2 format positions for other2 and otherName) <o1>/<o2>
                        sFormattedData = String.Format(SubstituteTokens("{0:$ #,###,##0.000;($ #,###,##0.000)}", msOtherName, msOther2Name), Val(sValue))
                    Case "4" 'four decimal places (2 format positions for other2 and otherName) <o1>/<o2>
                        sFormattedData = String.Format(SubstituteTokens("{0:$ #,###,##0.0000;($ #,###,##0.0000)}", msOtherName, msOther2Name), Val(sValue))
                    Case Else ' "2" 'two decimal places (2 format positions for other2 and otherName) <o1>/<o2>
                        sFormattedData = String.Format(SubstituteTokens("{0:$ #,###,##0.00;($ #,###,##0.00)}", msOtherName, msOther2Name), Val(sValue))
                End Select

            ' Whole dollars with no decimals. The currency, cents and accounting branches all pass
            ' through token substitution, while the plain numeric and percent branches do not.
            Case "Doll"
                sFormattedData = String.Format(SubstituteTokens("{0:$ #,###,##0;($ #,###,##0)}", msOtherName, msOther2Name), Val(sValue))
            Case "Cent"
                sFormattedData = String.Format(SubstituteTokens("{0:#0.0 ¢; (#0.0 ¢)}", msOtherName, msOther2Name), Val(sValue))
            ' Accounting types read the decimal count from the eleventh character: "Accounting2"
            ' has "2" at index 10. "Accounting" is 10 long and is treated as "0".
            Case "Acco"
                If iTypeLength < 11 Then
                    sFormattedData = GetFormattedDataAccounting(sValue, "0")
                Else
                    sFormattedData = GetFormattedDataAccounting(sValue, sDataType.Substring(10, 1))
                End If
            ' The "%" specifier multiplies by 100, so a stored 0.125 shows as "12.5 %". The four
            ' Per* prefixes differ only in decimal places: one, two, three and four.
            Case "Perc"
                sFormattedData = String.Format("{0:0.0 %}", Val(sValue))
            Case "Perd"
                sFormattedData = String.Format("{0:0.00 %}", Val(sValue))
            Case "Pert"
                sFormattedData = String.Format("{0:0.000 %}", Val(sValue))
            Case "Perq"
                sFormattedData = String.Format("{0:0.0000 %}", Val(sValue))
            Case "Stri"
                sFormattedData = sValue
            Case Else
                sFormattedData = sValue
        End Select

' The error path also lands here, returning whatever sFormattedData held when the error occurred.
L0:
        Return sFormattedData
L33:
        Cursor.Current = Cursors.Default
        RecordError("clsGlobal: getFormattedData " & vbCrLf & Err.Source & vbCrLf & Err.Description, vbCritical)
        GoTo L0
        Resume Next


    End Function

    ''' <summary>
    ''' A value whose magnitude is below Double.Epsilon, which in practice means exactly zero, shows
    ''' as "$ -" after substitution instead of a number. Otherwise the digit picks the decimals,
    ''' e.g. 1234.567 with "1" gives "$ 1,234.6" and -50 with "0" gives "($ 50)". An unrecognised
    ''' digit falls back to whole dollars.
    ''' </summary>
    Private Function GetFormattedDataAccounting(sValue As String, sAccountingNumber As String) As String
        Dim dValue As Double

        dValue = Val(sValue)
        If Math.Abs(dValue) < Double.Epsilon Then
            GetFormattedDataAccounting = SubstituteTokens("$ -", msOtherName, msOther2Name)
        Else
            Select Case sAccountingNumber
                Case "0"
                    GetFormattedDataAccounting = String.Format(SubstituteTokens("{0:$ #,###,##0;($ #,###,##0)}", msOtherName, msOther2Name), dValue)
                Case "1"
                    GetFormattedDataAccounting = String.Format(SubstituteTokens("{0:$ #,###,##0.0;($ #,###,##0.0)}", msOtherName, msOther2Name), dValue)
                Case "2"
                    GetFormattedDataAccounting = String.Format(SubstituteTokens("{0:$ #,###,##0.00;($ #,###,##0.00)}", msOtherName, msOther2Name), dValue)
                Case "3"
                    GetFormattedDataAccounting = String.Format(SubstituteTokens("{0:$ #,###,##0.000;($ #,###,##0.000)}", msOtherName, msOther2Name), dValue)
                Case "4"
                    GetFormattedDataAccounting = String.Format(SubstituteTokens("{0:$ #,###,##0.0000;($ #,###,##0.0000)}", msOtherName, msOther2Name), dValue)
                Case Else
                    GetFormattedDataAccounting = String.Format(SubstituteTokens("{0:$ #,###,##0;($ #,###,##0)}", msOtherName, msOther2Name), dValue)
            End Select
        End If
    End Function

    ''' <summary>
    ''' Lists exactly the prefixes that GetFormattedData formats as numbers, so the two lists must
    ''' change together. Nothing, short names, "Stri" and unknown types align left.
    ''' </summary>
    Public Function DataTypeShouldBeRightAligned(sDataType As String) As Boolean

        If String.IsNullOrEmpty(sDataType) Then
            DataTypeShouldBeRightAligned = False
        ElseIf sDataType.Length < 4 Then
            DataTypeShouldBeRightAligned = False
        Else
            Select Case sDataType.Substring(0, 4) ' first 4 characters of the datatype
                Case "Inte", "Long", "Sing", "Doub", "Treb", "Quad", "Curr", "Doll", "Cent", "Acco", "Perc", "Perd", "Pert", "Perq"
                    DataTypeShouldBeRightAligned = True
                Case Else
                    DataTypeShouldBeRightAligned = False
            End Select
        End If

    End Function

#End Region

#Region "Number Manipulation"

    ''' <summary>
    ''' Passes through top-row digits, the numeric-pad minus key, and editing and navigation keys.
    ''' Every other key becomes Nothing, which is Keys.None. Numeric-pad digit keys are not in the
    ''' list. The cursor is reset to Default on every call, not only on error.
    ''' </summary>
    Public Shared Function NumericKey(keyascii As Keys) As Keys
        Dim eReturn As Keys = Keys.None
        On Error GoTo L1
        Select Case keyascii
            Case Keys.D0 To Keys.D9, Keys.Delete, Keys.Back,
                Keys.Return, Keys.Subtract, Keys.Escape,
                Keys.Execute, Keys.Insert, Keys.Left,
                Keys.Right, Keys.Up, Keys.Down, Keys.Tab
                '-----------------------------------
            Case Else
                'Ignore ALL other key pressed events
                keyascii = Nothing
        End Select
        ' keyascii is passed ByVal, so clearing it above changes only the returned value, not the
        ' caller's variable.
        eReturn = keyascii

L0:
        Cursor.Current = Cursors.Default
        Return eReturn
L1:
        Cursor.Current = Cursors.Default
        RecordError("clsGlobal: NumericKey " & vbCrLf & Err.Source & vbCrLf & Err.Description, vbCritical)
        GoTo L0
        Resume Next
    End Function


    ''' <summary>
    ''' Returns True when the typed character may enter a grid cell that holds either a plain number
    ''' or a formula starting with "=". editSelStart is the caret position and editSelText is the
    ''' selected text, which typing replaces. Any character without a case below, such as a letter
    ''' or space, returns False.
    ''' </summary>
    Public Shared Function NumericKey(key As Char, editText As String, editSelStart As Integer, editSelText As String) As Boolean
        'edit text is the text string in the vsflex edit control before editing

        On Error GoTo L1
        Dim bReturn = False

        Select Case key
            Case "="c
                ' "=" is accepted only for an empty cell, when the whole text is selected and
                ' about to be replaced, or at the start of the text.
                If editText = "" Or editText = editSelText Or editSelStart = 0 Then
                    'Check '=' is the first char entered to an empty cell. Can be ctrl c and paste over selection during editing.
                    bReturn = True
                End If

            Case "+"c, "*"c, "/"c, "("c, ")"c
                ' Min keeps Substring in range for empty text: a length of 0 yields an empty
                ' prefix, which never equals "=". Operators are allowed only inside a formula and
                ' never before its "=".
                If editText.Substring(0, Min(editText.Length, 1)) = "=" And editSelStart <> 0 Then
                    'Unless this is the start of the str
                    bReturn = True
                End If
            Case "-"c
                ' A minus is accepted inside a formula after the "=", or as a leading sign of a
                ' plain number. For example, in "12" it is accepted at caret 0 but rejected at
                ' caret 2.
                If (editText.Substring(0, Min(editText.Length, 1)) = "=" And editSelStart <> 0) Or (editText.Substring(0, Min(editText.Length, 1)) <> "=" And editSelStart = 0) Then
                    'Inside a formula, or a leading minus sign
                    bReturn = True
                End If
            Case "0"c To "9"c, ","c
                bReturn = True

            Case "."c
                ' The text is split on operators into number blocks, and "=" stays part of the
                ' first block. A point is accepted only if the block holding the caret has none
                ' yet.
                Dim sNumber() As String = editText.Split(New Char() {"*"c, "/"c, "("c, ")"c, "+"c, "-"c})
                ' Caret at the end: only the last block matters. For "=1.5+2" the last block "2"
                ' has no point, so it is accepted.
                If editSelStart = editText.Length Then
                    'This is the end of the string, check the last number in the array
                    If Not sNumber(sNumber.Length - 1).Contains(".") Then
                        bReturn = True
                    End If
                Else
                    'Find which number the cursor sits in
                    If editText = editSelText Then
                        bReturn = True
                    ElseIf editSelStart = 0 And editText.Substring(0, Min(editText.Length, 1)) = "=" Then
                        Exit Select
                    Else
                        ' The loop adds each block's length plus one for the operator after it
                        ' until the total passes the caret. For "=1.5+2" with caret 2 the first
                        ' step gives 5, so the block "=1.5" is chosen and, since it already holds
                        ' a point, the key is rejected.
                        Dim numberCount = 0
                        Dim editselstartAccumulator = 0
                        While editselstartAccumulator <= editSelStart
                            editselstartAccumulator = editselstartAccumulator + sNumber(numberCount).Length + 1
                            numberCount += 1
                        End While
                        'Check if selected number contains a . and does not have one selected
                        If Not sNumber(numberCount - 1).Contains(".") Then
                            bReturn = True
                        End If
                    End If
                End If

            Case ChrW(3), ChrW(8), ChrW(22), ChrW(24), ChrW(127)
                'Ctrl+C, Backspace, Ctrl+V, Ctrl+X and Delete are always possible. Can paste over selection during editing.
                bReturn = True

        End Select
L0:
        Cursor.Current = Cursors.Default
        Return bReturn
L1:
        Cursor.Current = Cursors.Default
        RecordError("clsGlobal: NumericKey " & vbCrLf & Err.Source & vbCrLf & Err.Description, vbCritical)
        GoTo L0
        Resume Next
    End Function

    ''' <summary>
    ''' Normalises decimal points block by block, with blocks separated by the operators * / ( ) +
    ''' -. A point that starts a block gets a "0" before it, and any second point in a block is
    ''' removed. For example ".5+1.2.3" becomes "0.5+1.23". "=" is not a separator, so "=.5" is left
    ''' as it is. The function name holds the working string, so an error returns the text as far as
    ''' it was processed.
    ''' </summary>
    Public Shared Function RemoveExtraDecimals(text As String) As String
        'Add a zero to the left of a leading decimal point and remove extra decimal points from each number

        On Error GoTo L1
        RemoveExtraDecimals = text
        Dim clearArea As Boolean = True
        Dim foundDecimal As Boolean = False
        Dim idx = 0

        While idx < RemoveExtraDecimals.Length

            If ("*/()+-").Contains(RemoveExtraDecimals.Substring(idx, 1)) Then
                clearArea = True
                foundDecimal = False   'Each block can have one decimal point
            Else
                If RemoveExtraDecimals.Substring(idx, 1) = "." And clearArea Then
                    ' After the insert, idx still points at the new "0". The next pass lands on
                    ' the point with clearArea False, which records it as the block's one decimal
                    ' point.
                    RemoveExtraDecimals = RemoveExtraDecimals.Insert(idx, "0")
                ElseIf RemoveExtraDecimals.Substring(idx, 1) = "." Then
                    If foundDecimal Then
                        RemoveExtraDecimals = RemoveExtraDecimals.Remove(idx, 1)
                        ' Stepping back after a removal makes the next increment revisit the same
                        ' index, which now holds the character that followed the removed point.
                        idx = idx - 1
                    Else
                        foundDecimal = True
                    End If
                End If
                clearArea = False
            End If
            idx = idx + 1

        End While
L0:
        Cursor.Current = Cursors.Default
        Exit Function
L1:
        Cursor.Current = Cursors.Default
        RecordError("clsGlobal: RemoveExtraDecimals " & vbCrLf & Err.Source & vbCrLf & Err.Description, vbCritical)
        GoTo L0
        Resume Next

    End Function


    'selects all text in a textbox
    Public Shared Sub Seltext(Optional ByRef oControl As TextBox = Nothing)
        On Error GoTo L1
        If oControl Is Nothing Then Exit Sub
        oControl.SelectAll()
L0:
        Cursor.Current = Cursors.Default
        Exit Sub
L1:
        Cursor.Current = Cursors.Default
        RecordError("clsGlobal: Seltext " & vbCrLf & Err.Source & vbCrLf & Err.Description, vbCritical)
        GoTo L0
        Resume Next
    End Sub

#End Region

#Region "Misc Form Functions"

    ''' <summary>
    ''' Doubles every single quote so the value can sit inside a quoted SQL or ADO Find literal,
    ''' e.g. "O'Neil" becomes "O''Neil". SetHelpText uses it to quote control tags in its Find
    ''' criteria.
    ''' </summary>
    Public Shared Function BuildSQLString(varparam As String) As String

        Dim sReturn = String.Empty
        On Error GoTo L0
        If VarType(varparam) = vbString Then
            sReturn = varparam.Replace("'", "''")
        Else
            sReturn = varparam
        End If

L0:
        Return sReturn
        Cursor.Current = Cursors.Default
        RecordError("clsGlobal: BuildSQLString " & vbCrLf & Err.Source & vbCrLf & Err.Description, vbCritical)
        Resume Next
    End Function

    ''' <summary>
    ''' Returns the chosen path, or an empty string when the user cancels. Errors jump straight to
    ''' L0, returning whatever sReturn held.
    ''' </summary>
    Public Shared Function SaveDialog(sFilter As String, sTitle As String,
           sInitDir As String) As String

        Dim sReturn = String.Empty
        Dim lbDialogResult = DialogResult.Cancel
        On Error GoTo L0
        Dim ofdFileSave As New SaveFileDialog
        ofdFileSave.Filter = sFilter
        ofdFileSave.Title = sTitle
        ofdFileSave.InitialDirectory = sInitDir
        lbDialogResult = ofdFileSave.ShowDialog()

        If lbDialogResult = DialogResult.OK Then sReturn = ofdFileSave.FileName

L0:
        Return sReturn
        Cursor.Current = Cursors.Default
        RecordError("clsGlobal: saveDialog " & vbCrLf & Err.Source & vbCrLf & Err.Description, vbCritical)
        Resume Next
    End Function

    ''' <summary>
    ''' Single-file selection only. Cancel or an error gives an empty string.
    ''' </summary>
    Public Shared Function OpenDialog(sFilter As String, sTitle As String,
          sInitDir As String) As String

        Dim sReturn = String.Empty
        Dim lbDialogResult = DialogResult.Cancel
        On Error GoTo L0
        Dim ofdFileOpen As New OpenFileDialog
        ofdFileOpen.Filter = sFilter
        ofdFileOpen.Title = sTitle
        ofdFileOpen.InitialDirectory = sInitDir
        ofdFileOpen.Multiselect = False
        lbDialogResult = ofdFileOpen.ShowDialog()

        If lbDialogResult = DialogResult.OK Then sReturn = ofdFileOpen.FileName
L0:
        Return sReturn
        Cursor.Current = Cursors.Default
        RecordError("clsGlobal: OpenDialog " & vbCrLf & Err.Source & vbCrLf & Err.Description, vbCritical)
        Resume Next
    End Function

#End Region

#End Region

#End Region
#End Region
#Region "Instance"

#Region "Wrapper Data and Properties"

    ''' <summary>
    ''' Set by GetTokenExchangeTable to the locale's symbol plus a trailing space, e.g. "R ".
    ''' FixedFormat compares input against it to strip the symbol, so it stays empty until the token
    ''' table is loaded.
    ''' </summary>
    Private GsCurrencySymbol As String = ""
    Public GsCommand As String = ""
    ''' <summary>
    ''' Hold the names passed to the most recent SubstituteTokens call. GetFormattedData passes them
    ''' back in, so formatting uses whatever names that call last set.
    ''' </summary>
    Private msOtherName As String = ""
    Private msOther2Name As String = ""
    ''' <summary>
    ''' Loaded and detached from the connection by GetTokenExchangeTable. SubstituteTokens changes
    ''' its Filter on every call, and that filter stays in place afterwards.
    ''' </summary>
    Private mRsTokenTable As ADOR.Recordset
    Private mobjProgressBar As System.Windows.Forms.ProgressBar
    Private mobjStatusBar As System.Windows.Forms.StatusStrip
    Private mbCancelRollover As Boolean
    Private mbInCalculations As Boolean
    Private mbGodMode As Boolean
    Private mbGotServerTime As Boolean
    Private mbSynchroniseCancel As Boolean
    Private mobjADOGlobalConn As ADODB.Connection 'GlobalAdo
    Private mobjSettings As ClsSettings
    Private msColumnSizingToolTip As String = ""

    ''' <summary>
    ''' ProgressBar and PgProgressBar read and write the same field, so setting either one replaces
    ''' the other.
    ''' </summary>
    Public Property ProgressBar As System.Windows.Forms.ProgressBar
        Set(ByVal Value As System.Windows.Forms.ProgressBar)
            mobjProgressBar = Value
        End Set
        Get
            Return mobjProgressBar
        End Get
    End Property

    Public Property PgProgressBar As System.Windows.Forms.ProgressBar
        Set(ByVal Value As System.Windows.Forms.ProgressBar)
            mobjProgressBar = Value
        End Set
        Get
            Return mobjProgressBar
        End Get
    End Property

    ''' <summary>
    ''' StatusBar and SbStatus share one field in the same way as the two progress bar properties.
    ''' </summary>
    Public Property StatusBar As System.Windows.Forms.StatusStrip 'StatusBar
        Set(ByVal Value As System.Windows.Forms.StatusStrip)
            mobjStatusBar = Value
        End Set
        Get
            Return mobjStatusBar
        End Get
    End Property

    Public Property SbStatus As System.Windows.Forms.StatusStrip
        Set(ByVal Value As System.Windows.Forms.StatusStrip)
            mobjStatusBar = Value
        End Set
        Get
            Return mobjStatusBar
        End Get
    End Property

    Public Property InCalculations As Boolean
        Set(ByVal Value As Boolean)
            mbInCalculations = Value
        End Set
        Get
            Return mbInCalculations
        End Get
    End Property

    Public Property CancelRollover As Boolean
        Set(ByVal Value As Boolean)
            mbCancelRollover = Value
        End Set
        Get
            Return mbCancelRollover
        End Get
    End Property

    Public Property GodMode As Boolean
        Set(ByVal Value As Boolean)
            mbGodMode = Value
        End Set
        Get
            Return mbGodMode
        End Get
    End Property

    ''' <summary>
    ''' Controls whether GetServerTime queries the database. Setting it to False makes the next read
    ''' fetch the client adjustment again.
    ''' </summary>
    Public Property GotServerTime As Boolean
        Set
            mbGotServerTime = Value
        End Set
        Get
            Return mbGotServerTime
        End Get
    End Property

    Public Property SynchroniseCancel As Boolean
        Set
            mbSynchroniseCancel = Value
        End Set
        Get
            Return mbSynchroniseCancel
        End Get
    End Property
    ''' <summary>
    ''' Every query in this class runs through this connection. Replacing it does not reload
    ''' recordsets that are already cached.
    ''' </summary>
    Public Property ADOGlobalConn As ADODB.Connection 'GLobalADO
        Set
            mobjADOGlobalConn = value
        End Set
        Get
            Return mobjADOGlobalConn
        End Get
    End Property

    ''' <summary>
    ''' Created and loaded in the constructor. There is no setter, so the instance keeps that one
    ''' settings object.
    ''' </summary>
    Public ReadOnly Property Settings As ClsSettings
        Get
            Return mobjSettings
        End Get
    End Property

    Private msAppPath As String = ""
    Private msAppTitle As String = ""

    ''' <summary>
    ''' GetPicture adds "\" after this value, so it is expected without a trailing backslash.
    ''' </summary>
    Public Property AppPath As String
        Set
            msAppPath = value
        End Set
        Get
            Return msAppPath
        End Get
    End Property

    Public Property AppTitle As String
        Set
            msAppTitle = value
        End Set
        Get
            Return msAppTitle
        End Get
    End Property

    Public Property ColumnSizingToolTip As String
        Set(ByVal Value As String)
            msColumnSizingToolTip = Value
        End Set
        Get
            Return msColumnSizingToolTip
        End Get
    End Property

    ''' <summary>
    ''' Exposes the locale recordset that LoadStaticData and FetchConstant fill. Assigning one from
    ''' outside replaces the cache that FetchConstant reuses.
    ''' </summary>
    Public Property RSLocale As ADODB.Recordset
        Set(ByVal Value As ADODB.Recordset)
            mRsLocale = Value
        End Set
        Get
            Return mRsLocale
        End Get
    End Property

    ''' <summary>
    ''' The dynamic-field recordsets are filled by LoadStaticData (fields and dependencies) and
    ''' LoadDynamicFieldYearValues (year and month values). These properties give callers access to
    ''' the same cached objects.
    ''' </summary>
    Public Property RSDynamicField As ADODB.Recordset
        Set(ByVal Value As ADODB.Recordset)
            mRsDynamicField = Value
        End Set
        Get
            Return mRsDynamicField
        End Get
    End Property

    Public Property RSDynamicFieldYear As ADODB.Recordset
        Set(ByVal Value As ADODB.Recordset)
            mRsDynamicFieldYear = Value
        End Set
        Get
            Return mRsDynamicFieldYear
        End Get
    End Property

    Public Property RSDynamicFieldDependancy As ADODB.Recordset
        Set(ByVal Value As ADODB.Recordset)
            mrsDynamicFieldDependancy = Value
        End Set
        Get
            Return mrsDynamicFieldDependancy
        End Get
    End Property

    Public Property RSDynamicFieldMonth As ADODB.Recordset
        Set(ByVal Value As ADODB.Recordset)
            mRsDynamicFieldMonth = Value
        End Set
        Get
            Return mRsDynamicFieldMonth
        End Get
    End Property

#End Region

    Private mRsLocale As ADODB.Recordset
    Private mRsDynamicField As ADODB.Recordset
    Private mRsDynamicFieldYear As ADODB.Recordset
    Private mrsDynamicFieldDependancy As ADODB.Recordset
    Private mRsDynamicFieldMonth As ADODB.Recordset

    ''' <summary>
    ''' Filled on first use by either SetHelpText overload or by SetColSizingHelpText, then detached
    ''' from the connection. Later lookups search the in-memory rows without querying again.
    ''' </summary>
    Private mrsHelpText As ADOR.Recordset

    'Field Names
    Private Const C_RSFldHelpTxt As String = "Help Text"

#End Region

    ''' <summary>
    ''' Settings are created and loaded before the instance is published through GlobalObj, so code
    ''' that reaches the instance that way sees settings already read. The connection object is
    ''' created but not opened here. If an error occurs, it is logged and the instance may be left
    ''' partly built.
    ''' </summary>
    Public Sub New()
        On Error GoTo L0

        mobjSettings = New ClsSettings
        mobjADOGlobalConn = New ADODB.Connection
        'Read the setting.xml
        mobjSettings.Load()
        'Set the public global variable
        GlobalObj = Me

        Exit Sub
L0:
        Cursor.Current = Cursors.Default
        RecordError("clsGlobal: Initialize " & vbCrLf & Err.Source & vbCrLf & Err.Description, vbCritical)
        Exit Sub
        Resume Next


    End Sub


#Region "Static Data Methods"


    ''' <summary>
    ''' Applies only the balloon style and the long display delay. It sets no text, unlike the
    ''' overloads that read the database.
    ''' </summary>
    Public Sub SetHelpText(ByRef oTT As ToolTip)
        oTT.IsBalloon = True
        oTT.AutoPopDelay = 500000000 'approximately 6 days
    End Sub
    ''' <summary>
    ''' Gets the tool tip text from the DB for each tagged control and, if given, applies the translations.
    ''' </summary>
    ''' <param name="frm">The form whose controls will be examined for tool tip text.</param>
    ''' <param name="oTT">The tool tip, once created, to set the text against.</param>
    ''' <param name="engSpanTranslations">When translating from English into some other language
    ''' this should be used in the form of <c>engSpanTranslations.Add("TO BE TRANSLATED", "TRANSLATION")</c>.
    ''' The dictionary uses English for the key and translation for the value.</param>
    ''' <remarks></remarks>
    Public Sub SetHelpText(ByRef frm As Form, ByRef oTT As ToolTip, Optional engSpanTranslations As Dictionary(Of String, String) = Nothing)
        ' With Resume Next, a failure for one control, such as a missing column, does not stop the
        ' loop. Execution continues with the following statement.
        On Error Resume Next
        Dim oControl As Control
        Dim strHelpTxt As String
        Dim objControlWalker As ClsControlWalker

        ' Loaded once and then disconnected by clearing ActiveConnection, so repeated calls for
        ' many forms reuse the same rows.
        If mrsHelpText Is Nothing Then
            mrsHelpText = New ADOR.Recordset
            mrsHelpText.Open("Select * FROM HELPTEXT ", mobjADOGlobalConn, ADOR.CursorTypeEnum.adOpenDynamic, ADOR.LockTypeEnum.adLockReadOnly)
            mrsHelpText.ActiveConnection = Nothing
        End If

        objControlWalker = New ClsControlWalker(frm)



        With oTT
            .IsBalloon = True
            .AutoPopDelay = 500000000 'approximately 6 days
            If Not objControlWalker Is Nothing Then
                ' The walker supplies the form's controls. Only controls with a non-empty Tag are
                ' looked up, matching the Tag against the Description column.
                For Each oControl In objControlWalker.Controls
                    'UPGRADE_WARNING: Couldn't resolve default property of object oControl.Tag. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D"'
                    If oControl.Tag > "" Then
                        ' Find searches forward from the current row and leaves EOF on no match,
                        ' so the cursor must go back to the first row before each lookup.
                        mrsHelpText.MoveFirst()
                        mrsHelpText.Find("Description='" & BuildSQLString(oControl.Tag) & "'")
                        If Not mrsHelpText.EOF Then
                            ' Appending "" turns a database Null into an empty string before the
                            ' text checks below.
                            strHelpTxt = mrsHelpText.Fields(C_RSFldHelpTxt).Value & ""
                            ' Comparing with Nothing in VB string equality is the same as
                            ' comparing with "", so empty help text skips translation and
                            ' splitting.
                            If Not strHelpTxt = Nothing Then
                                If engSpanTranslations IsNot Nothing Then
                                    ' A translation applies only when the whole help text equals
                                    ' the English key. There is no partial or word-level
                                    ' replacement.
                                    For Each pair In engSpanTranslations
                                        If strHelpTxt = pair.Key Then strHelpTxt = pair.Value
                                    Next
                                End If
                                ' Long text is broken into lines of about 70 characters by
                                ' SplitToolTip. Text of 75 characters or fewer stays on one line.
                                If strHelpTxt.Length > 75 Then
                                    strHelpTxt = ClsGlobal.SplitToolTip(strHelpTxt)
                                End If
                            End If
                            If TypeName(oControl) = "Label" Then
                                .SetToolTip(oControl, strHelpTxt)
                            Else
                                .SetToolTip(oControl, strHelpTxt)
                            End If
                        End If
                    End If
                Next
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same lookup as the Form overload but walks a UserControl's children. Any change to one
    ''' overload should also be made in the other.
    ''' </summary>
    Public Sub SetHelpText(ByRef uc As UserControl, ByRef oTT As ToolTip, Optional engSpanTranslations As Dictionary(Of String, String) = Nothing)
        On Error Resume Next
        Dim oControl As Control
        Dim strHelpTxt As String
        Dim objControlWalker As ClsControlWalker

        If mrsHelpText Is Nothing Then
            mrsHelpText = New ADOR.Recordset
            mrsHelpText.Open("Select * FROM HELPTEXT ", mobjADOGlobalConn, ADOR.CursorTypeEnum.adOpenDynamic, ADOR.LockTypeEnum.adLockReadOnly)
            mrsHelpText.ActiveConnection = Nothing
        End If

        objControlWalker = New ClsControlWalker(uc)

        With oTT
            .IsBalloon = True
            .AutoPopDelay = 500000000 'approximately 6 days
            If Not objControlWalker Is Nothing Then
                For Each oControl In objControlWalker.Controls
                    'UPGRADE_WARNING: Couldn't resolve default property of object oControl.Tag. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D"'
                    If oControl.Tag > "" Then
                        mrsHelpText.MoveFirst()
                        mrsHelpText.Find("Description='" & BuildSQLString(oControl.Tag) & "'")
                        If Not mrsHelpText.EOF Then
                            strHelpTxt = mrsHelpText.Fields(C_RSFldHelpTxt).Value & ""
                            If Not strHelpTxt = Nothing Then
                                If engSpanTranslations IsNot Nothing Then
                                    For Each pair In engSpanTranslations
                                        If strHelpTxt = pair.Key Then strHelpTxt = pair.Value
                                    Next
                                End If
                                If strHelpTxt.Length > 75 Then
                                    strHelpTxt = ClsGlobal.SplitToolTip(strHelpTxt)
                                End If
                            End If
                            If TypeName(oControl) = "Label" Then
                                .SetToolTip(oControl, strHelpTxt)
                            Else
                                .SetToolTip(oControl, strHelpTxt)
                            End If
                        End If
                    End If
                Next
            End If
        End With

    End Sub

    ''' <summary>
    ''' Restores column widths saved by SaveGrid. The default file is Grids\Grid_&lt;grid
    ''' name&gt;&lt;sIndex&gt;.xml under the application data folder. When the file is absent the
    ''' grid is left unchanged.
    ''' </summary>
    Public Shared Sub LoadGrid(ByRef vsflexgrid1 As C1FlexGridClassic, Optional sIndex As String = "", Optional filename As String = "")

        Dim oCursor As Cursor
        Dim xmlr As XmlTextReader = Nothing

        On Error GoTo L1


        oCursor = Cursor.Current

        If filename = "" Then filename = GetAppDataPath() & "Grids\Grid_" & vsflexgrid1.Name & sIndex & ".xml"

        If Dir(filename) > "" Then
            xmlr = New XmlTextReader(filename)
            ' With no resolver, the reader does not fetch external resources that the XML refers
            ' to.
            xmlr.XmlResolver = Nothing

            ' The two reads move past the XML declaration onto the root "grid" element. The loop
            ' then reads one node at a time, which works because SaveGrid writes no whitespace
            ' between elements.
            xmlr.Read()
            xmlr.Read()

            While Not xmlr.EOF
                xmlr.Read()
                ' Reading stops at the first node without an index, such as the closing grid
                ' element, or at a column the grid does not have. A grid with fewer columns than
                ' the file keeps only the widths that fit.
                If xmlr.GetAttribute("index") Is Nothing Or CInt(xmlr.GetAttribute("index")) >= vsflexgrid1.Cols Then
                    Exit While
                Else
                    vsflexgrid1.ColWidth(CInt(xmlr.GetAttribute("index"))) = CInt(xmlr.GetAttribute("width"))
                End If
            End While

            xmlr.Close()
        End If
L0:
        Cursor.Current = oCursor
        Exit Sub
L1:
        Cursor.Current = Cursors.Default
        ' The reader is closed on error as well, so the file is not left open.
        If xmlr IsNot Nothing Then xmlr.Close()
        RecordError("clsGlobal: Loadgrid " & vbCrLf & Err.Source & vbCrLf & Err.Description, vbCritical)
        GoTo L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Writes one "col" element per column with its index and width under a single "grid" root,
    ''' overwriting any earlier file. The default path rule matches LoadGrid, so both must change
    ''' together.
    ''' </summary>
    Public Shared Sub SaveGrid(vsflexgrid1 As C1FlexGridClassic, Optional sIndex As String = "", Optional filename As String = "")

        Dim xmlw As XmlTextWriter

        On Error GoTo L3
        If filename = "" Then filename = GetAppDataPath() & "Grids\Grid_" & vsflexgrid1.Name & sIndex & ".xml"

        ' Passing Nothing as the encoding gives UTF-8. The default no-indent formatting keeps
        ' elements back to back, which LoadGrid's node-by-node reading relies on.
        xmlw = New XmlTextWriter(filename, Nothing)
        xmlw.WriteStartDocument()
        xmlw.WriteStartElement("grid")

        For i2 = 0 To vsflexgrid1.Cols - 1
            xmlw.WriteStartElement("col")
            xmlw.WriteStartAttribute("index")
            xmlw.WriteValue(i2)
            xmlw.WriteEndAttribute()

            xmlw.WriteStartAttribute("width")
            xmlw.WriteValue(vsflexgrid1.ColWidth(i2))
            xmlw.WriteEndAttribute()
            xmlw.WriteEndElement()
        Next

        'End of home level grid element
        xmlw.WriteEndElement()
        xmlw.WriteEndDocument()

        xmlw.Flush()
        xmlw.Close()
        Exit Sub

L1:
        Cursor.Current = Cursors.Default
        RecordError("clsGlobal: SaveGrid " & vbCrLf & Err.Source & vbCrLf & Err.Description, vbCritical)
        Exit Sub
        Resume Next
L3:
    End Sub

    ''' <summary>
    ''' Caches the static data for the open connection: the DynamicField table, field dependencies
    ''' from a stored procedure, the locale row for Settings.Locality, and licence values from the
    ''' Settings table copied into Settings. An error at any step skips the remaining steps. For
    ''' example, a failing Locale_Get leaves the licence values unread.
    ''' </summary>
    Public Sub LoadStaticData()

        On Error GoTo L0

        'Get the dynamic fields
        mRsDynamicField = New ADODB.Recordset
        mRsDynamicField.Open("DynamicField", mobjADOGlobalConn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly, ADODB.CommandTypeEnum.adCmdTable)

        mRsDynamicFieldDependancy = New ADODB.Recordset
        mRsDynamicFieldDependancy.Open("DynamicFieldDependancy_Get", mobjADOGlobalConn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly, ADODB.CommandTypeEnum.adCmdStoredProc) 'LOADED IN CLASS

        'USE THE LOCALITY STORED ON THE SYSTEM SETTINGS
        Dim adoCmd As New ADODB.Command
        adoCmd.ActiveConnection = mobjADOGlobalConn
        adoCmd.CommandText = "Locale_Get"

        ' The stored procedure's single parameter is the locality from the settings file loaded in
        ' the constructor, so the constructor must have run first.
        mRsLocale = adoCmd.Execute(, New Object() {Settings.Locality})
        adoCmd = Nothing

        'Load any variable static nonlocality specific data here (not callisto, pricing or trend)
        Dim rs As New ADODB.Recordset
        rs.Open("Select * From Settings", ADOGlobalConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

        ' An empty Settings table leaves every licence value at whatever Settings already held.
        If Not rs.EOF Then

            rs.Find("Description='DAYS_PER_ANNUALREPORT_LICENSE'")
            If Not rs.EOF Then Settings.DAYS_PER_ANNUALREPORT_LICENSE = rs.Fields("Value").Value & ""

            ' Each Find starts again from the first row, because a failed Find leaves the cursor
            ' at EOF and a later search would find nothing.
            rs.MoveFirst()
            rs.Find("Description='DAYS_PER_UPGRADETOPHYSICAL_LICENSE'")
            If Not rs.EOF Then Settings.DAYS_PER_UPGRADETOPHYSICAL_LICENSE = rs.Fields("Value").Value & ""

            rs.MoveFirst()
            rs.Find("Description='FREE_AREAS_PER_LICENSE'")
            If Not rs.EOF Then Settings.FREE_AREAS_PER_LICENSE = rs.Fields("Value").Value & ""

            rs.MoveFirst()
            rs.Find("Description='MONTHS_PER_LICENSE'")
            If Not rs.EOF Then Settings.MONTHS_PER_LICENSE = rs.Fields("Value").Value & ""

            rs.MoveFirst()
            rs.Find("Description='MONTHS_THAT_UPGRADE_ALLOWED'")
            If Not rs.EOF Then Settings.MONTHS_THAT_UPGRADE_ALLOWED = rs.Fields("Value").Value & ""

        End If
        rs = Nothing

        'Clear the translations static objects
        TranslationHelper.ClearTranslations()
        Exit Sub
L0:
        RecordError(Err.Description & vbCrLf & "Source: " & "LoadStaticData " & Err.Source, vbCritical)
        Exit Sub
        Resume Next
    End Sub


    ''' <summary>
    ''' Drops only the locale, dynamic-field and month references, without closing them. The year,
    ''' dependency, token and help-text recordsets stay cached. UnloadAll is the call that closes
    ''' and clears everything.
    ''' </summary>
    Public Sub UnloadStaticData()
        On Error GoTo L0
        mRsLocale = Nothing
        mRsDynamicField = Nothing
        mRsDynamicFieldMonth = Nothing
        Exit Sub
L0:
        RecordError(Err.Description & vbCrLf & "Source: " & "UnloadStaticData " & Err.Source, vbCritical)
        Exit Sub
        Resume Next
    End Sub

    ''' <summary>
    ''' Resolves a display constant. Text that parses as a number in the current culture is returned
    ''' unchanged, e.g. "12.5". Empty text returns empty. Text starting with "&lt;" returns what
    ''' follows the first "&gt;". Any other text is used as a column name in the locale recordset,
    ''' and that column's value is returned. The locale recordset is fetched again when it is not
    ''' open, has no rows, or belongs to a different locale than sLocaleId.
    ''' </summary>
    Public Function FetchConstant(ByVal sConstant As String, ByVal sLocaleId As String) As String
        Dim iTmp As Integer

        FetchConstant = String.Empty
        On Error GoTo L1
        Dim num As Double
        If Double.TryParse(sConstant,
            Globalization.NumberStyles.Number,
            Globalization.CultureInfo.CurrentCulture.NumberFormat, num) Then
            FetchConstant = sConstant
        Else
            If sConstant > "" Then

                With mRsLocale
                    ' State 1 is adStateOpen. Anything else means the cached recordset cannot be
                    ' read, so it is replaced.
                    If .State <> 1 Then
                        mRsLocale = Nothing
                        With New ADODB.Command
                            .CommandText = "Locale_Get"
                            .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                            .ActiveConnection = ADOGlobalConn
                            mRsLocale = .Execute(, New Object() {sLocaleId})
                        End With
                    ElseIf .EOF And .BOF Then
                        With New ADODB.Command
                            .CommandText = "Locale_Get"
                            .ActiveConnection = ADOGlobalConn
                            mRsLocale = .Execute(, New Object() {sLocaleId})
                        End With
                    ' Switching between locales on alternate calls reloads the recordset every
                    ' time.
                    ElseIf .Fields("Locale.Name").Value <> sLocaleId Then
                        .Close()
                        mRsLocale = Nothing
                        With New ADODB.Command
                            .CommandText = "Locale_Get"
                            .ActiveConnection = ADOGlobalConn
                            mRsLocale = .Execute(, New Object() {sLocaleId})
                        End With
                    End If
                End With

                With mRsLocale
                    ' When the locale has no row, the constant comes back exactly as passed.
                    If .EOF And .BOF Then
                        'Return constant as per passed if locale has no value or if locate not found
                        FetchConstant = sConstant
                    Else
                        If sConstant.StartsWith("<") Then
                            'Find the closing bracket
                            iTmp = 1
                            While iTmp <= sConstant.Length
                                If sConstant.Substring(iTmp - 1, 1) <> ">" Then
                                    iTmp = iTmp + 1
                                Else
                                    Exit While
                                End If
                            End While

                            If iTmp < sConstant.Length Then
                                'Return the part of the string after the closing bracket
                                FetchConstant = sConstant.Substring(iTmp)
                            End If
                        Else

                            ' The trimmed constant must name a column of the locale row. An
                            ' unknown name raises an error, which is logged, and the empty initial
                            ' value is returned.
                            FetchConstant = .Fields(sConstant.Trim).Value & ""
                        End If
                        .MoveFirst()
                    End If
                End With
            End If
        End If

L0:
        Exit Function
L1:

        RecordError(Err.Description & vbCrLf & "Source: " & "FetchConstant " & Err.Source, vbCritical)
        GoTo L0
        Resume Next
    End Function


    ''' <summary>
    ''' Loads the dynamic field values for one year, yearly and monthly. iYearId is an Integer, so
    ''' only digits enter the SQL text. Batch-optimistic locking lets edits be held locally and sent
    ''' later as a batch.
    ''' </summary>
    Public Sub LoadDynamicFieldYearValues(iYearId As Integer)

        On Error GoTo L0

        'Up to year field values for the year currently selected
        mRsDynamicFieldYear = New ADODB.Recordset
        mRsDynamicFieldYear.Open("Select * From DynamicFieldYEAR Where YearId=" & iYearId, mobjADOGlobalConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic, ADODB.CommandTypeEnum.adCmdText)
        ' The Optimize property asks ADO to build an index on the field, which speeds later Find
        ' and Filter calls on that column.
        mRsDynamicFieldYear.Fields("DynamicFieldID").Properties("Optimize").Value = True

        mRsDynamicFieldMonth = New ADODB.Recordset
        mRsDynamicFieldMonth.Open("Select dfym.* " &
            "From DynamicFieldYEARMonth dfym " &
            "Inner Join DynamicFieldYEAR_MONTH_GETValuesBYYEAR on dfym.ID = DynamicFieldYEAR_MONTH_GETValuesBYYEAR.ID " &
            "Where YearId=" & iYearId, mobjADOGlobalConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic, ADODB.CommandTypeEnum.adCmdText)
        mRsDynamicFieldMonth.Fields("DynamicFieldYearID").Properties("Optimize").Value = True
        Exit Sub
L0:
        RecordError(Err.Description & vbCrLf & "Source: " & "LoadDynamicFieldYearValues " & Err.Source, vbCritical)
        Exit Sub
        Resume Next
    End Sub

    ''' <summary>
    ''' Delegates with stock type 0, which equals neither estOther nor estOther2.
    ''' </summary>
    Public Function SubstituteTokens(ByVal sTokenedStr As String, sOtherName As String,
            sOther2Name As String) As String
        Return SubstituteTokens(sTokenedStr, sOtherName, sOther2Name, 0)
    End Function

    ''' <summary>
    ''' Fills placeholders in display text. &lt;o1&gt; and &lt;o2&gt; take the two names, and
    ''' &lt;O1&gt; and &lt;O2&gt; take them upper-cased, so "&lt;o1&gt; per &lt;O2&gt;" with "Goats"
    ''' and "Deer" gives "Goats per DEER". If a token table is loaded, CalculationId=2 rows are then
    ''' applied to every call, and CalculationId=3 rows only for the matching stock type. Without a
    ''' token table only the placeholders change.
    ''' </summary>
    Public Function SubstituteTokens(ByVal sTokenedStr As String, ByVal sOtherName As String,
            ByVal sOther2Name As String, ByVal iStockTypeId As Integer) As String
        msOtherName = sOtherName
        msOther2Name = sOther2Name
        sTokenedStr = sTokenedStr.Replace("<o1>", sOtherName).
                                  Replace("<o2>", sOther2Name).
                                  Replace("<O1>", sOtherName.ToUpper).
                                  Replace("<O2>", sOther2Name.ToUpper)

        If Not mRsTokenTable Is Nothing Then

            With mRsTokenTable
                ' The Filter is set on the shared cached recordset and stays in place after the
                ' call.
                .Filter = "CalculationId=2"
                ' MoveFirst is skipped on an empty filtered set, where it would raise an error.
                If Not (.EOF And .BOF) Then
                    .MoveFirst()
                End If
                While Not .EOF
                    ' Rows are applied in recordset order with case-sensitive Replace, so a later
                    ' row sees the text produced by earlier rows.
                    sTokenedStr = sTokenedStr.Replace(.Fields("Token").Value, .Fields("TextToSubstitute").Value)
                    .MoveNext()
                End While


                .Filter = "CalculationId=3"
                If Not (.EOF And .BOF) Then
                    .MoveFirst()
                End If
                While Not .EOF
                    If sTokenedStr.IndexOf(.Fields("Token").Value) >= 0 Then
                        ' Any stock type other than estOther and estOther2, including the 0 passed by
                        ' the three-argument overload, never applies these rows. A row applies only
                        ' when its locale equals the matching name or is "Default".
                        If (iStockTypeId = EstStockType.estOther _
                            And Not .Fields("IsOther2").Value) Then
                            If .Fields("Locale").Value = msOtherName Or .Fields("Locale").Value = "Default" Then
                                sTokenedStr = sTokenedStr.Replace(.Fields("Token").Value, .Fields("TextToSubstitute").Value)
                            End If
                        ElseIf (iStockTypeId = EstStockType.estOther2 _
                            And .Fields("IsOther2").Value) Then
                            If .Fields("Locale").Value = msOther2Name Or .Fields("Locale").Value = "Default" Then
                                sTokenedStr = sTokenedStr.Replace(.Fields("Token").Value, .Fields("TextToSubstitute").Value)
                            End If
                        End If
                    End If
                    .MoveNext()
                End While
            End With
        End If

        SubstituteTokens = sTokenedStr

    End Function

    ''' <summary>
    ''' Runs GetSubstituteTokens for the locale and the two names and keeps the result as the token
    ''' table used by SubstituteTokens. It also records the currency symbol: the second column of
    ''' the row whose first column is "$", plus a space. Both the empty-result warning and the later
    ''' reads assume Execute returned a recordset.
    ''' </summary>
    Public Sub GetTokenExchangeTable(ByVal sLocaleId As String, sOtherName As String, sOther2Name As String)
        Dim adoCmd As New ADODB.Command

        With adoCmd
            .ActiveConnection = ADOGlobalConn
            .CommandText = "GetSubstituteTokens"
            .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
            mRsTokenTable = .Execute(, New Object() {sLocaleId, sOtherName, sOther2Name})
        End With
        adoCmd = Nothing
        ' The warning is informational only. The method carries on with an empty table.
        If mRsTokenTable.EOF Then MessageBox.Show("no substitution tokens", Application.ProductName)

        If Not mRsTokenTable Is Nothing Then
            With mRsTokenTable
                If Not (.EOF And .BOF) Then
                    .MoveFirst()
                End If
                While Not .EOF
                    If CStr(.Fields(0).Value) = "$" Then
                        'Retrieve the currency symbol
                        GsCurrencySymbol = CStr(.Fields(1).Value) & " "
                        'No need to look further
                        .MoveLast()
                    End If
                    .MoveNext()
                End While
            End With
        End If

        ' Detaching from the connection leaves SubstituteTokens working on these rows in memory
        ' alone.
        mRsTokenTable.ActiveConnection = Nothing

    End Sub

    ''' <summary>
    ''' Turns displayed currency text back into a plain number with five decimals, where parentheses
    ''' mean negative. With GsCurrencySymbol "$ ", "$ 1,234.50" gives "1234.50000". "($ 12.00)"
    ''' becomes "(12.00)", which fails the first parse, and once the parentheses are stripped it
    ''' gives "-12.00000". Text that never parses is returned after symbol stripping. Because
    ''' sInputStr is ByRef, the caller's string is also left without the symbol.
    ''' </summary>
    Public Function FixedFormat(ByRef sInputStr As String) As String

        Dim sRet As String

        'Strip currency symbol from sInputStr first
        If sInputStr.Substring(0, Min(sInputStr.Length, 2)) = GsCurrencySymbol Then sInputStr = sInputStr.Substring(1).Trim()

        If sInputStr.Substring(0, Min(sInputStr.Length, 3)) = "(" & GsCurrencySymbol Then _
            sInputStr = "(" & sInputStr.Substring(2).Trim()

        Dim num As Double
        ' Double.TryParse uses the current culture with thousands separators allowed, so
        ' "1,234.50" parses under a culture that uses "," for grouping.
        If Double.TryParse(sInputStr, num) Then
            sRet = String.Format("{0:0.00000}", num)
        ElseIf Double.TryParse(sInputStr.Replace("(", "").Replace(")", ""), num) Then
            sRet = String.Format("{0:0.00000}", num * -1)
        Else
            sRet = sInputStr
        End If

        FixedFormat = sRet

    End Function

#End Region


    ''' <summary>
    ''' Uses the all-users profile variable for the fallback folder that GetAppDataPath(String)
    ''' builds.
    ''' </summary>
    Public Shared Function GetAppDataPath() As String
        ' Profile directory to use for shared options
        GetAppDataPath = GetAppDataPath("ALLUSERSPROFILE")
    End Function

    ''' <summary>
    ''' Picks the application data folder, returned with a trailing backslash so callers can append
    ''' names such as "Error.txt" or "Grids\...". The folder under PROGRAMDATA is preferred. Next
    ''' comes the "Application Data" folder under the given profile variable, tested first with Dir
    ''' and then with Directory.Exists. When neither exists, an error message is shown and the last
    ''' candidate is still returned. On an unexpected error the result is empty.
    ''' </summary>
    Public Shared Function GetAppDataPath(sProfile As String) As String
        Dim sAppDataPath As String
        On Error GoTo L0

        'Added tp make the file global to look in the program data folder instead of indivdual user app data folder.
        'Also if a higher level drectory is lost, the the sub-directory will be looked for.


        sAppDataPath = Environ("PROGRAMDATA") & "\BrisaLin\"  'New
        ' Dir on a folder path ending in "\" with the default attribute filter returns a normal
        ' file inside it. An empty or missing folder gives an empty result and falls through to
        ' the next test.
        If Dir(sAppDataPath) = "" Then
            sAppDataPath = Environ(sProfile) & "\Application Data\BrisaLin\"  'this will never be found
            If Dir(sAppDataPath) = "" Then
                sAppDataPath = Environ("PROGRAMDATA") & "\BrisaLin\"  'Set before
                If Not Directory.Exists(sAppDataPath) Then
                    sAppDataPath = Environ(sProfile) & "\Application Data\BrisaLin\"  'Set before
                    If Not Directory.Exists(sAppDataPath) Then
                        MessageBox.Show("No directory for application data:" & sAppDataPath, ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    Else
                        'Give a reason to why the directory from the get path it returns the data from.
                        'Show the user for fall-back to the default file and no permissions for the orginial file store.
                        If Not messagebox_firstrun Then
                            MessageBox.Show("Application directory: " & sAppDataPath & Environment.NewLine &
                                "was found but does not have the FileAttribute of Normal." & Environment.NewLine &
                                "BrisaLin should still be able to function normally.",
                                ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                            messagebox_firstrun = True
                        End If
                    End If
                Else
                    'Give a reason to why the directory from the get path it returns the data from.
                    'Show the user for fall-back to the host file and no permissions for the orginial file store.
                    If Not messagebox_firstrun Then
                        MessageBox.Show("Application directory: " & sAppDataPath & Environment.NewLine &
                            "was found but does not have the FileAttribute of Normal." & Environment.NewLine &
                            "BrisaLin should still be able to function normally.",
                            ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                        messagebox_firstrun = True
                    End If
                End If
            End If
        End If

        GetAppDataPath = sAppDataPath

Exit_L0:
        Exit Function

L0:
        GetAppDataPath = ""
        MessageBox.Show(Err.Number & ": Error in GetAppDataPath(). Error Description: " & Err.Description, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Resume Exit_L0
    End Function

    ''' <summary>
    ''' Shows the message and then logs it.
    ''' </summary>
    Public Shared Sub RecordError(errTxt As String, eFlag As MsgBoxStyle)
        RecordError(errTxt, eFlag, True)
    End Sub

    ''' <summary>
    ''' Shows the text when displayMsg is True, then appends it with a timestamp to Error.txt in the
    ''' application data folder. Passing False logs silently. If logging fails, a second message
    ''' shows the log path and the original text, so the report is not lost.
    ''' </summary>
    Public Shared Sub RecordError(errTxt As String, eFlag As MsgBoxStyle, displayMsg As Boolean)

        On Error GoTo L0
        ' The cursor is reset first so a wait cursor does not stay on screen behind the message
        ' box.
        Cursor.Current = Cursors.Default
        If displayMsg Then
            MsgBox(errTxt, eFlag)
        End If


        'Err Log
        Dim lfFileSystem As New ClsScripting
        lfFileSystem.CreateIt(True)
        lfFileSystem.OpenForWriting = True
        lfFileSystem.FileNameToOpen = GetAppDataPath() & "Error.txt"
        ' In a custom date format "/" is the culture's date separator. A blank line separates
        ' entries, and each entry starts with its timestamp.
        lfFileSystem.WriteString(Environment.NewLine & Environment.NewLine & DateTime.Now.ToString("dd/MMM/yyyy HH:mm   :") & errTxt)
        lfFileSystem.CloseStream()
        lfFileSystem = Nothing
        Exit Sub
L0:
        MsgBox("Error in 'Record-Error'!" & vbCrLf & Err.Description & vbCrLf & " Error file path:" & GetAppDataPath() & "Error.txt" & vbCrLf & vbCrLf & "Calling Error Report:  " & errTxt, eFlag)
        Exit Sub
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns local time shifted by a server-supplied number of seconds, formatted as "dd-MMM-yyyy
    ''' HH:mm:ss". For example, with an adjustment of 90 a local 10:00:00 reads as 10:01:30. The
    ''' adjustment is queried only while GotServerTime is False and is then kept in a Static local
    ''' for this instance. A missing row or Null value counts as 0. An error returns an empty
    ''' string.
    ''' </summary>
    Public ReadOnly Property GetServerTime() As String
        Get
            Dim sgetServerTime As String = String.Empty
            On Error GoTo L0
            Static slClientDateAdjustment As Integer
            Dim rsTimeDate As ADODB.Recordset
            Dim cmdADCmd As ADODB.Command

            Dim dtGetServerTime As Date

            If GotServerTime = False Then

                cmdADCmd = New ADODB.Command

                With cmdADCmd
                    .ActiveConnection = ADOGlobalConn
                    .CommandText = "Select ClientAdjustment From [DateTime]"
                End With

                rsTimeDate = cmdADCmd.Execute

                If rsTimeDate.EOF = False Then
                    slClientDateAdjustment = Val(rsTimeDate.Fields("ClientAdjustment").Value & "")
                Else
                    slClientDateAdjustment = 0
                End If
                rsTimeDate.Close()
                rsTimeDate = Nothing
                cmdADCmd = Nothing

                GotServerTime = True
            End If

            dtGetServerTime = System.DateTime.Now

            dtGetServerTime = dtGetServerTime.AddSeconds(slClientDateAdjustment)

            sgetServerTime = dtGetServerTime.ToString("dd-MMM-yyyy HH:mm:ss")
L1:
            Return sgetServerTime
L0:
            Cursor.Current = Cursors.Default
            RecordError("clsGlobal: GetServerTime " & vbCrLf & Err.Description, vbCritical)
            GoTo L1
            Resume Next
        End Get
    End Property

    ''' <summary>
    ''' Fills ColumnSizingToolTip from the "Column Sizing" help row, sharing the cached help-text
    ''' recordset. When that row does not exist the text stays empty, so every call searches again.
    ''' </summary>
    Public Sub SetColSizingHelpText()

        If msColumnSizingToolTip = "" Then

            If mrsHelpText Is Nothing Then
                mrsHelpText = New ADOR.Recordset
                mrsHelpText.Open("Select * FROM HELPTEXT ", mobjADOGlobalConn, ADOR.CursorTypeEnum.adOpenDynamic, ADOR.LockTypeEnum.adLockReadOnly)
                mrsHelpText.ActiveConnection = Nothing
            End If

            mrsHelpText.MoveFirst()
            mrsHelpText.Find("Description = " & "'Column Sizing'")
            If mrsHelpText.EOF Then
                msColumnSizingToolTip = ""
            Else
                msColumnSizingToolTip = mrsHelpText.Fields(C_RSFldHelpTxt).Value & ""
            End If
        End If

    End Sub

    ''' <summary>
    ''' Appends a two-dimensional array below the grid's existing rows. The first index is the
    ''' column and the second is the row, so arr(c, r) goes to cell (existing rows + r, c). Columns
    ''' are widened when needed but never reduced. For example, a grid with 1 row and 3 columns plus
    ''' an array bounded (0 To 4, 0 To 1) ends with 3 rows and 5 columns, the new data in rows 1 and
    ''' 2.
    ''' </summary>
    Public Shared Sub LoadArray(ByVal arr As Array, ByRef flex As C1FlexGridClassic)

        ' make sure we got enough dimensions!
        If arr.Rank < 2 Then
            Throw New Exception("LoadArray needs at least a " &
                "two-dimensional array.")
        End If
        ' get new rows and columns size
        Dim newRows As Integer = arr.GetUpperBound(1) + 1
        Dim newCols As Integer = arr.GetUpperBound(0) + 1
        ' get current rows and columns in the grid
        Dim rows As Integer = flex.Rows, cols As Integer = flex.Cols
        ' resize the grid
        flex.Rows = rows + newRows
        flex.Cols = Math.Max(cols, newCols)
        ' fill new cells in the grid
        For r As Integer = 0 To newRows - 1
            For c As Integer = 0 To newCols - 1
                flex(rows + r, c) = arr(c, r)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Converts every element of an array of any rank to the element type of A, which must itself
    ''' be an array type, e.g. CastArray(Of Integer())(values). The result keeps the source's
    ''' lengths and lower bounds, and each element goes through Convert.ChangeType. Nothing returns
    ''' Nothing. Any failure, such as a non-array A or an element that cannot convert, is rethrown
    ''' as one generic exception that does not carry the original.
    ''' </summary>
    Public Shared Function CastArray(Of A As Class)(ByVal srcArray As Array) As A

        Dim resultArray As Array

        ' if the source array is null then return the result 
        ' immediately
        If srcArray Is Nothing Then
            Return Nothing
        End If

        Try

            Dim targetType As Type = GetType(A)

            ' the targetType cannot be any kind of object besides
            ' an array while it should better not be again an array of 
            ' arrays
            If Not (targetType.IsArray) Then
                Throw New Exception("AIS-Exception. Array type is " &
                                    "expected as parameter")
            End If

            Dim resultItemType As Type = targetType.GetElementType
            If resultItemType Is Nothing Then
                Throw New NullReferenceException("AIS-Exception. itemType for the array couldn't" &
                                                    " be resolved")
            End If

            ' the intermediate array, which had to be used, since 
            ' the destination array is the function's return value,
            ' which cannot be used in conjunction with arrays having a 
            ' dynamical amount of rows

            Dim lengths(srcArray.Rank - 1) As Integer
            Dim lowerBounds(srcArray.Rank - 1) As Integer
            Dim upperBounds(srcArray.Rank - 1) As Integer
            For i As Integer = 0 To srcArray.Rank - 1
                lengths(i) = srcArray.GetLength(i)
                lowerBounds(i) = srcArray.GetLowerBound(i)
                upperBounds(i) = srcArray.GetUpperBound(i)
            Next
            resultArray = Array.CreateInstance(resultItemType,
                                               lengths, lowerBounds)

            ' The counter starts at the lower bounds with the last dimension one step back, so the
            ' first CalculateIndexes call lands on the first element. Elements are then visited
            ' with the last dimension changing fastest, and -1 means every element has been
            ' copied.
            Dim indexes(lengths.Length - 1) As Integer
            Array.Copy(lowerBounds, indexes, lowerBounds.Length)
            Dim currentIdx As Integer = resultArray.Rank - 1
            indexes(currentIdx) -= 1
            currentIdx = CalculateIndexes(indexes, currentIdx,
                                          lowerBounds, upperBounds)

            ' copy the data from source array to intermediate destination
            ' array
            ' remarks: The CTypeDynamic Visual Basic keyword might do
            ' the type conversion to the destination array for you, but 
            ' that does not guarantee that you get the same result, as 
            ' what you get from the Convert.ChangeType function call
            While (currentIdx >= 0)
                resultArray.SetValue(System.Convert.ChangeType(srcArray.GetValue(
                                                               indexes), resultItemType), indexes)
                currentIdx = CalculateIndexes(indexes, currentIdx,
                                              lowerBounds, upperBounds)
            End While
        Catch ex As Exception
            Throw New Exception("AIS-Exception. Array casting is " &
                                "generating an exception")
        End Try

        Return TryCast(resultArray, A)
    End Function

    ''' <summary>
    ''' Advances the index tuple like an odometer and returns the dimension it moved, or -1 once
    ''' past the end. With bounds 0..1 by 0..2, (0,2) becomes (1,0) and returns 1. From (1,2) the
    ''' carry runs off dimension 0, so -1 is returned and CastArray's loop ends.
    ''' </summary>
    Private Shared Function CalculateIndexes(ByRef indexes() As Integer,
        ByVal pos As Integer, ByVal lBounds() As Integer, ByVal uBounds() As Integer) As Integer

        indexes(pos) += 1

        If indexes(pos) > uBounds(pos) Then
            indexes(pos) = lBounds(pos)
            pos -= 1
            If pos >= 0 Then
                pos = CalculateIndexes(indexes, pos, lBounds, uBounds)
                If pos >= 0 Then
                    pos += 1
                End If
            End If
        End If

        Return pos
    End Function

    ''' <summary>
    ''' Shared by all instances, so GetAppDataPath shows its folder notice once per process.
    ''' </summary>
    Private Shared messagebox_firstrun As Boolean

    ''' <summary>
    ''' Closes each cached recordset that is not closed (State 0 is adStateClosed), then clears
    ''' every cached reference, including the connection, progress bar and status bar. Resume Next
    ''' lets the remaining closes run if one fails. After this call, the loaders must run again
    ''' before cached data is used.
    ''' </summary>
    Public Function UnloadAll()

        On Error Resume Next

        If Not mRsLocale Is Nothing Then
            With mRsLocale
                If .State <> 0 Then .Close()
            End With
        End If

        If Not mRsDynamicField Is Nothing Then
            With mRsDynamicField
                If .State <> 0 Then .Close()
            End With
        End If

        If Not mRsDynamicFieldYear Is Nothing Then
            With mRsDynamicFieldYear
                If .State <> 0 Then .Close()
            End With
        End If

        If Not mrsDynamicFieldDependancy Is Nothing Then
            With mrsDynamicFieldDependancy
                If .State <> 0 Then .Close()
            End With
        End If

        If Not mRsDynamicFieldMonth Is Nothing Then
            With mRsDynamicFieldMonth
                If .State <> 0 Then .Close()
            End With
        End If

        If Not mRsTokenTable Is Nothing Then
            With mRsTokenTable
                If .State <> 0 Then .Close()
            End With
        End If

        If Not mrsHelpText Is Nothing Then
            With mrsHelpText
                If .State <> 0 Then .Close()
            End With
        End If

        mobjADOGlobalConn = Nothing
        mRsLocale = Nothing
        mRsDynamicField = Nothing
        mRsDynamicFieldYear = Nothing
        mrsDynamicFieldDependancy = Nothing 'loaded and unloaded in class
        mRsDynamicFieldMonth = Nothing
        mRsTokenTable = Nothing
        mobjProgressBar = Nothing
        mobjStatusBar = Nothing
        mrsHelpText = Nothing

    End Function

    ''' <summary>
    ''' Lines are cut after the word that takes them past 70 characters, so a line can be longer
    ''' than 70. A tail under 8 characters is joined to the previous line by removing its
    ''' NewLine. Callers must pass text long enough to produce at least one full line,
    ''' or the Substring fails; SetHelpText only passes text over 75 characters.
    ''' </summary>
    Public Shared Function SplitToolTip(strOrig As String) As String

        Const MAX_LENGTH As Integer = 70 'The maximum number of characters to be displayed on a line of tooltip help
        Dim str As String
        Dim strTmp As String
        Dim strNew As String
        Dim char_Space As Char = " "
        Dim ch_NewLine As String = Environment.NewLine

        strTmp = ""
        strNew = ""

        ' Each word gets a trailing space, so lines and the result end with a space. For example,
        ' sixteen 4-letter words add 5 characters each: after 15 words the length is 75, which
        ' passes 70, and the line is flushed. The 16th word leaves a tail of 5 characters, so the
        ' final NewLine is removed and the result is one 80-character line.
        For Each str In strOrig.Split(char_Space)

            strTmp = strTmp & str & char_Space

            If strTmp.Length > MAX_LENGTH Then
                strNew = strNew & strTmp & ch_NewLine
                strTmp = ""
            End If
        Next

        If strTmp.Length < 8 Then
            strNew = strNew.Substring(0, strNew.Length - ch_NewLine.Length)
        End If

        SplitToolTip = strNew & strTmp

    End Function



#Region "MDcalculation"

    ''' <summary>
    ''' Returns the MD5 hash of the file's contents as 32 lowercase hex characters. The file is
    ''' opened read-only and closed by Using. A missing file raises an error to the caller, since
    ''' there is no handler here.
    ''' </summary>
    Shared Function MD5CalcFile(filepath As String) As String

        'open the stream to the file
        Using file As New FileStream(filepath, FileMode.Open, FileAccess.Read)

            Using md5csp As MD5CryptoServiceProvider = New MD5CryptoServiceProvider
                'return the hash value converted to a string
                Return ByteArrayToString(md5csp.ComputeHash(file))
            End Using

        End Using

    End Function


    ''' <summary>
    ''' "X2" gives exactly two uppercase hex digits per byte, e.g. 10 becomes "0A", and the final
    ''' ToLower turns it into "0a". The builder is sized at two characters per byte.
    ''' </summary>
    Private Shared Function ByteArrayToString(arrInput() As Byte) As String
        Dim sb As New System.Text.StringBuilder(arrInput.Length * 2)
        For i As Integer = 0 To arrInput.Length - 1
            sb.Append(arrInput(i).ToString("X2"))
        Next
        Return sb.ToString().ToLower
    End Function

#End Region

End Class
