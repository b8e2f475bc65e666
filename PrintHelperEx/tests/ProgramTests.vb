''' <summary>
''' Each test starts the built program as a user would: mono, a request file, and settings under
''' a HOME of the test's own (profile "Prof", section "Sec"), then checks what it did.
''' </summary>
Public Class ProgramTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own empty folder; the
    ''' trailing slash lets paths be built by plain concatenation.
    ''' </summary>
    Private ReadOnly m_dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "PrintHelperEx.Tests", Guid.NewGuid().ToString("N"))).FullName & "/"

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete also removes the Mono settings tree that WriteSettings put under
        ' this folder, since HOME points here.
        Directory.Delete(m_dir, True)
    End Sub

    Private Shared Function Request(ByVal style As String, ByVal file As String) As String
        ' The tags are the four that Main reads. Section is Sec, so the program's settings lookups
        ' hit the section that WriteSettings fills.
        Return "<Request><Section>Sec</Section><FriendlyName>Test</FriendlyName><PrintStyle>" & style & "</PrintStyle><FileToPrint>" & file & "</FileToPrint></Request>"
    End Function

    ''' <summary>
    ''' Writes the settings, the request (none: the program gets no argument) and, when printer
    ''' settings are given, a PageSettings.xml that prints to out.ps; runs the program and returns
    ''' its standard output followed by the log.
    ''' </summary>
    Private Function Run(ByVal req As String, Optional ByVal printer As String = Nothing, Optional ByVal sectionValues As String = "", Optional ByVal logWanted As String = "1") As String
        ' CurrentProfile=Prof makes Main set m_appTitle to Prof, so every later
        ' GetSetting(m_appTitle, ...) reads the Prof tree written next.
        WriteSettings("ElnetoSoftware", "ElnetoSoftware", "CurrentProfile=Prof")
        ' AppDataFolder ends in a slash, so FetchPageSettings finds m_dir & "PageSettings.xml";
        ' the log goes to log.txt here, which Run reads back.
        WriteSettings("Prof", "ElnetoSoftware", "LogFileWanted=" & logWanted & ";LogFilePathName=" & m_dir & "log.txt;AppDataFolder=" & m_dir)
        ' Each Run rewrites this file, even with no values, so settings saved by an earlier run in
        ' the same test are cleared and Saved() shows only what this run stored.
        WriteSettings("Prof", "Sec", sectionValues)
        If printer IsNot Nothing Then
            ' This is PageSettings in the XmlSerializer shape that FetchPageSettings reads, and
            ' PrintToFile sends the job to out.ps for PrintedPages to scan. Without a printer, a
            ' file from an earlier run is left as it was.
            File.WriteAllText(m_dir & "PageSettings.xml", "<PageSettings><PrinterSettings>" & printer & "<PrintFileName>" & m_dir & "out.ps</PrintFileName><PrintToFile>true</PrintToFile></PrinterSettings></PageSettings>")
        End If
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PrintHelperEx.exe")
        ' The exe path is quoted so that a folder with spaces stays one argument.
        Dim info As New Diagnostics.ProcessStartInfo("mono", """" & exe & """")
        If req IsNot Nothing Then
            File.WriteAllText(m_dir & "request.xml", req)
            ' With req Nothing no argument is passed, so Main's CommandLineArgs.Item(0) raises
            ' before any section is read.
            info.Arguments &= " """ & m_dir & "request.xml"""
        End If
        ' Redirecting standard output requires UseShellExecute to be False; the Word stub's lines
        ' arrive through this pipe.
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.WorkingDirectory = m_dir
        ' Mono keeps GetSetting values under HOME/.mono, so this points the program at the
        ' settings WriteSettings wrote.
        info.EnvironmentVariables("HOME") = m_dir
        ' MONO_IOMAP=all lets Mono accept backslashes and case differences in paths, such as the
        ' default app data folder.
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Diagnostics.Process = Diagnostics.Process.Start(info)
            ' The output is read to the end before waiting, so a full pipe cannot block the child
            ' while the test waits on it; the wait is capped at 60 seconds.
            Dim output As String = p.StandardOutput.ReadToEnd()
            Assert.True(p.WaitForExit(60000))
            ' Standard output comes first, then the log if the run wrote one.
            Return output & If(File.Exists(m_dir & "log.txt"), File.ReadAllText(m_dir & "log.txt"), "")
        End Using
    End Function

    ''' <summary>
    ''' Settings as Mono keeps them for GetSetting: values given as "Name=Value;Name=Value".
    ''' </summary>
    Private Sub WriteSettings(ByVal app As String, ByVal section As String, ByVal values As String)
        ' This mirrors Mono's layout for VB settings with lowercased names: ("Prof", "Sec") lands
        ' in .../prof/sec/values.xml, the file that Saved reads.
        Dim folder As String = Path.Combine(m_dir, ".mono/registry/CurrentUser/software/vb and vba program settings", app.ToLower(), section.ToLower())
        Dim xml As String = "<values>"
        For Each pair As String In values.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
            ' The name is the text before the first equals sign and the value is all after it, so
            ' "A=b=c" gives name A and value "b=c". Empty entries are dropped, so "" writes
            ' "<values></values>".
            xml &= "<value name=""" & pair.Split("="c)(0) & """ type=""string"">" & pair.Substring(pair.IndexOf("="c) + 1) & "</value>"
        Next
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "values.xml"), xml & "</values>")
    End Sub

    Private Function Saved() As String
        ' ConvertToTiff saves SavedTIFFilename under the current profile and m_section, which are
        ' Prof and Sec here.
        Return File.ReadAllText(Path.Combine(m_dir, ".mono/registry/CurrentUser/software/vb and vba program settings/prof/sec/values.xml"))
    End Function

    ''' <summary>
    ''' A PDF of blank pages of one size, written by hand.
    ''' </summary>
    Private Function MakePdf(ByVal name As String, ByVal width As Integer, ByVal height As Integer, ByVal pages As Integer) As String
        ' Object 1 is the catalog; object 2, the page tree, is filled in once the kids are known.
        Dim objs As New List(Of String) From {"<< /Type /Catalog /Pages 2 0 R >>", ""}
        Dim kids As String = ""
        For i As Integer = 1 To pages
            objs.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 " & width & " " & height & "] >>")
            ' Page i is object i + 2: for two pages, kids is "3 0 R 4 0 R ".
            kids &= (i + 2) & " 0 R "
        Next
        objs(1) = "<< /Type /Pages /Kids [" & kids & "] /Count " & pages & " >>"
        Dim pdf As New Text.StringBuilder("%PDF-1.4" & vbLf)
        ' There is one xref entry per object plus the free entry 0, hence objs.Count + 1.
        Dim xref As String = "xref" & vbLf & "0 " & (objs.Count + 1) & vbLf & "0000000000 65535 f " & vbLf
        For i As Integer = 0 To objs.Count - 1
            ' Each object's offset is the builder's length before it is appended, written as ten
            ' digits; the text is ASCII, so characters equal bytes.
            xref &= pdf.Length.ToString("D10") & " 00000 n " & vbLf
            pdf.Append((i + 1) & " 0 obj" & vbLf & objs(i) & vbLf & "endobj" & vbLf)
        Next
        ' startxref is pdf.Length because the xref table is written right after the last object.
        File.WriteAllText(m_dir & name, pdf.ToString() & xref & "trailer" & vbLf & "<< /Size " & (objs.Count + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & pdf.Length & vbLf & "%%EOF" & vbLf)
        Return m_dir & name
    End Function

    Private Function PrintedPages() As String()
        ' Each printed page leaves one %%Page: comment in the PostScript, so the count of these
        ' lines is the page count.
        Return Array.FindAll(File.ReadAllLines(m_dir & "out.ps"), Function(l) l.StartsWith("%%Page:"))
    End Function

    <Fact>
    Public Sub ConvertMakesATiffBesideThePdfAndSavesItsPath()
        Dim pdf As String = MakePdf("two.pdf", 612, 792, 2)
        ' The file name may come as "CDATA[path]".
        Run(Request("Convert", "CDATA[" & pdf & "]"))
        ' Two PDF pages must give two TIFF frames, the second appended to the first.
        Using tif As Drawing.Image = Drawing.Image.FromFile(m_dir & "two.tif")
            Assert.Equal(2, tif.GetFrameCount(Drawing.Imaging.FrameDimension.Page))
        End Using
        ' The angle brackets pin the saved value to exactly the TIFF path.
        Assert.Contains(">" & m_dir & "two.tif<", Saved())

        Dim log As String = Run(Request("Convert", m_dir & "missing.pdf"))
        Assert.Contains(">Error<", Saved())
        Assert.Contains("Sec.PrintHelperEx.ConvertToTiff" & vbTab & "Error occurred at line 4.", log)
    End Sub

    <Fact>
    Public Sub BuiltInPrintsEveryPageInOneJobLandscapeWhenTheFirstPageIsWide()
        ' The 792 by 612 page is wider than tall, and ReduceToFit=2 maps to the Fill scale type,
        ' as RuleTests checks.
        Dim log As String = Run(Request("BuiltIn", MakePdf("wide.pdf", 792, 612, 2)), "<Copies>1</Copies>", "ReduceToFit=2")
        Assert.Equal(2, PrintedPages().Length)
        ' A line of the form "%%DocumentMedia: name width height ..." splits so that index 2 is
        ' the width and index 3 the height.
        Dim media() As String = Array.Find(File.ReadAllLines(m_dir & "out.ps"), Function(l) l.StartsWith("%%DocumentMedia:")).Split(" "c)
        Assert.True(CInt(media(2)) > CInt(media(3)))
        Assert.Contains("Page scale type: Fill", log)
        Assert.Contains("Printing in Landscape mode", log)
        Assert.Contains("Successfully submitted PDF print job", log)
    End Sub

    <Fact>
    Public Sub ImageFilesPrintEveryPage()
        ' The three-page TIFF is made by the program's own conversion.
        Run(Request("Convert", MakePdf("three.pdf", 612, 792, 3)))
        ' A .tif extension is neither HTML nor PDF, so Main sends it to the image route.
        Dim log As String = Run(Request("BuiltIn", m_dir & "three.tif"), "<Copies>1</Copies>")
        Assert.Equal(3, PrintedPages().Length)
        Using jpeg As New Drawing.Bitmap(300, 200)
            jpeg.Save(m_dir & "photo.jpg", Drawing.Imaging.ImageFormat.Jpeg)
        End Using
        log = Run(Request("BuiltIn", m_dir & "photo.jpg"), "<Copies>1</Copies>")
        Assert.Single(PrintedPages())
        Assert.Contains("Successfully printed " & m_dir & "photo.jpg", log)
    End Sub

    <Fact>
    Public Sub WordPrintsWithTheSettingsRangeCopiesCollateAndMarginsInPointsAndQuitsOnError()
        File.WriteAllText(m_dir & "mail.html", "<html><body>Hello</body></html>")
        ' The .html extension sends Main to frmPrintHTML; the Word style and these printer
        ' settings shape the stub's PrintOut line checked below.
        Dim output As String = Run(Request("Word", m_dir & "mail.html"), "<Collate>true</Collate><Copies>2</Copies><FromPage>2</FromPage><PrintRange>SomePages</PrintRange><ToPage>3</ToPage>")
        Assert.Contains("Word PrintOut: " & m_dir & "mail.html; printer PDF; Background False; Range wdPrintRangeOfPages; Pages 2-3; Copies 2; Collate True; Duplex False; margins top 72 bottom 72 left 72 right 72;", output)
        Assert.Contains("Successfully printed " & m_dir & "mail.html", output)

        ' The stub's Open throws for a missing file, so PrintOut never runs, yet Quit still does.
        output = Run(Request("Word", m_dir & "gone.html"), "<Copies>1</Copies>")
        Assert.DoesNotContain("Word PrintOut", output)
        Assert.Contains("Sec.PrintHTMLW" & vbTab & "Error occurred at line & 10.", output)
        Assert.Contains("Word Quit", output)
    End Sub

    <Fact>
    Public Sub BrowserRouteEndsAfterTheWaitAndLogsIt()
        File.WriteAllText(m_dir & "mail.htm", "<html><body>Hello</body></html>")
        Dim watch As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        ' An .htm file also goes to frmPrintHTML; with the IE style the run is expected to wait
        ' about three seconds before giving up.
        Dim log As String = Run(Request("IE", m_dir & "mail.htm"), "<Copies>1</Copies>")
        Assert.True(watch.Elapsed.TotalSeconds >= 3)
        Assert.Contains("Gave up waiting for the page to print after 3 seconds", log)
        Assert.Contains("Finishing HTML print job", log)
    End Sub

    <Fact>
    Public Sub AdobeRouteLogsItsFailureAndEnds()
        ' Main ignores the Booleans from Initialize, StartPrinting and FinishPrinting, so after
        ' Initialize fails the other two still run and are logged.
        Dim log As String = Run(Request("Acrobat", MakePdf("two.pdf", 612, 792, 2)), "<Copies>1</Copies>")
        Assert.Contains("Sec.AdobeInitializePrintingPDFs" & vbTab & "Error occurred at line 6.", log)
        ' The command gives the file before the printer, whose name Initialize didn't get here.
        Assert.Contains("Cmd: """ & m_dir & "two.pdf"" """"", log)
        Assert.Contains("Sec.AdobeStartPrintingPDFs", log)
        Assert.Contains("Finishing print job", log)
    End Sub

    <Fact>
    Public Sub WithoutLoggingOnlyErrorsAreLoggedAndMainLogsItsErrorsWithTheSection()
        ' With no FriendlyName element, Item(0) is Nothing and Main's error path runs after
        ' m_section was set, so the title carries Sec. With logging off, this error is the only
        ' log line.
        Dim log As String = Run("<Request><Section>Sec</Section><PrintStyle>BuiltIn</PrintStyle></Request>", logWanted:="0")
        Assert.Single(File.ReadAllLines(m_dir & "log.txt"))
        Assert.Contains("PrintHelper.Main (Sec)" & vbTab & "Error occurred.", log)

        ' With no argument Main fails before reading Section, so the title shows empty
        ' parentheses.
        log = Run(Nothing)
        Assert.Contains("PrintHelper.Main ()" & vbTab & "Error occurred.", log)
    End Sub

End Class
