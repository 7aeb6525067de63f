Imports System.Text
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' user settings
''' </summary>
<System.Runtime.InteropServices.ProgId("ClsSettings_NET.ClsSettings")> Public Class ClsSettings

    ''' <summary>
    ''' Save persists this as the text "Access" or "SQLServer" rather than as these numbers.
    ''' </summary>
    Enum EDatabaseType
        DTAccess = 0
        DTSQLServer = 1
    End Enum

    ''' <summary>
    ''' Stored in the registry by number, so the values 0 to 2 must not be renumbered. Each value is
    ''' one less than the month count in its name.
    ''' </summary>
    Enum EMonthsLater
        M1MonthLater = 0
        M2MonthsLater = 1
        M3MonthsLater = 2
    End Enum

    ''' <summary>
    ''' Fallbacks for the licence properties, applied only while their field is 0.
    ''' </summary>
    Private Const DEFAULT_FREE_AREAS_PER_LICENSE As Integer = 3
    Private Const DEFAULT_MONTHS_PER_LICENSE As Integer = 10
    Private Const DEFAULT_DAYS_PER_ANNUALREPORT_LICENSE As Integer = 90
    Private Const DEFAULT_DAYS_PER_UPGRADETOPHYSICAL_LICENSE As Integer = 126

 
    Private Const DEFAULT_MONTHS_THAT_UPGRADE_ALLOWED As Integer = 10

    ''' <summary>
    ''' Marker meaning no server password is in use; Save skips writing Password while the field
    ''' holds it.
    ''' </summary>
    Private Const PASSWORD_NOT_USED As String = "DoNotUse"

    ''' <summary>
    ''' True if a bulk calculation methodology is being used [false by default].
    ''' </summary>
    Private Const DEFAULT_TwoPassMethod As Boolean = False

    ''' <summary>
    ''' True if breed code type 2 should not be shown by policy [true by default].
    ''' </summary>
    Private Const DEFAULT_HideBreedType2 As Boolean = True

    ''' <summary>
    ''' True if reserved has been activated in stock grids.  If so Breeds Setup, reports and help should show the equivalents.
    ''' </summary>
    Private Const DEFAULT_Reserved As Boolean = False

    ''' <summary>
    '''  True if advanced userinterface mode is being used [job 0487].
    ''' </summary>
    Private Const DEFAULT_Advanced As Boolean = False

    ''' <summary>
    ''' False if the lock down arrangement in effect
    ''' </summary>
    Private Const DEFAULT_LockDown As Integer = 0

    ''' <summary>
    ''' True if due, weighted average and alive months for static pattern sequences (standard and promiscuous) to be recalculated on starting BrisaLin
    ''' </summary>
    Private Const DEFAULT_RefreshStaticDue As Boolean = False


    ''' <summary>
    ''' True if tables to be compressed automatically on closing brisalin
    ''' </summary>
    Private Const DEFAULT_COMPRESSDB As Boolean = True

    ''' <summary>
    ''' True if the splash screen to be shown on starting
    ''' </summary>
    Private Const DEFAULT_SHOW_SPLASH As Boolean = True

    ''' <summary>
    ''' True if the year tabs show icons as opposed to labels
    ''' </summary>
    Private Const DEFAULT_YEAR_TABS_SHOW_ICONS As Boolean = True

    ''' <summary>
    ''' True if the year tabs to be drawn with equisacce between tabs
    ''' </summary>
    Private Const DEFAULT_YEAR_TABS_EQUI_SPACED As Boolean = True

    ''' <summary>
    ''' True if to show the animation
    ''' </summary>
    Private Const DEFAULT_SHOW_ANIMATION As Boolean = True

    ''' <summary>
    ''' True if a test/debug copy of the executable
    ''' </summary>
    Private Const DEFAULT_DEBUG_MODE As Boolean = False

    ''' <summary>
    ''' True if the work tables should not be started afresh automatically on entering the base data aggregation input screen
    ''' </summary>
    Private Const DEFAULT_PICK_UP_WORK_TABLES As Boolean = False

    ''' <summary>
    ''' True if the calculations are to be done as data is entered (as at version 3.5)
    ''' </summary>
    Private Const DEFAULT_IMMEDIATE_CALCULATIONS As Boolean = False

    ''' <summary>
    ''' Depth into the future that auto-calculations are done for.
    ''' </summary>
    Private Const DEFAULT_CALCULATION_DEPTH As Integer = 2000


    ''' <summary>
    ''' Default first row tab height without icons
    ''' </summary>
    Private Const DEFAULT_TOPMOST_TAB_HEIGHT As Integer = 550


    ''' <summary>
    ''' Default first row tab height with icons
    ''' </summary>
    Private Const DEFAULT_TOPMOST_TAB_HEIGHT_ICONS As Integer = 650

    ''' <summary>
    ''' Default color for active top most tab
    ''' </summary>
    Private Const DEFAULT_TOPMOST_TAB_ACTIVE_COLOUR As Integer = &H5050E7


    ''' <summary>
    ''' Default color for in active top tab
    ''' </summary>
    Private Const DEFAULT_TOPMOST_TAB_INACTIVE_COLOUR As Integer = 160

    ''' <summary>
    ''' Default  second row tab height with no icons
    ''' </summary>
    Private Const DEFAULT_SECOND_ROW_TAB_HEIGHT As Integer = 500

    ''' <summary>
    ''' Default second row tab height with icons
    ''' </summary>
    Private Const DEFAULT_SECOND_ROW_TAB_HEIGHT_ICONS As Integer = 600

    '''<summary>
    'Default background color of the second row tab
    '</summary>
    Private Const DEFAULT_SECOND_ROW_TAB_ACTIVE_COLOUR As Integer = &HC0E0FF

    '<summary>
    ' Default color of the inactive second row tab
    '</summary>
    Private Const DEFAULT_SECOND_ROW_TAB_INACTIVE_COLOUR As Integer = &H42A0FF


    ''' <summary>
    ''' Default adeqaute height for a side tab
    ''' </summary>
    Private Const DEFAULT_SIDE_ROW_TAB_HEIGHT As Integer = 400

    '<summary>
    ' Default color for a standard tab
    '</summary>
    Private Const DEFAULT_SIDE_ROW_TAB_ACTIVE_COLOUR As Integer = &HAEF5F9

    '<summary>
    ' Default color for an inactive side tab
    '</summary>
    Private Const DEFAULT_SIDE_ROW_TAB_INACTIVE_COLOUR As Integer = &H11DBE6

    '<summary>
    ' Default color for a information only tab
    '</summary>
    Private DEFAULT_FINANCIAL_ONLY_COLOUR As System.Drawing.Color = System.Drawing.Color.Black
    Private Const DEFAULT_Physical_COLOUR As Integer = 160

    ''' <summary>
    ''' default database type Access or SQL Server
    ''' </summary>
    Private Const DEFAULT_DATABASE_TYPE As String = "Access"
    ''' <summary>
    ''' Default database name
    ''' </summary>
    Private Const DEFAULT_DATABASE0 As String = "\Database\BrisaLin.mdb"
    ''' <summary>
    ''' Default database name
    ''' </summary>
    Private Const DEFAULT_DATABASE1 As String = "dbhost.example"

    ''' <summary>
    ''' Default server name
    ''' </summary>
    Private Const DEFAULT_SERVER0 As String = "dbhost.example"

    ''' <summary>
    ''' Default server name
    ''' </summary>
    Private Const DEFAULT_SERVER1 As String = "dbhost.example"

    ''' <summary>
    ''' Default server port
    ''' </summary>
    Private Const DEFAULT_PORT0 As String = ""

    ''' <summary>
    ''' Default server port
    ''' </summary>
    Private Const DEFAULT_PORT1 As String = ""


    ''' <summary>
    ''' Default server user ID
    ''' </summary>
    Private Const DEFAULT_USERID0 As String = "AppUser"

    ''' <summary>
    ''' Default server user ID
    ''' </summary>
    Private Const DEFAULT_USERID1 As String = "sa"


    ''' <summary>
    ''' Default server password 
    ''' </summary>
    Private Const DEFAULT_PASSWORD0 As String = "<encrypted-server-password>"

    ''' <summary>
    ''' Default server password 
    ''' </summary>
    Private Const DEFAULT_PASSWORD1 As String = ""


    ''' <summary>
    ''' Default year start month according to hemisphere, (April NZ, Oct Australia)
    ''' </summary>
    Private Const DEFAULT_YEAR_START As Integer = 4

    ''' <summary>
    ''' Default value to be used on opening year
    ''' </summary>
    Private Const DEFAULT_OPENING_BALANCE As Integer = 0

    ''' <summary>
    ''' Default brisalin specific special import
    ''' </summary>
    Private Const DEFAULT_REDSKYSPECIALIMPORT As Boolean = True

    ''' <summary>
    ''' Default months for which final return must exist to record pregnancy
    ''' </summary>
    Private Const DEFAULT_FINAL_RETURN_MONTHS As String = "false,false,false,false,false,false,false,false,false,false,false,false"

    ''' <summary>
    ''' Default months when funds are received
    ''' </summary>
    Private Const DEFAULT_FUNDS_RECEIVED As Integer = 0
    ''' <summary>
    ''' Default months when funds are made
    ''' </summary>
    Private Const DEFAULT_PAYMENTS_MADE As Integer = 0

    ''' <summary>
    ''' True if help text to be shown
    ''' </summary>
    Private Const DEFAULT_SHOW_HELP_TEXT As Boolean = True

    ''' <summary>
    ''' True if work tables to be synchronised
    ''' </summary>
    Private Const DEFAULT_SYNCHRONISE_WORK_TABLES As Boolean = True

    ''' <summary>
    ''' True if the main menu to be shown
    ''' </summary>
    Private Const DEFAULT_SHOW_MAIN_MENU As Boolean = True


    ''' <summary>
    ''' Un-Password protect database.
    ''' </summary>
    Private Const DEFAULT_AccessPassword0 As String = "<encrypted-access-password-0>"

    ''' <summary>
    ''' Un-Password protect database.
    ''' </summary>
    Private Const DEFAULT_AccessPassword1 As String = "<encrypted-access-password-1>"

    ''' <summary>
    ''' Default logo path
    ''' </summary>
    Private Const DEFAULT_LOGO_PATH As String = "\Images\BrisaLinRep.bmp"

    ''' <summary>
    ''' Default path of the factor import file for SQLServer import
    ''' </summary>
    Private Const DEFAULT_IMPORT_PATH As String = "\Database\BrisaLinImport.xls"

    ''' <summary>
    ''' True if to hide cash flow milk prod for all seasonal pattern types
    ''' </summary>
    Private Const DEFAULT_HideCashFlowMilkProdScreen As Boolean = False

    ''' <summary>
    ''' True if to check for updates
    ''' </summary>
    Private Const DEFAULT_CHECK_FOR_UPDATES As Boolean = True


    Private Const DEFAULT_LAST_CHECK_FOR_UPDATE As String = "1/01/0001 12:00:00 AM"

    ''' <summary>
    ''' True if to hide report tabs
    ''' </summary>
    Private Const DEFAULT_HIDE_REPORT_TABS As Boolean = False

    Private Const DEFAULT_ENGLISH_TRANSLATION As Boolean = True
    Private Const DEFAULT_SPANISH_TRANSLATION As Boolean = False

    Private msAccessPassword As String = ""

    Private mbCompressDB As Boolean

    Private mbShowSplash As Boolean
    Private mbYearTabsShowIcons As Boolean
    Private mbYearTabsEquiSpaced As Boolean
    Private mbShowAnimation As Boolean
    Private mbDebugMode As Boolean
    Private mbDebugSkipSynchDetails As Boolean
    Private mbPickUpWorkTables As Boolean
    Private mbImmediateCalculations As Boolean
    Private miCalculationDepth As Integer
    Private mbTwoPassMethod As Boolean
    Private mbReserved As Boolean
    Private mbHideBreedType2 As Boolean
    Private mbAdvanced As Boolean

    Private msCountry As String = ""
    Private msLocation As String = ""
    Private msLocality As String = ""

    Private miTopmostTabHeight As Integer
    Private miTopmostTabHeightIcons As Integer
    Private miSecondRowTabHeight As Integer
    Private miSecondRowTabHeightIcons As Integer

    Private miSideRowTabHeight As Integer
    Private mlTopmostTabActiveColour As Integer
    Private mlTopmostTabInactiveColour As Integer

    Private mlSecondRowTabActiveColour As Integer
    Private mlSecondRowTabInactiveColour As Integer

    Private mlSideRowTabActiveColour As Integer
    Private mlSideRowTabInactiveColour As Integer

    Private mlFinancialOnlyColour As Integer
    Private mlPhysicalColour As Integer

    Private mbBrisaLinSpecialImport As Boolean

    Private msDatabase As String = ""
    Private msServer As String = ""
    Private msPort As String = ""
    Private msUserID As String = ""
    Private msPassword As String = ""
    Private mlDatabaseType As EDatabaseType

    Private miYearStart As Integer
    Private mdOpeningBalance As Double
    ''' <summary>
    ''' Index 0 holds month 1. FinalReturnMonth takes 1 to 12 and subtracts one.
    ''' </summary>
    Private mbFinalReturnMonths(11) As Boolean
    Private mlFundsReceived As EMonthsLater
    Private mlPaymentsMade As EMonthsLater

    Private mbShowHelpText As Boolean
    Private mbSynchroniseWorktables As Boolean
    Private mbShowMainMenu As Boolean

    Private msImportPath As String = ""
    Private msLogoPath As String = ""
    Private mlLockDown As Integer
    Private mbRefreshStaticDue As Boolean

    Private mbHideCashFlowMilkProdScreen As Boolean

    Private mlFREE_AREAS_PER_LICENSE As Integer
    Private mlMONTHS_PER_LICENSE As Integer
    Private mlDAYS_PER_ANNUALREPORT_LICENSE As Integer
    Private mlDAYS_PER_UPGRADETOPHYSICAL_LICENSE As Integer
    Private mlMONTHS_THAT_UPGRADE_ALLOWED As Integer
    Private mbCheckForUpdates As Boolean
    Private msLastCheckForUpdate As String

    Private mbHideReportFinancials As Boolean
    Private mbHideReportBalanceRoll As Boolean
    Private mbHideReportBalanceMarket As Boolean

    Private mbEnglishTranslation As Boolean
    Private mbSpanishTranslation As Boolean

    ''' <summary>
    ''' EnglishTranslation and SpanishTranslation are independent flags; nothing in this class keeps
    ''' them exclusive.
    ''' </summary>
    Public Property EnglishTranslation() As Boolean
        Get
            EnglishTranslation = mbEnglishTranslation
        End Get
        Set(value As Boolean)
            mbEnglishTranslation = value
        End Set
    End Property

    Public Property SpanishTranslation() As Boolean
        Get
            Return mbSpanishTranslation
        End Get
        Set(value As Boolean)
            mbSpanishTranslation = value
        End Set
    End Property


    ''' <summary>
    ''' A field value of 0 counts as unset. The getter then stores and returns the default, so
    ''' setting 0 cannot stick and reads back as 3. None of the licence limits are read or written
    ''' by Load or Save; they live only in this instance.
    ''' </summary>
    Public Property FREE_AREAS_PER_LICENSE() As Integer
        Get
            If mlFREE_AREAS_PER_LICENSE = 0 Then
                mlFREE_AREAS_PER_LICENSE = DEFAULT_FREE_AREAS_PER_LICENSE
            End If
            FREE_AREAS_PER_LICENSE = mlFREE_AREAS_PER_LICENSE
        End Get
        Set(value As Integer)
            mlFREE_AREAS_PER_LICENSE = value
        End Set
    End Property

    ''' <summary>
    ''' Same rule: 0 means unset, and it reads back as 10.
    ''' </summary>
    Public Property MONTHS_PER_LICENSE() As Integer
        Get
            If mlMONTHS_PER_LICENSE = 0 Then
                mlMONTHS_PER_LICENSE = DEFAULT_MONTHS_PER_LICENSE
            End If
            MONTHS_PER_LICENSE = mlMONTHS_PER_LICENSE
        End Get
        Set(value As Integer)
            mlMONTHS_PER_LICENSE = value
        End Set
    End Property

    ''' <summary>
    ''' Same rule: 0 means unset, and it reads back as 10.
    ''' </summary>
    Public Property MONTHS_THAT_UPGRADE_ALLOWED() As Integer
        Get
            If mlMONTHS_THAT_UPGRADE_ALLOWED = 0 Then
                mlMONTHS_THAT_UPGRADE_ALLOWED = DEFAULT_MONTHS_THAT_UPGRADE_ALLOWED
            End If
            MONTHS_THAT_UPGRADE_ALLOWED = mlMONTHS_THAT_UPGRADE_ALLOWED
        End Get
        Set(value As Integer)
            mlMONTHS_THAT_UPGRADE_ALLOWED = value
        End Set
    End Property


    ''' <summary>
    ''' Same rule: 0 means unset, and it reads back as 126.
    ''' </summary>
    Public Property DAYS_PER_UPGRADETOPHYSICAL_LICENSE() As Integer
        Get
            If mlDAYS_PER_UPGRADETOPHYSICAL_LICENSE = 0 Then
                mlDAYS_PER_UPGRADETOPHYSICAL_LICENSE = DEFAULT_DAYS_PER_UPGRADETOPHYSICAL_LICENSE
            End If
            DAYS_PER_UPGRADETOPHYSICAL_LICENSE = mlDAYS_PER_UPGRADETOPHYSICAL_LICENSE
        End Get
        Set(value As Integer)
            mlDAYS_PER_UPGRADETOPHYSICAL_LICENSE = value
        End Set
    End Property

    ''' <summary>
    ''' Same rule: 0 means unset, and it reads back as 90.
    ''' </summary>
    Public Property DAYS_PER_ANNUALREPORT_LICENSE() As Integer
        Get
            If mlDAYS_PER_ANNUALREPORT_LICENSE = 0 Then
                mlDAYS_PER_ANNUALREPORT_LICENSE = DEFAULT_DAYS_PER_ANNUALREPORT_LICENSE
            End If
            DAYS_PER_ANNUALREPORT_LICENSE = mlDAYS_PER_ANNUALREPORT_LICENSE
        End Get
        Set(value As Integer)
            mlDAYS_PER_ANNUALREPORT_LICENSE = value
        End Set
    End Property

    Public Property ImportPath() As String
        Get
            ImportPath = msImportPath
        End Get
        Set(value As String)
            msImportPath = value
        End Set
    End Property

    Public Property LogoPath() As String
        Get
            Return msLogoPath
        End Get
        Set(value As String)
            msLogoPath = value
        End Set
    End Property

    Public Property CompressDB() As Boolean
        Get
            CompressDB = mbCompressDB
        End Get
        Set(value As Boolean)
            mbCompressDB = value
        End Set
    End Property


    Public Property LockDown() As Integer
        Get
            LockDown = mlLockDown
        End Get
        Set(value As Integer)
            mlLockDown = value
        End Set
    End Property

    Public Property RefreshStaticDue() As Boolean
        Get
            RefreshStaticDue = mbRefreshStaticDue
        End Get
        Set(value As Boolean)
            mbRefreshStaticDue = value
        End Set
    End Property

    Public Property ShowSplash() As Boolean
        Get
            ShowSplash = mbShowSplash
        End Get
        Set(value As Boolean)
            mbShowSplash = value
        End Set
    End Property

    Public Property Reserved() As Boolean
        Get
            Return mbReserved
        End Get
        Set(ByVal Value As Boolean)
            mbReserved = Value
        End Set
    End Property

    Public Property HideBreedType2() As Boolean
        Get
            Return mbHideBreedType2
        End Get
        Set(ByVal Value As Boolean)
            mbHideBreedType2 = Value
        End Set
    End Property

    Public Property Advanced() As Boolean
        Get
            Return mbAdvanced
        End Get
        Set(ByVal Value As Boolean)
            mbAdvanced = Value
        End Set
    End Property
    Public Property TwoPassMethod() As Boolean
        Get
            TwoPassMethod = mbTwoPassMethod
        End Get
        Set(ByVal Value As Boolean)
            mbTwoPassMethod = Value
        End Set
    End Property
    Public Property Country() As String
        Get
            Return msCountry
        End Get
        Set(value As String)
            msCountry = value
        End Set
    End Property

    Public Property Locality() As String
        Get
            Return msLocality
        End Get
        Set(value As String)
            msLocality = value
        End Set
    End Property

    Public Property Location() As String
        Get
            Location = msLocation
        End Get
        Set(value As String)
            msLocation = value
        End Set
    End Property

    Public Property YearTabsShowIcons() As Boolean
        Get
            Return mbYearTabsShowIcons
        End Get
        Set(value As Boolean)
            mbYearTabsShowIcons = value
        End Set
    End Property

    Public Property YearTabsEquiSpaced() As Boolean
        Get
            Return mbYearTabsEquiSpaced
        End Get
        Set(value As Boolean)
            mbYearTabsEquiSpaced = value
        End Set
    End Property

    Public Property ShowAnimation() As Boolean
        Get
            Return mbShowAnimation
        End Get
        Set(value As Boolean)
            mbShowAnimation = value
        End Set
    End Property

    Public Property DebugMode() As Boolean
        Get
            Return mbDebugMode
        End Get
        Set(value As Boolean)
            mbDebugMode = value
        End Set
    End Property

    Public Property DebugSkipSynchDetails() As Boolean
        Get
            Return mbDebugSkipSynchDetails
        End Get
        Set(value As Boolean)
            mbDebugSkipSynchDetails = value
        End Set
    End Property

    Public Property HideCashFlowMilkProdScreen() As Boolean
        Get
            Return mbHideCashFlowMilkProdScreen
        End Get
        Set(value As Boolean)
            mbHideCashFlowMilkProdScreen = value
        End Set
    End Property

    Public Property PickUpWorkTables() As Boolean
        Get
            Return mbPickUpWorkTables
        End Get
        Set(value As Boolean)
            mbPickUpWorkTables = value
        End Set
    End Property

    Public Property ImmediateCalculations() As Boolean
        Get
            Return mbImmediateCalculations
        End Get
        Set(value As Boolean)
            mbImmediateCalculations = value
        End Set
    End Property

    Public Property CalculationDepth() As Integer
        Get
            Return miCalculationDepth
        End Get
        Set(value As Integer)
            miCalculationDepth = value
        End Set
    End Property

    Public Property TopmostTabActiveColour() As Integer
        Get
            Return mlTopmostTabActiveColour
        End Get
        Set(value As Integer)
            mlTopmostTabActiveColour = value
        End Set
    End Property

    Public Property TopmostTabInActiveColour() As Integer
        Get
            Return mlTopmostTabInactiveColour
        End Get
        Set(value As Integer)
            mlTopmostTabInactiveColour = value
        End Set
    End Property


    Public Property TopmostTabHeight() As Integer
        Get
            TopmostTabHeight = miTopmostTabHeight
        End Get
        Set(value As Integer)
            miTopmostTabHeight = value
        End Set
    End Property

    Public Property TopmostTabHeightIcons() As Integer
        Get
            TopmostTabHeightIcons = miTopmostTabHeightIcons
        End Get
        Set(value As Integer)
            miTopmostTabHeightIcons = value
        End Set
    End Property

    Public Property SecondRowTabHeight() As Integer
        Get
            SecondRowTabHeight = miSecondRowTabHeight
        End Get
        Set(value As Integer)
            miSecondRowTabHeight = value
        End Set
    End Property

    Public Property SecondRowTabHeightIcons() As Integer
        Get
            SecondRowTabHeightIcons = miSecondRowTabHeightIcons
        End Get
        Set(value As Integer)
            miSecondRowTabHeightIcons = value
        End Set
    End Property

    Public Property SecondRowTabActiveColour() As Integer
        Get
            SecondRowTabActiveColour = mlSecondRowTabActiveColour
        End Get
        Set(value As Integer)
            mlSecondRowTabActiveColour = value
        End Set
    End Property

    Public Property SecondRowTabInActiveColour() As Integer
        Get
            Return mlSecondRowTabInactiveColour
        End Get
        Set(value As Integer)
            mlSecondRowTabInactiveColour = value
        End Set
    End Property

    Public Property SideRowTabHeight() As Integer
        Get
            SideRowTabHeight = miSideRowTabHeight
        End Get
        Set(value As Integer)
            miSideRowTabHeight = value
        End Set
    End Property

    Public Property SideRowTabActiveColour() As Integer
        Get
            SideRowTabActiveColour = mlSideRowTabActiveColour
        End Get
        Set(value As Integer)
            mlSideRowTabActiveColour = value
        End Set
    End Property

    Public Property SideRowTabInActiveColour() As Integer
        Get
            Return mlSideRowTabInactiveColour
        End Get
        Set(value As Integer)
            mlSideRowTabInactiveColour = value
        End Set
    End Property

    Public Property FinancialOnlyColour() As Integer
        Get
            FinancialOnlyColour = mlFinancialOnlyColour
        End Get
        Set(value As Integer)
            mlFinancialOnlyColour = value
        End Set
    End Property

    Public Property PhysicalColour() As Integer
        Get
            PhysicalColour = mlPhysicalColour
        End Get
        Set(value As Integer)
            mlPhysicalColour = value
        End Set
    End Property

    'database name, includes path if local old style access database
    Public Property Database() As String
        Get
            Database = msDatabase
        End Get
        Set(value As String)
            msDatabase = value
        End Set
    End Property

    Public Property BrisaLinSpecialImport() As Boolean
        Get
            BrisaLinSpecialImport = mbBrisaLinSpecialImport
        End Get
        Set(value As Boolean)
            mbBrisaLinSpecialImport = value
        End Set
    End Property

    'server name for SQL Server database.
    Public Property [Server]() As String
        Get
            Server = msServer
        End Get
        Set(value As String)
            msServer = value
        End Set
    End Property

    'server port for SQL Server database.
    Public Property Port() As String
        Get
            Port = msPort
        End Get
        Set(value As String)
            msPort = value
        End Set
    End Property

    'user id for SQL Server database.
    Public Property UserID() As String
        Get
            UserID = msUserID
        End Get
        Set(value As String)
            msUserID = value
        End Set
    End Property

    'password for SQL Server database.
    Public Property Password() As String
        Get
            Password = msPassword
        End Get
        Set(value As String)
            msPassword = value
        End Set
    End Property

    'password for access driver
    Public Property AccessPassword() As String
        Get
            AccessPassword = msAccessPassword
        End Get
        Set(value As String)
            msAccessPassword = value
        End Set
    End Property

    'type of database used ACCESS or SQLSERVER
    Public Property DatabaseType() As EDatabaseType
        Get
            DatabaseType = mlDatabaseType
        End Get
        Set(value As EDatabaseType)
            mlDatabaseType = value
        End Set
    End Property

    'year start given as month number January (1) to December (12).
    Public Property YearStart() As Integer
        Get
            YearStart = miYearStart
        End Get
        Set(value As Integer)
            miYearStart = value
        End Set
    End Property

    'default value when opening new year.
    Public Property OpeningBalance() As Double
        Get
            OpeningBalance = mdOpeningBalance
        End Get
        Set(value As Double)
            mdOpeningBalance = value
        End Set
    End Property

    'list of months where final return of the year (previous), represents
    'a death rather than a sale (balance rolling to next year).
    'For UK this would be the month of January (1);
    'index is 1 - 12.
    Default Public Property FinalReturnMonth(ByVal index As Integer) As Boolean
        Get
            ' An index outside 1 to 12 throws IndexOutOfRangeException. As the Default property,
            ' settings(3) reads month 3.
            FinalReturnMonth = mbFinalReturnMonths(index - 1)
        End Get
        Set(value As Boolean)
            mbFinalReturnMonths(index - 1) = value
        End Set
    End Property

    'months later that charges are made.
    Public Property FundsReceived() As EMonthsLater
        Get
            FundsReceived = mlFundsReceived
        End Get
        Set(value As EMonthsLater)
            mlFundsReceived = value
        End Set
    End Property

    'months later that payments are made.
    Public Property PaymentsMade() As EMonthsLater
        Get
            PaymentsMade = mlPaymentsMade
        End Get
        Set(value As EMonthsLater)
            mlPaymentsMade = value
        End Set
    End Property

    Public Property ShowHelpText() As Boolean
        Get
            ShowHelpText = mbShowHelpText
        End Get
        Set(value As Boolean)
            mbShowHelpText = value
        End Set
    End Property

    'True if worktables created during the PM or Base Data
    'entry processes should be synchronised with the central master database.
    'This method synchronises farm specific worktables
    'with their 'central equivalents'.
    Public Property SynchroniseWorkTables() As Boolean
        Get
            SynchroniseWorkTables = mbSynchroniseWorktables
        End Get
        Set(value As Boolean)
            mbSynchroniseWorktables = value
        End Set
    End Property

    'Shows the main menu
    Public Property ShowMainMenu() As Boolean
        Get
            ShowMainMenu = mbShowMainMenu
        End Get
        Set(value As Boolean)
            mbShowMainMenu = value
        End Set
    End Property

    'to check for updates
    Public Property CheckForUpdates() As Boolean
        Get
            CheckForUpdates = mbCheckForUpdates
        End Get
        Set(value As Boolean)
            mbCheckForUpdates = value
        End Set
    End Property

    'last checked for update number
    Public Property LastCheckForUpdate() As String
        Get
            LastCheckForUpdate = msLastCheckForUpdate
        End Get
        Set(value As String)
            msLastCheckForUpdate = value
        End Set
    End Property

    'to hide report financials
    Public Property HideReportFinancials() As Boolean
        Get
            HideReportFinancials = mbHideReportFinancials
        End Get
        Set(value As Boolean)
            mbHideReportFinancials = value
        End Set
    End Property
    'to hide report balance roll
    Public Property HideReportBalanceRoll() As Boolean
        Get
            HideReportBalanceRoll = mbHideReportBalanceRoll
        End Get
        Set(value As Boolean)
            mbHideReportBalanceRoll = value
        End Set
    End Property
    'to hide report balance market
    Public Property HideReportBalanceMarket() As Boolean
        Get
            HideReportBalanceMarket = mbHideReportBalanceMarket
        End Get
        Set(value As Boolean)
            mbHideReportBalanceMarket = value
        End Set
    End Property


    ''' <summary>
    ''' SaveSetting writes under HKEY_CURRENT_USER\Software\VB and VBA Program
    ''' Settings\BRISALIN\Settings, so every value is kept per Windows user.
    ''' </summary>
    Private Shared Sub storeSetting(ByVal skey As String, ByVal vvalue As String)
        SaveSetting("BRISALIN", "Settings", skey, vvalue)
    End Sub
    ''' <summary>
    ''' Returns the default, as text, when the key is absent. It never tells a missing value apart
    ''' from a stored one.
    ''' </summary>
    Private Shared Function loadSetting(skey As String, Optional ByVal vdefault As Object = Nothing) As String
        Return GetSetting("BRISALIN", "Settings", skey, vdefault)
    End Function

    ''' <summary>
    ''' Reads every persisted setting from the registry into the fields, falling back to the
    ''' DEFAULT_ constants where nothing is stored. Errors are shown in a message box rather than
    ''' thrown, so callers cannot tell whether Load finished.
    ''' </summary>
    Public Sub Load()

        Dim sTemp As String = ""
        Dim listOfValues() As String

        ' Any conversion failure below jumps to LoadError and then LoadExit. Every setting after
        ' the failing one keeps the value it had before Load was called, which is False, 0 or
        ' empty on a new instance. Keep this in mind when adding keys: a bad stored value early in
        ' the list blocks all later ones.
        On Error GoTo LoadError

        ' The wait cursor is reset on both the normal exit and the error exit.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ' loadSetting returns text, and this assignment relies on implicit conversion. The Boolean
        ' default reaches GetSetting as "True" or "False". Any stored text that does not convert
        ' to Boolean raises an error.
        mbCompressDB = loadSetting("CompressDB", DEFAULT_COMPRESSDB)
        ' Val returns 0 for non-numeric text instead of raising an error. Unlike the other
        ' settings, a bad LockDown value therefore cannot abort Load.
        mlLockDown = Val(loadSetting("LockDown", DEFAULT_LockDown))
        mbRefreshStaticDue = loadSetting("RefreshStaticDue", DEFAULT_RefreshStaticDue)

        mbShowSplash = loadSetting("ShowSplash", DEFAULT_SHOW_SPLASH)
        mbYearTabsShowIcons = loadSetting("YearTabsShowIcons", DEFAULT_YEAR_TABS_SHOW_ICONS)
        mbYearTabsEquiSpaced = loadSetting("YearTabsEquiSpaced", DEFAULT_YEAR_TABS_EQUI_SPACED)
        mbShowAnimation = loadSetting("ShowAnimation", DEFAULT_SHOW_ANIMATION)

        mbTwoPassMethod = loadSetting("TwoPassMethod", DEFAULT_TwoPassMethod)
        mbHideBreedType2 = loadSetting("HideBreedType2", DEFAULT_HideBreedType2)
        mbReserved = loadSetting("Reserved", DEFAULT_Reserved)
        mbAdvanced = loadSetting("Advanced", DEFAULT_Advanced)

        msCountry = loadSetting("Country", "")
        msLocation = loadSetting("Location", "")
        msLocality = loadSetting("Locality", "")

        mbDebugMode = loadSetting("Debug", DEFAULT_DEBUG_MODE)

        mbPickUpWorkTables = loadSetting("PickUpWorkTables", DEFAULT_PICK_UP_WORK_TABLES)
        mbImmediateCalculations = loadSetting("Immediate Calculations", DEFAULT_IMMEDIATE_CALCULATIONS)
        mbDebugSkipSynchDetails = loadSetting("DebugSkipSynchDetails", DEFAULT_IMMEDIATE_CALCULATIONS)
        mbHideCashFlowMilkProdScreen = loadSetting("HideCashFlowMilkProdScreen", DEFAULT_HideCashFlowMilkProdScreen)
        miCalculationDepth = loadSetting("Calculation Depth", DEFAULT_CALCULATION_DEPTH)

        miTopmostTabHeight = loadSetting("Topmost Tab Height", DEFAULT_TOPMOST_TAB_HEIGHT)
        miTopmostTabHeightIcons = loadSetting("Topmost Tab Height Icons", DEFAULT_TOPMOST_TAB_HEIGHT_ICONS)

        miSecondRowTabHeight = loadSetting("Second Row Tab Height", DEFAULT_SECOND_ROW_TAB_HEIGHT)
        miSecondRowTabHeightIcons = loadSetting("Second Row Tab Height Icons", DEFAULT_SECOND_ROW_TAB_HEIGHT_ICONS)

        miSideRowTabHeight = loadSetting("Side Row Tab Height", DEFAULT_SIDE_ROW_TAB_HEIGHT)

        mlTopmostTabActiveColour = loadSetting("Topmost Tab Active Colour", DEFAULT_TOPMOST_TAB_ACTIVE_COLOUR)
        mlTopmostTabInactiveColour = loadSetting("Topmost Tab inActive Colour", DEFAULT_TOPMOST_TAB_INACTIVE_COLOUR)

        mlSecondRowTabActiveColour = loadSetting("Second Row Tab Active Colour", DEFAULT_SECOND_ROW_TAB_ACTIVE_COLOUR)
        mlSecondRowTabInactiveColour = loadSetting("Second Row Tab Inactive Colour", DEFAULT_SECOND_ROW_TAB_INACTIVE_COLOUR)

        mlSideRowTabActiveColour = loadSetting("Side Row Tab Active Colour", DEFAULT_SIDE_ROW_TAB_ACTIVE_COLOUR)
        mlSideRowTabInactiveColour = loadSetting("Side Row Tab Inactive Colour", DEFAULT_SIDE_ROW_TAB_INACTIVE_COLOUR)

        ' ToOle turns Color.Black into the OLE colour integer 0, which becomes the default when
        ' nothing is stored. Colours throughout this class are held as OLE integers, not as Color
        ' values.
        mlFinancialOnlyColour = loadSetting("Financial Only Colour", System.Drawing.ColorTranslator.ToOle(DEFAULT_FINANCIAL_ONLY_COLOUR))
        mlPhysicalColour = loadSetting("Physical Colour", DEFAULT_Physical_COLOUR)

        mbBrisaLinSpecialImport = loadSetting("BrisaLin Special Import", DEFAULT_REDSKYSPECIALIMPORT)
        If loadSetting("DatabaseType", DEFAULT_DATABASE_TYPE) = "SQLServer" Then
            mlDatabaseType = EDatabaseType.DTSQLServer
        Else
            mlDatabaseType = EDatabaseType.DTAccess
        End If
        msDatabase = loadSetting("Database", My.Application.Info.DirectoryPath & DEFAULT_DATABASE0)

        msServer = loadSetting("Server", DEFAULT_SERVER1)
        msPort = loadSetting("Port", DEFAULT_PORT1)
        msUserID = loadSetting("UserID", DEFAULT_USERID0)

        Dim oEncrypt As New ClsEncrypt : With oEncrypt
            msPassword = .DecryptData(loadSetting("Password", DEFAULT_PASSWORD0), "<encryption-key>", True)

            msAccessPassword = .DecryptData(DEFAULT_AccessPassword1, "<encryption-key>", True)

        End With : oEncrypt = Nothing

        ' An empty password is replaced with the marker, which Save checks before writing a
        ' Password value.
        If msPassword = "" Then
            msPassword = PASSWORD_NOT_USED
        End If


        ' Expected to be a month number from 1 to 12; no range check is made here.
        miYearStart = loadSetting("YearStart", DEFAULT_YEAR_START)
        mdOpeningBalance = loadSetting("OpeningBalance", DEFAULT_OPENING_BALANCE)

        ' A missing key yields twelve False entries from the default string.
        sTemp = loadSetting("FinalReturnMonths", DEFAULT_FINAL_RETURN_MONTHS)
        listOfValues = sTemp.Split(","c)
        For I As Integer = 1 To 12
            ' Split always returns at least one element. If the stored value has fewer than twelve
            ' entries, only the leading months are filled and the rest become False; entries past
            ' the twelfth are ignored. For example "True,False" sets month 1 True, month 2 False,
            ' and months 3 to 12 False. Each entry must be text that CBool accepts, such as "True"
            ' or "False"; an empty entry throws and sends Load to LoadError.
            If I <= listOfValues.GetUpperBound(0) + 1 Then
                mbFinalReturnMonths(I - 1) = CBool(listOfValues(I - 1))
            Else
                mbFinalReturnMonths(I - 1) = False
            End If
        Next
        ' The stored number converts to EMonthsLater without a range check; for example "1" gives
        ' M2MonthsLater.
        mlFundsReceived = loadSetting("FundsReceived", DEFAULT_FUNDS_RECEIVED)
        mlPaymentsMade = loadSetting("PaymentsMade", DEFAULT_PAYMENTS_MADE)

        mbShowHelpText = loadSetting("ShowHelpText", DEFAULT_SHOW_SPLASH)

        mbSynchroniseWorktables = loadSetting("SynchroniseWorkTables", DEFAULT_SYNCHRONISE_WORK_TABLES)
        mbShowMainMenu = loadSetting("ShowMainMenu", DEFAULT_SHOW_MAIN_MENU)

        ' DirectoryPath has no trailing separator, so the default keeps its leading backslash. For
        ' an application in C:\App this gives C:\App\Database\BrisaLinImport.xls.
        msImportPath = loadSetting("ImportPath", My.Application.Info.DirectoryPath & DEFAULT_IMPORT_PATH)
        msLogoPath = loadSetting("LogoPath", My.Application.Info.DirectoryPath & DEFAULT_LOGO_PATH)

        mbCheckForUpdates = loadSetting("CheckForUpdates", DEFAULT_CHECK_FOR_UPDATES)

        ' Kept as text and not parsed here, so its format is whatever the last writer used.
        msLastCheckForUpdate = loadSetting("LastCheckForUpdates", DEFAULT_LAST_CHECK_FOR_UPDATE)

        mbHideReportFinancials = loadSetting("HideReportFinancials", DEFAULT_HIDE_REPORT_TABS)
        mbHideReportBalanceRoll = loadSetting("HideReportBalanceRoll", DEFAULT_HIDE_REPORT_TABS)
        mbHideReportBalanceMarket = loadSetting("HideReportBalanceMarket", DEFAULT_HIDE_REPORT_TABS)


        mbEnglishTranslation = loadSetting("EnglishTranslation", DEFAULT_ENGLISH_TRANSLATION)
        mbSpanishTranslation = loadSetting("SpanishTranslation", DEFAULT_SPANISH_TRANSLATION)
LoadExit:
        System.Windows.Forms.Cursor.Current = Cursors.Default
        Exit Sub
LoadError:
        System.Windows.Forms.Cursor.Current = Cursors.Default
        MessageBox.Show("Settings.Load: " + vbNewLine + Err.Description, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Resume LoadExit
    End Sub

    ''' <summary>
    ''' Writes the current field values to the registry as text. Errors are reported through
    ''' ClsGlobal.RecordError and not rethrown.
    ''' </summary>
    Public Sub Save()

        Dim sListOfValues As New StringBuilder
        Dim oEncrypt As ClsEncrypt

        ' A failure stops at the failing key. Values written before it are already in the
        ' registry, and keys after it keep their old stored contents.
        On Error GoTo SaveError

        'lockdown
        storeSetting("LockDown", mlLockDown.ToString)
        storeSetting("RefreshStaticDue", mbRefreshStaticDue.ToString)

        'moved from other inits previously
        storeSetting("CompressDB", mbCompressDB.ToString)

        storeSetting("ShowSplash", mbShowSplash.ToString)
        storeSetting("YearTabsShowIcons", mbYearTabsShowIcons.ToString)
        storeSetting("YearTabsEquiSpaced", mbYearTabsEquiSpaced.ToString)
        storeSetting("ShowAnimation", mbShowAnimation.ToString)


        storeSetting("Debug", mbDebugMode.ToString)

        storeSetting("PickUpWorkTables", mbPickUpWorkTables.ToString)
        storeSetting("Immediate Calculations", mbImmediateCalculations.ToString)
        storeSetting("DebugSkipSynchDetails", mbDebugSkipSynchDetails.ToString)

        storeSetting("Calculation Depth", miCalculationDepth.ToString)

        storeSetting("HideCashFlowMilkProdScreen", mbHideCashFlowMilkProdScreen.ToString)

        storeSetting("HideBreedType2", mbHideBreedType2.ToString)
        storeSetting("Reserved", mbReserved.ToString)
        storeSetting("Advanced", mbAdvanced.ToString)
        storeSetting("TwoPassMethod", mbTwoPassMethod.ToString)
        storeSetting("Country", msCountry)
        storeSetting("Locality", msLocality)
        storeSetting("Location", msLocation)

        storeSetting("Topmost Tab Height", miTopmostTabHeight.ToString)
        storeSetting("Topmost Tab Height Icons", miTopmostTabHeightIcons.ToString)

        storeSetting("Second Row Tab Height", miSecondRowTabHeight.ToString)
        storeSetting("Second Row Tab Height Icons", miSecondRowTabHeightIcons.ToString)

        storeSetting("Side Row Tab Height", miSideRowTabHeight.ToString)

        ' Key names here must match the ones Load reads. Case does not matter to the registry, but
        ' any other difference in spelling creates a separate value.
        storeSetting("Topmost Tab Active Colour", mlTopmostTabActiveColour.ToString)
        storeSetting("Topmost Tab inActive Colour", mlTopmostTabInactiveColour.ToString)

        storeSetting("Second Row Tab Active Colour", mlSecondRowTabActiveColour.ToString)
        storeSetting("Second Row Tab Inactive Colour", mlSecondRowTabInactiveColour.ToString)

        storeSetting("Side Row Tab Active Colour", mlSideRowTabActiveColour.ToString)
        storeSetting("Side Row Tab Inactive Colour", mlSideRowTabInactiveColour.ToString)

        storeSetting("Financial Only Colour", mlFinancialOnlyColour.ToString)
        storeSetting("Physical Colour", mlPhysicalColour.ToString)

        storeSetting("BrisaLin Special Import", mbBrisaLinSpecialImport.ToString)
        storeSetting("Database", msDatabase)
        storeSetting("Server", msServer)
        storeSetting("Port", msPort)
        storeSetting("UserID", msUserID)
        ' When the password holds the marker, no Password value is written, and whatever is
        ' already stored under that name stays as it was.
        If Not (msPassword = PASSWORD_NOT_USED) Then
            oEncrypt = New ClsEncrypt
            With oEncrypt
                storeSetting("Password", .EncryptData(msPassword, "<encryption-key>"))
            End With
            oEncrypt = Nothing
        End If

        ' The database type is stored as the text "Access" or "SQLServer", not as the enum number.
        If mlDatabaseType = EDatabaseType.DTAccess Then
            storeSetting("DatabaseType", DEFAULT_DATABASE_TYPE)
        Else
            storeSetting("DatabaseType", "SQLServer")
        End If

        storeSetting("YearStart", CStr(miYearStart))

        ' ToString here and the implicit conversion in Load both follow the current culture. The
        ' decimal separator must therefore be the same when saving and loading.
        storeSetting("OpeningBalance", mdOpeningBalance.ToString)

        ' Builds twelve comma-separated values in month order, which is the format Load splits on.
        ' The comma goes before every entry except the first. For example, when only month 2 is
        ' set the result is
        ' "False,True,False,False,False,False,False,False,False,False,False,False".
        For i As Integer = 1 To 12
            If sListOfValues.ToString <> "" Then
                sListOfValues.Append(",")
            End If
            sListOfValues.Append(CStr(mbFinalReturnMonths(i - 1)))
        Next
        storeSetting("FinalReturnMonths", sListOfValues.ToString)
        ' Stored as the underlying number, 0 to 2, so Load can convert it straight back to
        ' EMonthsLater.
        storeSetting("FundsReceived", CInt(mlFundsReceived).ToString)
        storeSetting("PaymentsMade", CInt(mlPaymentsMade).ToString)

        storeSetting("ShowHelpText", mbShowHelpText.ToString)
        storeSetting("SynchroniseWorkTables", mbSynchroniseWorktables.ToString)
        storeSetting("ShowMainMenu", mbShowMainMenu.ToString)

        storeSetting("ImportPath", msImportPath)
        storeSetting("LogoPath", msLogoPath)
        storeSetting("CheckForUpdates", CStr(mbCheckForUpdates))
        storeSetting("LastCheckForUpdates", msLastCheckForUpdate)

        storeSetting("HideReportFinancials", CStr(mbHideReportFinancials))
        storeSetting("HideReportBalanceRoll", CStr(mbHideReportBalanceRoll))
        storeSetting("HideReportBalanceMarket", CStr(mbHideReportBalanceMarket))

        storeSetting("EnglishTranslation", CStr(mbEnglishTranslation))
        storeSetting("SpanishTranslation", CStr(mbSpanishTranslation))
SaveExit:
        Exit Sub

SaveError:
        System.Windows.Forms.Cursor.Current = Cursors.Default
        ClsGlobal.RecordError("clsGrid: Initialize" + vbNewLine + Err.Source + vbNewLine + Err.Description, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
        Resume SaveExit

    End Sub

    ''' <summary>
    ''' store the form settings so that they are re-loaded when it is next opened
    ''' </summary>
    ''' <param name="appTitle">appTitle name of the application</param>
    ''' <param name="objForm">a form</param>
    Public Shared Sub SaveFormSettings(ByVal appTitle As String, ByVal objForm As Form)

        With objForm


            ' WindowState is always written, as its number, where Normal is 0. Bounds are written
            ' only while the form is Normal, so a maximised or minimised form keeps its last
            ' normal bounds for the next restore. Keys are the form Name plus a suffix, so forms
            ' sharing a Name share entries.
            SaveSetting(appTitle, "Settings", .Name + "WindowState", CStr(.WindowState))
            If .WindowState = FormWindowState.Normal Then
                ' Bounds are stored in twips. At 96 DPI one pixel is 15 twips, so Left = 100
                ' pixels is saved as 1500.
                SaveSetting(appTitle, "Settings", .Name + "Left", CStr(PixelsToTwipsX(.Left)))
                SaveSetting(appTitle, "Settings", .Name + "Top", CStr(PixelsToTwipsY(.Top)))
                SaveSetting(appTitle, "Settings", .Name + "Width", CStr(PixelsToTwipsX(.Width)))
                SaveSetting(appTitle, "Settings", .Name + "Height", CStr(PixelsToTwipsY(.Height)))
            End If
        End With

    End Sub

    ''' <summary>
    ''' get the saved settings for this form, if none use the default given
    ''' </summary>
    ''' <param name="appTitle">the title of the application</param>
    ''' <param name="objForm">a form</param>
    ''' <param name="defaultLeft">a default value if no saved value exists</param>
    ''' <param name="defaultTop">a default value if no saved value exists</param>
    ''' <param name="defaultWidth">a default value if no saved value exists</param>
    ''' <param name="defaultHeight">a default value if no saved value exists</param>
    Public Shared Sub LoadFormSettings(ByVal appTitle As String, ByRef objForm As Form, ByVal defaultLeft As Integer, ByVal defaultTop As Integer, ByVal defaultWidth As Integer, ByVal defaultHeight As Integer)

        With objForm

            ' Window state is applied before the bounds, and the bounds are only set when the
            ' restored state is Normal. This method has no error handling, so a stored value that
            ' CInt or CDbl cannot convert throws to the caller.
            .WindowState = CInt(GetSetting(appTitle, "Settings", .Name + "WindowState", CStr(FormWindowState.Normal)))

            If .WindowState = FormWindowState.Normal Then

                ' A default of -1 or less leaves that bound untouched, even if a value is saved.
                ' Defaults are in twips like the stored values; for example, defaultWidth 9000
                ' gives 600 pixels at 96 DPI.
                If defaultLeft > -1 Then
                    .Left = CInt(TwipsToPixelsX(CDbl(GetSetting(appTitle, "Settings", .Name + "Left", CStr(defaultLeft)))))
                End If
                If defaultTop > -1 Then
                    .Top = CInt(TwipsToPixelsY(CDbl(GetSetting(appTitle, "Settings", .Name + "Top", CStr(defaultTop)))))
                End If
                If defaultWidth > -1 Then
                    .Width = CInt(TwipsToPixelsX(CDbl(GetSetting(appTitle, "Settings", .Name + "Width", CStr(defaultWidth)))))
                End If
                If defaultHeight > -1 Then
                    .Height = CInt(TwipsToPixelsY(CDbl(GetSetting(appTitle, "Settings", .Name + "Height", CStr(defaultHeight)))))
                End If

            End If

        End With

    End Sub

End Class
