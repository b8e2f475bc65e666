' Runs one print request. Main takes the path of an XML request file from the first command-line
' argument and copies its Section, FriendlyName, PrintStyle and FileToPrint texts into the module
' fields, which the later routines read. Then it either turns the file into a multi-page TIFF or,
' going by the file extension, sends it to the HTML, PDF or image print form. Each routine here
' catches its own errors with On Error and reports them through YSUtil_MsgBox, which writes them
' to the CLog log.
Imports System.IO
Imports Gnostice.PDFOne

Partial Module Global_Renamed
    Friend Const SW_HIDE As Short = 0
    Private Const WM_CLOSE As Integer = &H10
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    Private Declare Function ShowWindow Lib "user32" (ByVal hWnd As Integer, ByVal nCmdShow As Integer) As Integer

    ''' <summary>
    ''' Only the exact value "Convert" picks TIFF conversion; any other value, including one never
    ''' set, takes the print path. Unlike the other fields, Main does not reset this one.
    ''' </summary>
    Public m_printStyle As String
    Public m_appTitle As String
    Public m_section As String
    Public m_friendlyName As String
    Public m_fileName As String

    Public Function FinishPrinting(ByVal myFrmPrintPDF As frmPrintPDF) As Boolean

        FinishPrinting = myFrmPrintPDF.FinishPrintingPDFs()

    End Function

    <STAThread()> _
    Public Sub Main()

        On Error GoTo Err_Main

        ' The current profile name becomes the registry application name for every later
        ' GetSetting and SaveSetting in this module, except ConvertToTiff, which reads the profile
        ' again itself.
        m_appTitle = GetSetting("ElnetoSoftware", "ElnetoSoftware", "CurrentProfile", "")
        m_section = ""
        m_friendlyName = ""
        m_fileName = ""

        Dim fileName As String
        ' If the program is started with no argument, Item(0) raises, and control goes to
        ' Err_Main.
        fileName = My.Application.CommandLineArgs.Item(0)


        'Open and load document
        WriteToLog("Main", "Loading request at " + fileName)
        Dim myDocument As New System.Xml.XmlDocument
        ' With no resolver, external DTDs and entities are not fetched while the request loads.
        myDocument.XmlResolver = Nothing
        myDocument.Load(fileName)

        '----- Section
        Dim xNodeList As System.Xml.XmlNodeList
        xNodeList = myDocument.GetElementsByTagName("Section")
        If Not (xNodeList Is Nothing) Then
            ' Only the first Section element is read. If there is none, Item(0) gives Nothing,
            ' reading InnerText raises, and control goes to Err_Main. The same holds for the next
            ' three elements.
            m_section = xNodeList.Item(0).InnerText
        End If
        xNodeList = Nothing


        '----- FriendlyName
        xNodeList = myDocument.GetElementsByTagName("FriendlyName")
        If Not (xNodeList Is Nothing) Then
            m_friendlyName = xNodeList.Item(0).InnerText
        End If
        xNodeList = Nothing


        '----- PrintStyle
        xNodeList = myDocument.GetElementsByTagName("PrintStyle")
        If Not (xNodeList Is Nothing) Then
            m_printStyle = xNodeList.Item(0).InnerText
        End If
        xNodeList = Nothing

        '----- FileToPrint
        Dim xNode As System.Xml.XmlNode
        xNodeList = myDocument.GetElementsByTagName("FileToPrint")
        If Not (xNodeList Is Nothing) Then
            xNode = xNodeList.Item(0)
            m_fileName = xNodeList.Item(0).InnerText
            ' Text that starts with "CDATA" loses its first six characters and its last one. For
            ' example, "CDATA[C:\a.pdf]" has 15 characters, so Mid(…, 7, 8) gives "C:\a.pdf".
            If Left(m_fileName, 5) Like "CDATA" Then
                m_fileName = Mid(m_fileName, 7, Len(m_fileName) - 7)
            End If

        End If
        xNodeList = Nothing

        myDocument = Nothing


        If m_printStyle = "Convert" Then

            WriteToLog("Main", "Starting conversion job")
            ConvertToTiff(m_fileName)
            WriteToLog("Main", "Ending conversion job")

        Else 'this is the default print job
            Dim fileExt As String
            fileExt = Path.GetExtension(m_fileName)
            ' The extension is compared in upper case, so ".Html" matches. A file with no
            ' extension gets "" and falls through to the image branch.
            If fileExt.ToUpper = ".HTM" Or fileExt.ToUpper = ".HTML" Then

                WriteToLog("Main", "Initializing HTML print job")
                Dim frm As New frmPrintHTML
                frm.PrintIt()
                frm = Nothing
                WriteToLog("Main", "Finishing HTML print job")

            ElseIf fileExt.ToUpper = ".PDF" Then

                Dim frm As frmPrintPDF = New frmPrintPDF
                WriteToLog("Main", "Initializing print job")
                ' The PDF form goes through Initialize, then StartPrinting, then FinishPrinting,
                ' in that order, and is disposed only after all three.
                Initialize(frm)
                WriteToLog("Main", "Starting print job")
                StartPrinting(frm)
                WriteToLog("Main", "Finishing print job")
                FinishPrinting(frm)
                frm.Dispose()
                frm = Nothing


            Else
                Dim frm As frmPrintIMAGE = New frmPrintIMAGE
                frm.StartPrintingImages(m_fileName)

                frm = Nothing
            End If

        End If


        Exit Sub
' Any error in Main ends here. It is logged with the section in the title and is not raised again.
Err_Main:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, _
        MsgBoxStyle.OkOnly, "PrintHelper.Main (" & m_section & ")")

    End Sub

    Public Sub WriteToLog(ByRef functionName As String, ByRef msg As String)
        Dim o As New CLog
        o.SaveMessage("PrintHelperEx", functionName, msg, False)
        o = Nothing
    End Sub

    ''' <summary>
    ''' Nothing is displayed here. The message is written to CLog, with the title as the function
    ''' name and the final flag set to True, where WriteToLog passes False.
    ''' </summary>
    Public Sub YSUtil_MsgBox(ByRef msg As String, ByRef buttons As MsgBoxStyle, ByRef title As String)


        Dim o As New CLog
        o.SaveMessage("PrintHelperEx", title, msg, True)
        o = Nothing

    End Sub

    Public Function YSUtil_GetAppDataFolder() As String
        Dim myRet As String
        myRet = GetSetting(m_appTitle, "ElnetoSoftware", "AppDataFolder", "")
        If myRet = "" Then
            ' The fallback ends in a backslash, as a configured value must, because callers add
            ' file names straight onto it.
            myRet = My.Computer.FileSystem.SpecialDirectories.MyDocuments() + "\Elneto Software\"
        End If

        YSUtil_GetAppDataFolder = myRet
    End Function

    '/////////////////////////////////////////////////////////////////////
    Public Function FetchPageSettings() As System.Drawing.Printing.PageSettings
        On Error GoTo errFetchPageSettings
        Dim myLineNbr As Integer

        ' myLineNbr marks how far the function got, so the error handler can report where it
        ' failed.
        myLineNbr = 2

        myLineNbr = 4
        Dim myDefaultPageSetting As New System.Drawing.Printing.PageSettings
        'check if serialized file exists
        Dim s As System.Xml.Serialization.XmlSerializer
        Dim t As IO.StreamReader
        Dim myFilSpec As String

        s = New System.Xml.Serialization.XmlSerializer(myDefaultPageSetting.GetType)
        myFilSpec = YSUtil_GetAppDataFolder() + "PageSettings.xml"
        ' With no saved file, a new default PageSettings is returned. If reading fails, the
        ' handler runs before the result is set, so the function returns Nothing.
        If My.Computer.FileSystem.FileExists(myFilSpec) Then
            t = New IO.StreamReader(myFilSpec)
            ' If the XML does not deserialize to a PageSettings, TryCast yields Nothing, and
            ' FetchPrinterSettings then falls back to the registry.
            myDefaultPageSetting = TryCast(s.Deserialize(t), System.Drawing.Printing.PageSettings)
            t.Close()
        End If

        FetchPageSettings = myDefaultPageSetting

        Exit Function
errFetchPageSettings:
        YSUtil_MsgBox("Error occurred at line " & myLineNbr & ".  Reason: " & Err.Description, _
        MsgBoxStyle.OkCancel, m_section & ".FetchPageSettings")
        If Not t Is Nothing Then t.Close()
    End Function
    '/////////////////////////////////////////////////////////////////////

    Public Function FetchPrinterSettings() As System.Drawing.Printing.PrinterSettings
        On Error GoTo errFetchPrinterSettings
        Dim myLineNbr As Integer

        myLineNbr = 2

        Dim myPageSettings As System.Drawing.Printing.PageSettings
        Dim myPrinterSettings As System.Drawing.Printing.PrinterSettings = Nothing
        myLineNbr = 4
        myPageSettings = FetchPageSettings()
        myLineNbr = 6
        If Not (myPageSettings Is Nothing) Then
            myPrinterSettings = myPageSettings.PrinterSettings
        End If


        ' This branch also handles a Nothing result from FetchPageSettings after an error there.
        If (myPrinterSettings Is Nothing) Then  'for backwards compatibility
            'create one
            myPrinterSettings = New System.Drawing.Printing.PrinterSettings
            myPrinterSettings.Collate = CBool(GetSetting(m_appTitle, m_section, "Collate", CStr(False)))
            ' NumberOfCopies goes through CInt and then CShort, so a stored value that is not
            ' numeric raises an error, and the function returns Nothing.
            myPrinterSettings.Copies = CShort(CInt(GetSetting(m_appTitle, m_section, "NumberOfCopies", CStr(1))))
        End If

        FetchPrinterSettings = myPrinterSettings

        Exit Function
errFetchPrinterSettings:
        YSUtil_MsgBox("Error occurred at line " & myLineNbr & ".  Reason: " & Err.Description, _
        MsgBoxStyle.OkCancel, m_section & ".FetchPrinterSettings")
    End Function

    Private Function ConvertToTiff(ByVal myTempPDFFullPath As String) As String
        On Error GoTo errConvertPDFToTiff
        Dim myPrevAppTitle As String
        Dim myLineNbr As Integer

        ConvertToTiff = ""

        ' The default profile here differs from Main's empty default. SavedTIFFilename is written
        ' under this profile name, not under m_appTitle.
        myPrevAppTitle = GetSetting("ElnetoSoftware", "ElnetoSoftware", "CurrentProfile", "ElnetoSoftware - Outlook")
        myLineNbr = 2
        Dim myPDFDecoder As New Atalasoft.Imaging.Codec.Pdf.PdfDecoder
        myLineNbr = 4
        Dim myFileStream As IO.FileStream = IO.File.OpenRead(myTempPDFFullPath)
        ' The TIFF is placed next to the PDF under the same name. FileMode.Create overwrites any
        ' earlier TIFF at that path.
        Dim myTempTIFFullPath As String = System.IO.Path.ChangeExtension(myTempPDFFullPath, ".tif")
        myLineNbr = 6
        Dim myOutputStream As New Atalasoft.Imaging.AtalaFileStream(myTempTIFFullPath, IO.FileMode.Create, IO.FileAccess.Write)
        myLineNbr = 8
        Dim myEncoder As New Atalasoft.Imaging.Codec.TiffEncoder(Atalasoft.Imaging.Codec.TiffCompression.Default)
        myLineNbr = 10
        ' Each PDF page is one frame. A PDF with zero frames leaves a TIFF file with nothing
        ' written to it.
        Dim myFrameCount As Integer = myPDFDecoder.GetFrameCount(myFileStream)

        Dim myImage As Atalasoft.Imaging.AtalaImage
        For frameNumber As Integer = 0 To myFrameCount - 1
            myLineNbr = 12
            myImage = myPDFDecoder.Read(myFileStream, frameNumber, Nothing)
            ' Frame 0 starts a new TIFF. From frame 1 on, Append is set, so each later page is
            ' added to the same file instead of replacing it.
            If frameNumber > 0 Then
                myEncoder.Append = True
            End If
            myLineNbr = 14
            ' The output stream is moved back to its start before every Save, so each Save sees
            ' the file from its beginning.
            myOutputStream.Seek(0, IO.SeekOrigin.Begin)
            myLineNbr = 16
            myEncoder.Save(myOutputStream, myImage, Nothing)
            myImage = Nothing
        Next


        myLineNbr = 18
        myFileStream.Close()
        myOutputStream.Close()

        myFileStream.Dispose()
        myOutputStream.Dispose()
        myEncoder = Nothing
        myPDFDecoder.Dispose()
        myPDFDecoder = Nothing
        myFileStream = Nothing
        myOutputStream = Nothing

        ' On success the TIFF path is both returned and stored under SavedTIFFilename. On failure
        ' "Error" is stored instead, so whoever reads the setting can tell the two outcomes apart.
        ConvertToTiff = myTempTIFFullPath
        SaveSetting(myPrevAppTitle, m_section, "SavedTIFFilename", myTempTIFFullPath)

        Exit Function
errConvertPDFToTiff:
        YSUtil_MsgBox("Error occurred at line " & myLineNbr & ".  Reason: " & Err.Description, _
        MsgBoxStyle.OkCancel, _
        m_section & ".PrintHelperEx.ConvertToTiff")
        ' After clearing the error the function returns "", the value set on entry.
        Err.Clear()
        SaveSetting(myPrevAppTitle, m_section, "SavedTIFFilename", "Error")
        ' What was opened before the error is let go, so neither file stays locked.
        If Not myFileStream Is Nothing Then myFileStream.Close()
        If Not myOutputStream Is Nothing Then myOutputStream.Close()
        If Not myPDFDecoder Is Nothing Then myPDFDecoder.Dispose()

    End Function

End Module
