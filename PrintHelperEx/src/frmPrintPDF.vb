' Prints a PDF file from a form that is kept hidden, choosing one of two paths by m_printStyle.
' Callers use InitializePrintingPDFs, StartPrintingPDFs and FinishPrintingPDFs in that order. With
' "BuiltIn", the whole job is rendered and spooled through Atalasoft during the first call, and
' the other two calls just return True. Any other style looks up the program associated with the
' file, launches it with print switches in the second call, and in the third waits and then kills
' processes of that program's name, sharing m_acroPath, m_printerName, m_printOptions and
' m_closeAcrobat between steps. A Gnostice PDFOne path with the same three-step shape is also kept
' here.
Imports System.Drawing.Printing
Imports Atalasoft.Imaging

Friend Class frmPrintPDF
    Inherits System.Windows.Forms.Form


#Region "Windows DLL Functions"
    ''' <summary>
    ''' PauseFor uses this to wait in half-second slices.
    ''' </summary>
    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)

    ''' <summary>
    ''' These are the ANSI entry points, so FindExecutable writes a NUL-terminated path into the
    ''' fixed-length string buffer passed as lpResult.
    ''' </summary>
    Private Declare Function FindExecutable Lib "shell32.dll" Alias "FindExecutableA" (ByVal lpFile As String, ByVal lpDirectory As String, ByVal lpResult As String) As Integer
    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hWnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer

    Const WM_CLOSE As Integer = &H10

    ''' <summary>
    ''' Shell error codes that GetFileError turns into readable text; FindExecutable and
    ''' ShellExecute report failure with a result of 32 or less.
    ''' </summary>
    Const SE_ERR_FNF As Short = 2           'file not found
    Const SE_ERR_PNF As Short = 3           'path not found
    Const SE_ERR_ACCESSDENIED As Short = 5  'access denied
    Const SE_ERR_OOM As Short = 8           'out of memory
    Const SE_ERR_DLLNOTFOUND As Short = 32
    Const SE_ERR_SHARE As Short = 26
    Const SE_ERR_ASSOCINCOMPLETE As Short = 27
    Const SE_ERR_DDETIMEOUT As Short = 28
    Const SE_ERR_DDEFAIL As Short = 29
    Const SE_ERR_DDEBUSY As Short = 30
    Const SE_ERR_NOASSOC As Short = 31
    Const ERROR_BAD_FORMAT As Short = 11  'invalid EXE file or error in EXE image

    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As Integer) As Integer
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer

#End Region

#Region "form-level variables for printing PDFS"
    ''' <summary>
    ''' Declared WithEvents so that m_pdfPrinter_AfterPrintPage is bound to whichever printer
    ''' instance the Gnostice path creates.
    ''' </summary>
    Private WithEvents m_pdfPrinter As Gnostice.PDFOne.PDFPrinter.PDFPrinter
    ''' <summary>
    ''' Holds the 128-character buffer filled by FindExecutable; readers take only the part before
    ''' the first NUL.
    ''' </summary>
    Dim m_acroPath As String
    ''' <summary>
    ''' Set in AdobeInitializePrintingPDFs and appended, quoted, to the command line in
    ''' AdobeStartPrintingPDFs.
    ''' </summary>
    Dim m_printerName As String
    Dim m_printOptions As String
    ''' <summary>
    ''' Stays False until the Adobe initialize step succeeds, so AdobeFinishPrintingPDFs kills
    ''' nothing after a failed lookup.
    ''' </summary>
    Dim m_closeAcrobat As Boolean
#End Region

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
        ' Hides the form before it can first be shown.
        Form_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' On a runtime error, the handler shows a message and the function returns False, the default
    ''' Boolean value.
    ''' </summary>
    Public Function InitializePrintingPDFs(ByRef pdfPathName As String) As Boolean

        On Error GoTo ErrorHandler

        If m_printStyle = "BuiltIn" Then
            InitializePrintingPDFs = AtalasoftPrintPDF(pdfPathName)
        Else
            InitializePrintingPDFs = AdobeInitializePrintingPDFs(pdfPathName)
        End If

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, m_section & ".InitializePrintingPDFs")
    End Function

    Public Function StartPrintingPDFs() As Boolean

        On Error GoTo ErrorHandler

        ' In the built-in path the job was already spooled during InitializePrintingPDFs, so there
        ' is nothing left to start.
        If m_printStyle = "BuiltIn" Then
            'do nothing here
            StartPrintingPDFs = True
        Else
            StartPrintingPDFs = AdobeStartPrintingPDFs()
        End If

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error " & Err.Number & " occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, m_section & ".StartPrintingPDFs")

    End Function

    Public Function FinishPrintingPDFs() As Boolean

        If m_printStyle = "BuiltIn" Then
            'do nothing here
            FinishPrintingPDFs = True
        Else
            FinishPrintingPDFs = AdobeFinishPrintingPDFs()
        End If

        ' Runs for both styles after the finish step. There is no error handler here, so an
        ' exception from the finish step reaches the caller before the form is closed.
        Me.Close()

    End Function

    Private Sub Form_Initialize_Renamed()
        Me.Visible = False
    End Sub

    Private Sub frmPrintPDF_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Load, Activated and Shown each re-hide the form, because showing or activating a form
        ' makes it visible again.
        Me.ShowInTaskbar = False
        Me.Visible = False
    End Sub

    Private Sub frmPrintPDF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Me.Visible = False
    End Sub

    Private Sub frmPrintPDF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Me.ShowInTaskbar = False
        Me.Visible = False

    End Sub

    ''' <summary>
    ''' Renders every page of the PDF as images and sends them to the printer. Returns True only
    ''' when it reaches the end; on an error it shows the step marker and returns False.
    ''' </summary>
    Function AtalasoftPrintPDF(ByVal strPath As String) As Boolean
        Dim iStep As Integer

        On Error GoTo ErrorHandler

        Dim atalaImg As AtalaImage
        Dim dotImagePrintDoc As Atalasoft.Imaging.WinControls.ImagePrintDocument

        Dim pgSettings As PageSettings
        Dim prSettings As PrinterSettings
        Dim imgSize As Size
        Dim viewer As Atalasoft.Imaging.WinControls.WorkspaceViewer

        iStep = 2

        ' The iStep markers appear in the error message: 4 points at decoder setup or Open, 6 at
        ' print setup, 8 at Print and 10 at disposal.
        iStep = 4
        ' Registers the PDF decoder so that the viewer can open a PDF. The add runs again on every
        ' call.
        Atalasoft.Imaging.Codec.RegisteredDecoders.Decoders.Add(New Atalasoft.Imaging.Codec.Pdf.PdfDecoder())

        viewer = New Atalasoft.Imaging.WinControls.WorkspaceViewer
        viewer.Open(strPath)

        iStep = 6

        dotImagePrintDoc = New Atalasoft.Imaging.WinControls.ImagePrintDocument(viewer.Images)
        ' StandardPrintController spools the job without the print-progress dialog that a
        ' PrintDocument shows by default.
        dotImagePrintDoc.PrintController = New System.Drawing.Printing.StandardPrintController
        dotImagePrintDoc.Center = True

        'set up the document name in the Spooler to be "section: file name"
        dotImagePrintDoc.DocumentName = m_section & ": " & System.IO.Path.GetFileName(strPath)
        ' Draws relative to the page margins instead of the printable-area corner.
        dotImagePrintDoc.OriginAtMargins = True
        dotImagePrintDoc.ScaleMode = FetchAtalasoftPageScaleType()

        pgSettings = FetchPageSettings()
        prSettings = FetchPrinterSettings()

        dotImagePrintDoc.DefaultPageSettings = pgSettings
        dotImagePrintDoc.PrinterSettings = prSettings

        ' Orientation is decided from the first page alone. For example, 1100×850 is wider than
        ' tall and gives landscape; a square page or 850×1100 gives portrait.
        atalaImg = viewer.Images.Item(0)
        imgSize = atalaImg.Size

        If imgSize.Width > imgSize.Height Then
            pgSettings.Landscape = True
            WriteToLog("AtalasoftPrintPDF", "Printing in Landscape mode")
        Else
            pgSettings.Landscape = False
            WriteToLog("AtalasoftPrintPDF", "Printing in Portrait mode")
        End If

        iStep = 8

        dotImagePrintDoc.Print()

        iStep = 10

        dotImagePrintDoc.Dispose()
        dotImagePrintDoc = Nothing

        viewer.Dispose()
        viewer = Nothing

        WriteToLog("AtalasoftPrintPDF", "Successfully submitted PDF print job")

        AtalasoftPrintPDF = True
        Exit Function

' The OkCancel answer is ignored. The document and viewer are disposed when they were created, and
' the function returns False.
ErrorHandler:
        'started seeing this error message in Vista when set for Landscape mode printing.
        'tried a number of things but could NOT figure out why a landscape bit map was too large to print. 
        'The fix was to use a driver that was setup for landscape printing. 
        YSUtil_MsgBox("Error occurred at line " & iStep & ". Reason: " & Err.Description, MsgBoxStyle.OkCancel, m_section & ".AtalasoftPrintPDF")
        If Not dotImagePrintDoc Is Nothing Then dotImagePrintDoc.Dispose()
        dotImagePrintDoc = Nothing
        If Not viewer Is Nothing Then viewer.Dispose()
        viewer = Nothing
    End Function

    ''' <summary>
    ''' Maps the stored ReduceToFit value onto an Atalasoft scale mode: 0 is None, 1 is ShrinkOnly
    ''' and 2 is Fill. Any other number keeps the ShrinkOnly default.
    ''' </summary>
    Private Function FetchAtalasoftPageScaleType() As Atalasoft.Imaging.WinControls.PrintScaleMode
        Dim iScaleType As Integer
        Dim strSection As String
        Dim eRetVal As Atalasoft.Imaging.WinControls.PrintScaleMode

        On Error GoTo ErrorHandler

        'default
        eRetVal = Atalasoft.Imaging.WinControls.PrintScaleMode.ShrinkOnly

        ' The current profile name becomes the registry application name under which the
        ' per-section options are read.
        strSection = GetSetting("ElnetoSoftware", "ElnetoSoftware", "CurrentProfile", "ElnetoSoftware - Outlook")
        ' GetSetting returns text that is converted to Integer here. A non-numeric value raises an
        ' error, and the function then returns the enum's default value instead of eRetVal.
        iScaleType = GetSetting(strSection, m_section, "ReduceToFit", 1)

        'values obtained from TOptionsPDF
        If iScaleType = 0 Then
            eRetVal = Atalasoft.Imaging.WinControls.PrintScaleMode.None
        ElseIf iScaleType = 1 Then
            eRetVal = Atalasoft.Imaging.WinControls.PrintScaleMode.ShrinkOnly
        ElseIf iScaleType = 2 Then
            eRetVal = Atalasoft.Imaging.WinControls.PrintScaleMode.Fill
        End If
        WriteToLog("FetchAtalasoftPageScaleType", "Page scale type: " & eRetVal.ToString)

        FetchAtalasoftPageScaleType = eRetVal
        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error " & Err.Number & " occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, m_section & ".FetchAtalasoftPageScaleType")
    End Function

#Region "GNOSTICE functions"
    ''' <summary>
    ''' Creates a new PDFOne printer and loads the file into it. Returns True only when the library
    ''' reports the document as loaded.
    ''' </summary>
    Private Function GnosticeInitializePrintingPDFs(ByRef pdfPathName As String) As Boolean

        On Error GoTo ErrorHandler

        GnosticeInitializePrintingPDFs = False

        m_pdfPrinter = New Gnostice.PDFOne.PDFPrinter.PDFPrinter("YOUR-PDFONE-PRODUCT-KEY")
        m_pdfPrinter.LoadDocument(pdfPathName)

        If m_pdfPrinter.PDFLoaded = True Then
            GnosticeInitializePrintingPDFs = True
        End If

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, m_section & ".GnosticeInitializePrintingPDFs")
    End Function

    ''' <summary>
    ''' Prints only when a document is loaded. Before the job is submitted, it sets scaling and
    ''' margin handling, prints the full range in normal order, and disables the status window.
    ''' </summary>
    Private Function GnosticeStartPrintingPDFs() As Boolean
        Dim eScaleType As Gnostice.PDFOne.PDFPrinter.PrintScaleType
        Dim pgSettings As PageSettings

        On Error GoTo ErrorHandler

        GnosticeStartPrintingPDFs = False

        If m_pdfPrinter.PDFLoaded = True Then

            pgSettings = FetchPageSettings()

            m_pdfPrinter.OffsetHardMargins = True

            eScaleType = FetchPageScaleType()

            m_pdfPrinter.PageScaleType = eScaleType
            m_pdfPrinter.PageSubRange = Gnostice.PDFOne.PDFPrinter.PrintSubRange.None
            m_pdfPrinter.ReversePageOrder = False
            m_pdfPrinter.ShowPrintStatus = False

            WriteToLog("GnosticeStartPrintingPDFs", "AutoRotate: " & m_pdfPrinter.AutoRotate.ToString)
            ' Logs the first page's rotation and the library's AutoRotate setting before
            ' AutoRotate is turned off, so the log shows the original values.
            WriteToLog("GnosticeStartPrintingPDFs", "RotationAngle: " & CType(m_pdfPrinter.Document.GetPage(1), Gnostice.PDFOne.CstPDFPage).RotationAngle)

            m_pdfPrinter.AutoRotate = False

            'set up the printer and settings for print from user's settings
            If Not pgSettings Is Nothing Then
                If Not pgSettings.PrinterSettings Is Nothing Then
                    WriteToLog("GnosticeStartPrintingPDFs", "Using print settings to print to " & pgSettings.PrinterSettings.PrinterName)
                    m_pdfPrinter.PrintOptions = pgSettings.PrinterSettings
                End If
            End If

            ' The spooler job name is "section: input file", the same form that the Atalasoft path
            ' uses.
            m_pdfPrinter.Print(m_section & ": " & m_pdfPrinter.InputFileName)
            WriteToLog("GnosticeStartPrintingPDFs", "Submitting print job")

            GnosticeStartPrintingPDFs = True
        End If

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error " & Err.Number & " occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, m_section & ".GnosticeStartPrintingPDFs")
    End Function

    Private Function GnosticeFinishPrintingPDFs() As Boolean
        GnosticeFinishPrintingPDFs = True
    End Function

    ''' <summary>
    ''' The stored value is mapped onto PDFOne scale types: 0 is None, 1 is Fit and 2 is ShrinkOnly.
    ''' Any other value keeps the Fit default.
    ''' </summary>
    Private Function FetchPageScaleType() As Gnostice.PDFOne.PDFPrinter.PrintScaleType
        Dim iScaleType As Integer
        Dim strSection As String
        Dim eRetVal As Gnostice.PDFOne.PDFPrinter.PrintScaleType

        On Error GoTo ErrorHandler

        'default
        eRetVal = Gnostice.PDFOne.PDFPrinter.PrintScaleType.Fit

        'ElnetoSoftware, ElnetoSoftware, CurrentProfile
        strSection = GetSetting("ElnetoSoftware", "ElnetoSoftware", "CurrentProfile", "ElnetoSoftware - Outlook")

        iScaleType = GetSetting(strSection, m_section, "ReduceToFit", 1)

        'values obtained from TOptionsPDF
        If iScaleType = 0 Then
            eRetVal = Gnostice.PDFOne.PDFPrinter.PrintScaleType.None
        ElseIf iScaleType = 1 Then
            eRetVal = Gnostice.PDFOne.PDFPrinter.PrintScaleType.Fit
        ElseIf iScaleType = 2 Then
            eRetVal = Gnostice.PDFOne.PDFPrinter.PrintScaleType.ShrinkOnly
        End If
        WriteToLog("FetchPageScaleType", "Page scale type: " & eRetVal.ToString)

        FetchPageScaleType = eRetVal
        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error " & Err.Number & " occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, m_section & ".FetchPageScaleType")
    End Function

    Private Sub m_pdfPrinter_AfterPrintPage(ByVal sender As Object, ByVal pageNumber As Integer, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles m_pdfPrinter.AfterPrintPage
        ' Closes the form once the page that has just printed is the last one; page numbers are
        ' compared directly with TotalPageCount.
        If pageNumber = m_pdfPrinter.TotalPageCount Then
            Me.Close()
        End If
    End Sub
#End Region

#Region "Adobe functions"
    ''' <summary>
    ''' Looks up the program registered for the PDF and records the target printer and switches for
    ''' AdobeStartPrintingPDFs. On failure it returns False and leaves m_closeAcrobat unchanged.
    ''' </summary>
    Private Function AdobeInitializePrintingPDFs(ByRef pdfPathName As String) As Boolean
        Dim iStep As Integer
        Dim intResult As Integer
        Dim pgSettings As PageSettings

        On Error GoTo ErrorHandler

        AdobeInitializePrintingPDFs = False

        iStep = 2
        ' m_fileName is stored here because the start step builds its command line from it, not
        ' from the argument.
        m_fileName = pdfPathName

        iStep = 6
        ' FindExecutable needs a writable buffer, so 128 spaces are allocated for it to fill.
        m_acroPath = New String(" ", 128)

        intResult = FindExecutable(pdfPathName, vbNullString, m_acroPath)

        If intResult <= 32 Then
            YSUtil_MsgBox("Error occurred: Acrobat could not be found on this computer.  Printing with the default mechanism", MsgBoxStyle.OkOnly, m_section & ".AdobeStartPrintingPDFs")
            Exit Function
        End If

        pgSettings = FetchPageSettings()
        ' Only the printer name is taken from the user's page settings; the launched program
        ' receives nothing else.
        m_printerName = pgSettings.PrinterSettings.PrinterName

        ' The text has padding on both sides, so the quoted file and printer names can be appended
        ' directly after /t.
        m_printOptions = " /s /h /o /t "
        m_closeAcrobat = True

        AdobeInitializePrintingPDFs = True
        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred at line " & iStep & ".  Reason: " & Err.Description, MsgBoxStyle.OkOnly, m_section & ".AdobeInitializePrintingPDFs")
    End Function

    Private Function AdobeStartPrintingPDFs() As Boolean
        Dim strMsg As String
        Dim cmd As String
        Dim iStep As Integer
        Dim intResult As Integer

        On Error GoTo ErrorHandler

        AdobeStartPrintingPDFs = False

        iStep = 2

        'compute print options.  this formulates the parameters for printing: /t takes the file, then the printer
        cmd = m_printOptions & Chr(34) & m_fileName & Chr(34) & " " & Chr(34) & m_printerName & Chr(34)
        WriteToLog("AdobeStartPrintingPDFs", "Cmd: " & cmd)

        ' The program that FindExecutable found (the path up to its NUL) is started with these
        ' parameters, and no window.
        intResult = ShellExecute(0, "open", Split(m_acroPath, vbNullChar)(0), cmd, "", SW_HIDE)

        ' If an error occurred, report it to the user
        If intResult <= 32 Then
            ' The Integer result is converted to Short for GetFileError; values of 32 or less fit
            ' without overflow.
            strMsg = "Error occurred.  Reason: " & GetFileError(intResult) & vbCrLf & "Operating on file: " & m_fileName
            YSUtil_MsgBox(strMsg, MsgBoxStyle.OkOnly, m_section & ".PrintAttachments")
            Exit Function
        End If

        AdobeStartPrintingPDFs = True
        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error " & Err.Number & " occurred at line " & iStep & ".  Reason: " & Err.Description, MsgBoxStyle.OkOnly, m_section & ".AdobeStartPrintingPDFs")
    End Function

    ''' <summary>
    ''' The print verb returns before the program has printed, so it gets time before the program
    ''' that FindExecutable found (the path up to its NUL, named without ".exe") is closed.
    ''' </summary>
    Private Function AdobeFinishPrintingPDFs() As Boolean
        ' Waits 10 seconds and then terminates by name; this runs only after a successful Adobe
        ' initialize step.
        If m_closeAcrobat Then
            PauseFor(10)
            ForceProcessTermination(System.IO.Path.GetFileNameWithoutExtension(Split(m_acroPath, vbNullChar)(0)))
        End If
        AdobeFinishPrintingPDFs = True
    End Function
#End Region

    ''' <summary>
    ''' Waits by polling Timer, which counts seconds since midnight, sleeping 500 ms per pass and
    ''' pumping messages so the form still handles events. An argument of 10 gives about 20 passes.
    ''' </summary>
    Private Sub PauseFor(ByRef iSeconds As Short)
        Dim startTime As Single
        startTime = Microsoft.VisualBasic.DateAndTime.Timer
        Do While Microsoft.VisualBasic.DateAndTime.Timer - startTime < iSeconds
            Sleep(500)
            System.Windows.Forms.Application.DoEvents()
        Loop
    End Sub

    ''' <summary>
    ''' Turns a shell error code into text; for example, 31 gives "No association for file
    ''' extension". A code not listed, such as 0, gives "Unknown error".
    ''' </summary>
    Private Function GetFileError(ByRef intResult As Short) As String
        Dim strError As String

        Select Case intResult
            Case SE_ERR_FNF
                strError = "File not found"
            Case SE_ERR_PNF
                strError = "Path not found"
            Case SE_ERR_ACCESSDENIED
                strError = "Access Denied"
            Case SE_ERR_OOM
                strError = "Out of memory"
            Case SE_ERR_DLLNOTFOUND
                strError = "DLL not found"
            Case SE_ERR_SHARE
                strError = "A sharing violation occurred"
            Case SE_ERR_ASSOCINCOMPLETE
                strError = "Incomplete or invalid file association"
            Case SE_ERR_DDETIMEOUT
                strError = "DDE Time out"
            Case SE_ERR_DDEFAIL
                strError = "DDE transaction failed"
            Case SE_ERR_DDEBUSY
                strError = "DDE busy"
            Case SE_ERR_NOASSOC
                strError = "No association for file extension"
            Case ERROR_BAD_FORMAT
                strError = "Invalid EXE file or error in EXE image"
            Case Else
                strError = "Unknown error"
        End Select

        GetFileError = strError
    End Function

    ''' <summary>
    ''' Kills every running process whose name matches, not only one launched here, and returns True
    ''' whether or not any were found. GetProcessesByName expects the name without ".exe".
    ''' </summary>
    Public Function ForceProcessTermination(ByRef processExeName As String) As Boolean
        ForceProcessTermination = False

        Dim aryProcesses() As System.Diagnostics.Process
        aryProcesses = System.Diagnostics.Process.GetProcessesByName(processExeName)

        If aryProcesses.GetLength(0) > 0 Then
            Dim nUBound As Integer
            Dim nLBound As Integer
            nLBound = aryProcesses.GetLowerBound(0)
            nUBound = aryProcesses.GetUpperBound(0)

            Dim i As Integer
            Dim p As System.Diagnostics.Process
            For i = nLBound To nUBound
                p = aryProcesses(i)
                ' No error handler is active, so an exception from Kill reaches the caller and
                ' leaves later processes untouched.
                p.Kill()
                p = Nothing
            Next
        End If

        ForceProcessTermination = True
    End Function


End Class
