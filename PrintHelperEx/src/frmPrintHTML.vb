#Region "Imports"
Imports Microsoft.Office.Interop.Word
#End Region

''' <summary>
''' Hidden form that prints one HTML file, either through a new Word instance or through a
''' WebBrowser control. Which one is chosen by m_printStyle.
''' </summary>
Friend Class frmPrintHTML
    Inherits System.Windows.Forms.Form

#Region "API"
    Private Declare Function GetTickCount Lib "kernel32" () As Integer
    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)
#End Region

#Region "Form Events"

    ''' <summary>
    '''    SWITCH IT BACK TO A NORMAL TYPE FORM BY HIDING IT.
    '''    THIS IS NECESSARY WHEN THE HTML PRINT IS F'D UP
    '''    AND HAS NO CONTROL BOX ON IT AND THE USER CAN'T
    '''    REACH THE WINDOW TO CLOSE IT.
    ''' </summary>
    Private Sub frmPrintHTML_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Hide again on every activation, so the form never stays on screen or in the taskbar
        ' while printing runs.
        Me.ShowInTaskbar = False
        Me.Visible = False
    End Sub

    Private Sub frmPrintHTML_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        Me.Visible = False
    End Sub

    ''' <summary>
    '''    Hide the form!
    ''' </summary>
    ''' <param name="eventSender">The event sender.</param>
    ''' <param name="eventArgs">The event args.</param>
    Private Sub frmPrintHTML_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.ShowInTaskbar = False
        Me.Visible = False
    End Sub

#End Region

#Region "Main Entry Point - PrintIt()"
    ''' <summary>
    ''' Depending on which printing style the user has chosen, call
    ''' the according function to print the attached html file.
    ''' </summary>
    ''' <returns>Success/Failure</returns>
    Public Function PrintIt() As Boolean
        ' Only the exact value "Word" picks Word. Any other value, including an empty one, goes to
        ' the browser path.
        If m_printStyle = "Word" Then
            Return PrintHTMLWithWord(m_fileName)
        Else
            Return PrintHTMLWithIE(m_fileName)
        End If
    End Function
#End Region

#Region "Method that Prints HTML Text using Microsoft Office Word"
    Private Function PrintHTMLWithWord(ByVal strPath As String) As Boolean
        On Error GoTo eTrap
        Dim iLine As Integer
        Dim pageSettings As Drawing.Printing.PageSettings
        Dim pageSetup As Microsoft.Office.Interop.Word.PageSetup
        Dim objPrinterSettings As Drawing.Printing.PrinterSettings
        Dim enuPageRange As WdPrintOutRange
        Dim objWord As Microsoft.Office.Interop.Word.Application
        Dim objDoc As Microsoft.Office.Interop.Word.Document
        Dim bCollateCopies As Boolean
        Dim iCopies As Short
        Dim duplex As System.Drawing.Printing.Duplex
        Dim strPageRange As String
        Dim iStartPage As Integer
        Dim iEndPage As Integer

        ' iLine marks the last step reached, so the message at eTrap can name the step that
        ' failed.
        iLine = 2
        PrintHTMLWithWord = False

        WriteToLog("PrintHTMLW", "Preparing to print " & strPath)

        ''
        '' SNAG THE CURRENT PAGE SETTINGS (OR CREATE A NEW ONE)...
        ''
        iLine = 4
        pageSettings = FetchPageSettings()
        objPrinterSettings = FetchPrinterSettings()

        ''
        '' SETUP MICROSOFT WORD
        '' -----------------------------------------------------------
        iLine = 6
        objWord = New Microsoft.Office.Interop.Word.ApplicationClass()
        If Not objWord Is Nothing Then

            ''
            '' SUPPRESS ALL ALERTS USING ZERO (0)
            '' 
            iLine = 8
            ' No Word dialog may appear, because nothing visible is there to answer it and the
            ' print would hang.
            objWord.DisplayAlerts = WdAlertLevel.wdAlertsNone
            ' The printer must be set before PrintOut, or Word prints to its own active printer
            ' instead of the saved one.
            objWord.ActivePrinter = objPrinterSettings.PrinterName

            ''
            '' OPEN THE HTML TEXT DOCUMENT (THE ATTACHMENT MAY HAVE BEEN RENAMED FROM
            '' <filename>.html to <filename>.html.doc to get past virus-protection.
            ''
            iLine = 10
            ' The positional arguments are ConfirmConversions False, ReadOnly True and
            ' AddToRecentFiles False. The attachment is opened read-only and is later closed
            ' without saving.
            objDoc = objWord.Documents.Open(strPath, _
             False, _
             True, _
             False, _
             Visible:=True)

            ''
            '' DID WORD OPEN OUR DOCUMENT OK?
            '' 
            If Not objDoc Is Nothing Then

                ''
                '' FRONT-LOAD Sections TO START A MANDATORY PAGE BREAK
                '' 

                iLine = 12
                ' Go to the start and insert a page break there, so the document content begins
                ' after that break.
                objDoc.ActiveWindow.Selection.HomeKey( _
                    Unit:=WdUnits.wdStory, _
                    Extend:=WdMovementType.wdMove)

                objDoc.ActiveWindow.Selection.InsertBreak()

                ''
                '' ADJUST PAGE MARGINS AND STUFF
                pageSetup = objDoc.PageSetup

                ''
                '' PRINTERSETTINGS.MARGINS ARE IN HUNDREDTHS OF AN INCH, WORD'S IN POINTS (72 AN INCH)
                '' 

                pageSetup.BottomMargin = pageSettings.Margins.Bottom * 72 / 100
                pageSetup.TopMargin = pageSettings.Margins.Top * 72 / 100
                pageSetup.LeftMargin = pageSettings.Margins.Left * 72 / 100
                pageSetup.RightMargin = pageSettings.Margins.Right * 72 / 100

                ''
                '' GRAB THE ORIENTATION
                ''
                If pageSettings.Landscape Then
                    pageSetup.Orientation = WdOrientation.wdOrientLandscape
                Else
                    pageSetup.Orientation = WdOrientation.wdOrientPortrait
                End If


                ''
                '' GET THE PRINTCOPIES PROPERTY FROM THE PRINTER SETTINGS OBJECT
                ''
                iLine = 14
                bCollateCopies = objPrinterSettings.Collate
                iCopies = objPrinterSettings.Copies
                iStartPage = objPrinterSettings.FromPage
                iEndPage = objPrinterSettings.ToPage
                ' Example: FromPage 2 and ToPage 5 give "2-5". Word only uses this string when the
                ' range is wdPrintRangeOfPages.
                strPageRange = CStr(iStartPage) & "-" & CStr(iEndPage)
                duplex = objPrinterSettings.Duplex

                ''
                '' PUT THE PRINT RANGE IN THE FORMAT WORD WANTS IT
                ''
                If objPrinterSettings.PrintRange = Global.System.Drawing.Printing.PrintRange.SomePages Then
                    ' If PrintRange matches none of these four cases, enuPageRange keeps its zero
                    ' default.
                    enuPageRange = WdPrintOutRange.wdPrintRangeOfPages
                ElseIf objPrinterSettings.PrintRange = Global.System.Drawing.Printing.PrintRange.AllPages Then
                    enuPageRange = WdPrintOutRange.wdPrintAllDocument
                ElseIf objPrinterSettings.PrintRange = Global.System.Drawing.Printing.PrintRange.CurrentPage Then
                    enuPageRange = WdPrintOutRange.wdPrintCurrentPage
                ElseIf objPrinterSettings.PrintRange = Global.System.Drawing.Printing.PrintRange.Selection Then
                    enuPageRange = WdPrintOutRange.wdPrintSelection
                End If

                ''
                '' PRINT IT!  
                ''
                '' WITH NAMED PARAMETERS
                ''
                iLine = 20
                ' Named arguments, so every option not listed here keeps Word's own default. Not in
                ' the background: the document is closed and Word quit right after, which would
                ' cancel a job still spooling.
                objDoc.PrintOut( _
                   Background:=False, _
                   Range:=enuPageRange, _
                   Copies:=iCopies, _
                   Pages:=strPageRange, _
                   Collate:=bCollateCopies, _
                   ManualDuplexPrint:=(duplex = Drawing.Printing.Duplex.Horizontal Or duplex = Drawing.Printing.Duplex.Vertical))

                iLine = 22
                ' Success is set before Close. An error raised while closing still shows a
                ' message, but the function then returns True.
                PrintHTMLWithWord = True

                WriteToLog("PrintHTMLW", "Successfully printed " & strPath)

                ''
                '' CLOSE THE DOC
                ''
                objDoc.Close(SaveChanges:=False)
            End If

            ''
            '' DID WORD EVER LOAD ANYTHING?
            ''
            If objWord.Documents.Count = 0 Then
                ''
                '' NO, SO WE DON'T NEED IT TO STAY OPEN.  
                '' CLOSE IT.
                ''
                objWord.Quit(SaveChanges:=False)
                ' Quit only when this instance holds no documents, so a Word instance that still
                ' has documents open keeps running.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(objWord)
            End If
        End If

        ''
        '' DESTROY THE OBJECTS
        ''
        objDoc = Nothing
        objWord = Nothing
        ' Leave here so the normal path never falls through into eTrap.
        Exit Function

eTrap:
        ' On any error the function returns False, the value set at the start, after showing the
        ' last iLine step.
        YSUtil_MsgBox("Error occurred at line & " & CStr(iLine) & _
        ".  Reason: " & Err.Description, _
        vbOKCancel, _
        m_section & ".PrintHTMLW")
        Resume eQuitWord
eQuitWord:
        ' Word was started here and is not visible: close what it opened and quit it.
        On Error Resume Next
        If Not objDoc Is Nothing Then objDoc.Close(SaveChanges:=False)
        If Not objWord Is Nothing Then objWord.Quit(SaveChanges:=False)

    End Function
#End Region

#Region "Methods to Deal with Internet Explorer Print Options"
    ''' <summary>
    ''' Created on first use and kept for later calls, so every call shares one browser and its
    ''' DocumentCompleted handler.
    ''' </summary>
    Private WithEvents m_ie As WebBrowser
    Dim m_keepGoing As Boolean

    ''' <summary>
    '''    Yes, being the object that it is, the 
    '''    VS2005 WebBrowser Object can be shared 
    '''    amongst the different projects.
    ''' </summary>
    ''' <param name="strPath">The HTML file to print.</param>
    ''' <returns>Success/Failure</returns>
    Private Function PrintHTMLWithIE(ByVal strPath As String) As Boolean
        On Error GoTo eTrap
        Dim iLine As Integer

        PrintHTMLWithIE = False
        ' Cleared by m_ie_DocumentCompleted once Print has been issued.
        m_keepGoing = True

        iLine = 2
        ''
        '' CREATE A NEW INSTANCE OF THE WEB BROWSER CONTROL...
        ''
        If m_ie Is Nothing Then
            m_ie = New WebBrowser()
        End If

        ''
        '' TELL IE TO PRINT IT --
        ''
        iLine = 4
        ' Navigate only starts loading the page. The print itself is issued from
        ' DocumentCompleted.
        m_ie.Navigate(New Uri(strPath))

        iLine = 6
        WaitForHTMLReadyStateComplete(Nothing)

        PrintHTMLWithIE = True

        Exit Function

eTrap:
        YSUtil_MsgBox("Error occurred at line & " & CStr(iLine) & _
        ".  Reason: " & Err.Description, _
        vbOKCancel, _
        m_section & ".PrintHTMLN")
    End Function

    ''' <summary>
    '''    FYI:  CAN PERFORM ANY FORMATTING BEFORE ISSUING THIS COMMAND 
    '''    FOR THE DOCUMENT.
    ''' </summary>
    ''' <param name="sender">The Web Browser</param>
    ''' <param name="e">Event Args</param>
    Private Sub m_ie_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles m_ie.DocumentCompleted
        On Error GoTo eTrap
        WriteToLog("DocumentComplete", "URL: " & e.Url.ToString)
        ' Each frame completes too; only the page itself, which completes last, is printed.
        If Not e.Url.Equals(m_ie.Url) Then Exit Sub

        ''
        '' TELL IE TO PRINT IT --
        ''
        m_ie.Print()

        WriteToLog("DocumentComplete", "Successfully printed HTML attachment")
        ' Tells any waiting code that the print command has been issued.
        m_keepGoing = False

        Exit Sub

eTrap:
        YSUtil_MsgBox("Error occurred at line " & Erl() & _
        ".  Reason: " & Err.Description, _
        vbOKOnly, _
        m_section & ".DocumentComplete")
    End Sub

#End Region

#Region "Method that Waits for HTML to Print"
    ''' <summary>
    ''' Waits at least 3 seconds and pumps Windows messages the whole time, so browser events can
    ''' still fire while it waits.
    ''' </summary>
    Private Sub Pause()
        Dim iSeconds As Integer
        Dim iMS As Integer
        Dim lCount As Integer
        Dim lStart As Integer
        Dim lStop As Integer

        ''
        '' HOW LONG TO PAUSE
        ''
        iSeconds = CInt(GetSetting(m_appTitle, m_section, "PauseForSeconds", CStr(0)))
        ' Saved values below 3, including the default of 0, are raised to 3 seconds.
        If (iSeconds < 3) Then
            iSeconds = 3
        End If
        ''
        '' SNAP THE CURRENT CLOCK
        ''
        lStart = GetTickCount
        ' Example: a setting of 10 gives 10000 ms.
        iMS = iSeconds * 1000
        lCount = 0

        Do While lCount < iMS
            ''
            '' SNAP THE CURRENT CLOCK AGAIN AND GET THE DIFFERENCE
            ''
            lStop = GetTickCount
            ' In Long, as the tick count wraps; its low 31 bits are the milliseconds gone by.
            lCount = CInt((CLng(lStop) - lStart) And &H7FFFFFFF)
            ' The clock is checked about four times a second, so the wait can run up to 250 ms
            ' past the target.
            Sleep(250)
            System.Windows.Forms.Application.DoEvents()
        Loop
    End Sub

    ''' <summary>
    ''' Pumps messages until DocumentCompleted has issued the print, giving up after the
    ''' PauseForSeconds setting (at least 3 seconds, as Pause reads it). The argument is not used.
    ''' </summary>
    Private Sub WaitForHTMLReadyStateComplete(ByVal doc As Object)
        Dim iSeconds As Integer = CInt(GetSetting(m_appTitle, m_section, "PauseForSeconds", CStr(0)))
        If (iSeconds < 3) Then
            iSeconds = 3
        End If
        Dim watch As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        Do While m_keepGoing
            If watch.ElapsedMilliseconds >= iSeconds * 1000 Then
                YSUtil_MsgBox("Gave up waiting for the page to print after " & iSeconds & " seconds", vbOKOnly, m_section & ".WaitForHTMLReadyStateComplete")
                Exit Sub
            End If
            Threading.Thread.Sleep(250)
            System.Windows.Forms.Application.DoEvents()
        Loop
    End Sub

#End Region

End Class
