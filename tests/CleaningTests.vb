Imports System.IO

''' <summary>
''' Runs the form's real cleaning code on files it creates on disk, then checks what is left and the
''' rows written to the log form.
''' </summary>
Public Class CleaningTests

    Private ReadOnly appData As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)

    Private Shared Sub MakeFiles(ByVal ParamArray paths() As String)
        For Each file In paths
            Directory.CreateDirectory(Path.GetDirectoryName(file))
            System.IO.File.WriteAllText(file, "worm")
        Next
    End Sub

    <Fact>
    Public Sub StartCleansTheComputerAndOffersTheLog()
        Dim services = Path.Combine(appData, "WindowsServices")
        Dim helper = Path.Combine(appData, "Microsoft/Windows/Start Menu/Programs/Startup/helper.lnk")
        MakeFiles(Path.Combine(services, "helper.vbs"), Path.Combine(services, "sub/movemenoreg.vbs"), helper, "C:/Windows/System32/kavo.exe", "C:/Windows/System32/kavo0.dll", "C:/Windows/System32/other.dll")
        ' With helper.vbs read-only and hidden, the check that WindowsServices is gone also covers
        ' a folder holding such a file.
        File.SetAttributes(Path.Combine(services, "helper.vbs"), FileAttributes.ReadOnly Or FileAttributes.Hidden)
        Dim main = Ui.ShowMain()
        Dim texts As New List(Of String)
        Dim rows As String() = Nothing
        Dim busy As Boolean

        ' Steps answer modal forms in the order they open: Yes to the first box, then Yes to the
        ' success box after sampling the busy state, then read and close the log, then Yes to the
        ' box that closing the log raises.
        Ui.Answer(Ui.Box(DialogResult.Yes),
                  Sub(box)
                      ' Panel1 disabled and a marquee bar while the success box is open mean the
                      ' form still shows itself busy at that point.
                      busy = Not Ui.Control(Of Panel)(main, "Panel1").Enabled AndAlso Ui.Control(Of ProgressBar)(main, "ProgressBar1").Style = ProgressBarStyle.Marquee
                      Ui.Box(DialogResult.Yes, texts)(box)
                  End Sub,
                  Sub(log)
                      rows = Ui.Rows(log)
                      log.Close()
                  End Sub,
                  Ui.Box(DialogResult.Yes))
        Ui.Control(Of Button)(main, "btnStart").PerformClick()
        ' Pumps messages until the log has been read and Panel1 is enabled again, giving up after
        ' 20 seconds.
        Ui.Pump(Function() rows IsNot Nothing AndAlso Ui.Control(Of Panel)(main, "Panel1").Enabled)
        main.Hide()

        Assert.True(busy)
        Assert.Equal("本機清理成功！是否顯示記錄檔？ ", texts.Single)
        Assert.False(Directory.Exists(services))
        Assert.False(File.Exists(helper))
        ' kavo.exe and kavo0.dll account for the two kavo rows checked below, and other.dll must
        ' survive.
        Assert.Equal({"other.dll"}, Directory.GetFiles("C:/Windows/System32").Select(Function(f) Path.GetFileName(f)))
        Assert.Equal("Start to kill Computer virus.", rows.First)
        Assert.Contains("Deleted folder [WindowsServices] at %AppData%\.", rows)
        Assert.Contains("Deleted helper.vbs startup item.", rows)
        Assert.Equal(2, rows.Count(Function(r) r.StartsWith("Deleted kavo item")))
        Assert.Equal("Killed Computer virus successfully.", rows.Last)
    End Sub

    <Fact>
    Public Sub DriveCleaningRemovesTheWormAndProtectsWhenAsked()
        For Each protect In {True, False}
            Dim drive = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, Path.GetRandomFileName)).FullName
            MakeFiles(Path.Combine(drive, "WindowsServices/helper.vbs"), Path.Combine(drive, "photos.lnk"), Path.Combine(drive, "autorun.inf"), Path.Combine(drive, "ntdelect.com"), Path.Combine(drive, "docs/report.txt"))
            File.SetAttributes(Path.Combine(drive, "docs/report.txt"), FileAttributes.Hidden Or FileAttributes.ReadOnly)
            Dim main As New FmUSBVirusKiller

            ' KillVirus takes one argument, an array holding a "LABEL (path)" entry and the
            ' protect flag; it runs here on the test thread, and the assertions that follow rely
            ' on its results being in place once the call returns.
            Ui.Run(main, "KillVirus", New Object() {New Object() {"LABEL (" & drive & ")", protect}})

            Assert.Equal({"docs"}, Directory.GetDirectories(drive).Select(Function(d) Path.GetFileName(d)).Where(Function(d) d <> "autorun.inf"))
            Assert.Empty(Directory.GetFiles(drive))
            Assert.Equal(FileAttributes.Normal, File.GetAttributes(Path.Combine(drive, "docs/report.txt")))
            ' With protection on, a folder named autorun.inf takes the place of the file; without
            ' it, nothing by that name is left.
            Assert.Equal(protect, Directory.Exists(Path.Combine(drive, "autorun.inf")))
            Dim rows = Ui.Rows(CType(Ui.Field(main, "fmLogRecoder"), Form))
            Assert.Contains(String.Format("Find autorun.inf at {0}\.", drive), rows)
            Assert.Contains(String.Format("Deleted ntdelect.com at {0}\.", drive), rows)
        Next

        ' A drive that is gone when the run reaches it ends the run with the error shown and the panel enabled.
        Dim gone As New FmUSBVirusKiller
        Dim shown As New List(Of String)
        Ui.Run(gone, "FormController", False, True)
        Ui.Answer(Ui.Box(DialogResult.OK, shown))
        ' The random name under the temp folder is never created, so the drive is missing when the
        ' run reaches it.
        Ui.Run(gone, "KillVirus", New Object() {New Object() {"LABEL (" & Path.Combine(Path.GetTempPath, Path.GetRandomFileName) & ")", True}})
        Assert.Contains("Could not find", shown.Single)
        Assert.True(Ui.Control(Of Panel)(gone, "Panel1").Enabled)
    End Sub

End Class
