Imports C1.Win.C1FlexGrid.Classic

''' <summary>
''' The jobs that read and write files: hosts, pictures, grid layouts, the error log, the app data
''' folder. PROGRAMDATA is the scratch folder of stubs/with-mariadb.sh.
''' </summary>
Public Class FileTests

    <Fact>
    Public Sub GetAppDataPath_IsTheBrisaLinFolderUnderProgramData()
        Assert.Equal(Environ("PROGRAMDATA") & "\BrisaLin\", ClsGlobal.GetAppDataPath())
    End Sub

    <Fact>
    Public Sub RecordError_AppendsEachEntryToErrorTxt()
        Dim sLog As String = ClsGlobal.GetAppDataPath() & "Error.txt"
        File.Delete(sLog)
        ClsGlobal.RecordError("First failure", MsgBoxStyle.Critical, False)
        ClsGlobal.RecordError("Second failure", MsgBoxStyle.Critical, False)
        Dim sText As String = File.ReadAllText(sLog)
        Assert.Matches(":First failure(.|\n)*:Second failure$", sText)
    End Sub

    <Fact>
    Public Sub CheckHostsFileOk_AppendsTheBrisaLinLineOnce()
        ' Environment.SpecialFolder.System is empty under Mono, so the system folder is "\" and,
        ' under MONO_IOMAP, the hosts file is /Drivers/etc/hosts.
        Dim bMadeFolder As Boolean = Not Directory.Exists("/Drivers")
        Directory.CreateDirectory("/Drivers/etc")
        Try
            File.WriteAllText("/Drivers/etc/hosts", "127.0.0.1 localhost")
            Assert.True(ClsGlobal.CheckHostsFileOk())
            Assert.True(ClsGlobal.CheckHostsFileOk())
            Assert.Equal("127.0.0.1 localhost" & Environment.NewLine & "203.0.113.65     BRISALIN", File.ReadAllText("/Drivers/etc/hosts"))
        Finally
            If bMadeFolder Then Directory.Delete("/Drivers", True) Else File.Delete("/Drivers/etc/hosts")
        End Try
    End Sub

    <Fact>
    Public Sub GetPicture_FindsTheCaptionsImageInImages()
        Dim oGlobal As New ClsGlobal With {.AppPath = ScratchDir()}
        Directory.CreateDirectory(oGlobal.AppPath & "/Images")
        Using bmp As New Bitmap(3, 2)
            bmp.Save(oGlobal.AppPath & "/Images/Cost_Ha.gif", Imaging.ImageFormat.Gif)
        End Using
        ' Image.FromFile is not mapped by MONO_IOMAP: a link named by the backslash path the code
        ' builds lets libgdiplus open it.
        symlink(oGlobal.AppPath & "/Images/Cost_Ha.gif", oGlobal.AppPath & "\Images\Cost_Ha.gif")

        Dim sCaption As String = "<Cost/Ha>"
        Using img As Image = oGlobal.GetPicture(sCaption)
            Assert.Equal(New Size(3, 2), img.Size)
        End Using
        Assert.Equal("Cost/Ha", sCaption)
        Assert.Null(oGlobal.GetPicture("Missing"))
    End Sub

    <Fact>
    Public Sub SaveGridThenLoadGrid_KeepTheColumnWidths()
        Directory.CreateDirectory(ClsGlobal.GetAppDataPath() & "Grids")
        Dim grdSaved As New C1FlexGridClassic With {.Name = "grdStock", .Cols = 3}
        grdSaved.ColWidth(0) = 40
        grdSaved.ColWidth(1) = 80
        grdSaved.ColWidth(2) = 120
        ClsGlobal.SaveGrid(grdSaved, "2")

        Dim grdLoaded As New C1FlexGridClassic With {.Name = "grdStock", .Cols = 3}
        ClsGlobal.LoadGrid(grdLoaded, "2")
        Assert.Equal({40, 80, 120}, {grdLoaded.ColWidth(0), grdLoaded.ColWidth(1), grdLoaded.ColWidth(2)})

        ' A grid with fewer columns than were saved takes the widths of the columns it has.
        Dim grdNarrow As New C1FlexGridClassic With {.Name = "grdStock", .Cols = 2}
        ClsGlobal.LoadGrid(grdNarrow, "2")
        Assert.Equal({40, 80}, {grdNarrow.ColWidth(0), grdNarrow.ColWidth(1)})
    End Sub

    <Fact>
    Public Sub LoadArray_AppendsTheArrayRowsAndWidensTheColumns()
        Dim grd As New C1FlexGridClassic With {.Rows = 1, .Cols = 2}
        grd(0, 0) = "Header"
        Dim arr(2, 1) As Object
        arr(0, 0) = "a" : arr(1, 0) = "b" : arr(2, 0) = "c"
        arr(0, 1) = 1 : arr(1, 1) = 2 : arr(2, 1) = 3

        ClsGlobal.LoadArray(arr, grd)

        Assert.Equal(3, grd.Rows)
        Assert.Equal(3, grd.Cols)
        Assert.Equal("Header", grd(0, 0))
        Assert.Equal({"a", "b", "c"}, {grd(1, 0), grd(1, 1), grd(1, 2)})
        Assert.Equal({1, 2, 3}, {grd(2, 0), grd(2, 1), grd(2, 2)})
        Assert.Throws(Of Exception)(Sub() ClsGlobal.LoadArray(New Object() {1}, grd))
    End Sub

End Class
