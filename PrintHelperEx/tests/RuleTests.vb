''' <summary>
''' The rules the routes rest on, called in this process under xvfb. GetSetting reads this user's
''' own settings here, so the tests write them under names of their own and delete them after.
''' </summary>
Public Class RuleTests
    Implements IDisposable

    Private Const App As String = "PrintHelperEx.Tests"
    Private ReadOnly m_dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), App, Guid.NewGuid().ToString("N"))).FullName & "/"

    Public Sub New()
        PrintHelperEx.Global_Renamed.m_appTitle = App
        PrintHelperEx.Global_Renamed.m_section = App
        SaveSetting(App, "ElnetoSoftware", "AppDataFolder", m_dir)
        SaveSetting(App, "ElnetoSoftware", "LogFilePathName", m_dir & "log.txt")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DeleteSetting(App)
        Directory.Delete(m_dir, True)
    End Sub

    Private Function ScaleMode(ByVal form As PrintHelperEx.frmPrintPDF, ByVal name As String) As String
        Return GetType(PrintHelperEx.frmPrintPDF).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, Nothing).ToString()
    End Function

    <Fact>
    Public Sub ReduceToFitMapsToBothScaleModes()
        ' Both maps read ReduceToFit under the current profile, as the program does.
        Dim profile As String = GetSetting("ElnetoSoftware", "ElnetoSoftware", "CurrentProfile", "ElnetoSoftware - Outlook")
        Using form As New PrintHelperEx.frmPrintPDF()
            Try
                For Each c As String In {"0 None None", "1 ShrinkOnly Fit", "2 Fill ShrinkOnly", "7 ShrinkOnly Fit"}
                    SaveSetting(profile, App, "ReduceToFit", c.Split(" "c)(0))
                    Assert.Equal(c.Split(" "c)(1), ScaleMode(form, "FetchAtalasoftPageScaleType"))
                    Assert.Equal(c.Split(" "c)(2), ScaleMode(form, "FetchPageScaleType"))
                Next
            Finally
                DeleteSetting(profile, App)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub PrinterSettingsFallBackToCollateAndNumberOfCopies()
        ' A PageSettings.xml that holds no PageSettings is an error, and the printer settings
        ' then come from the section's Collate and NumberOfCopies.
        File.WriteAllText(m_dir & "PageSettings.xml", "<Other />")
        SaveSetting(App, App, "Collate", "True")
        SaveSetting(App, App, "NumberOfCopies", "3")
        Dim settings As Drawing.Printing.PrinterSettings = PrintHelperEx.Global_Renamed.FetchPrinterSettings()
        Assert.True(settings.Collate)
        Assert.Equal(3S, settings.Copies)
        Assert.Contains(App & ".FetchPageSettings" & vbTab & "Error occurred at line 4.", File.ReadAllText(m_dir & "log.txt"))
    End Sub

    <Fact>
    Public Sub TheLogIsInTheAppDataFolderByDefaultAndTruncateDeletesItPast2048000Bytes()
        DeleteSetting(App, "ElnetoSoftware", "LogFilePathName")
        Dim log As String = m_dir & "ElnetoSoftwareLog.txt"
        PrintHelperEx.Global_Renamed.YSUtil_MsgBox("Logged", MsgBoxStyle.OkOnly, App)
        Assert.Contains("Logged", File.ReadAllText(log))
        File.WriteAllBytes(log, New Byte(2047999) {})
        Assert.True(New PrintHelperEx.CLog().Truncate())
        Assert.True(File.Exists(log))
        File.WriteAllBytes(log, New Byte(2048000) {})
        Assert.True(New PrintHelperEx.CLog().Truncate())
        Assert.False(File.Exists(log))
    End Sub

End Class
