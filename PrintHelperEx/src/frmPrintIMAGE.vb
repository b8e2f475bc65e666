Imports Atalasoft.Imaging
Imports Atalasoft.Imaging.WinControls

''' <summary>
''' Hidden form that prints an image file through dotImage, using the saved page and printer
''' settings.
''' </summary>
Friend Class frmPrintIMAGE
    Inherits System.Windows.Forms.Form

#Region "Method to Print an Image File"
    ''' <summary>
    '''    Print a TIFF or a JPEG to the default Windows printer.
    '''    NOTE:  Should work with ANY image file that Atalasoft dotImage SDK can load.
    ''' </summary>
    ''' <param name="imagefileName">Filename to print.</param>
    Public Function StartPrintingImages(ByVal imagefileName As String) As Boolean
        On Error GoTo endover
        Dim strProfile As String
        Dim iLine As Integer
        Dim pageSettings As System.Drawing.Printing.PageSettings
        Dim objPrinterSettings As System.Drawing.Printing.PrinterSettings
        Dim bFitImage As Boolean
        Dim bCenterImage As Boolean
        Dim imgPrintDoc As ImagePrintDocument
        Dim workspace As WorkspaceViewer

        iLine = 2
        StartPrintingImages = False

        iLine = 4
        pageSettings = FetchPageSettings()
        objPrinterSettings = FetchPrinterSettings()

        '' GET USER PREFERENCES
        strProfile = GetSetting("ElnetoSoftware", "ElnetoSoftware", "CurrentProfile", "ElnetoSoftware - Outlook")
        ' These options are read from the current profile's settings. Both default to True when no
        ' value is stored.
        bFitImage = CBool(GetSetting(strProfile, m_section, "FitToResize", True))
        bCenterImage = CBool(GetSetting(strProfile, m_section, "CenterPage", True))

        iLine = 6
        workspace = New WorkspaceViewer()
        ' The image file is loaded into the viewer, and the print document is built from the
        ' images it holds.
        workspace.Open(imagefileName)

        imgPrintDoc = New ImagePrintDocument(workspace.Images)
        ' StandardPrintController prints without the status dialog that PrintDocument shows by
        ' default, so no window appears.
        imgPrintDoc.PrintController = New System.Drawing.Printing.StandardPrintController()

        '' PRINT OPTIONS
        imgPrintDoc.Center = bCenterImage
        If (bFitImage = True) Then
            ' Fit keeps the image's proportions. Stretch fills the printable area.
            imgPrintDoc.ScaleMode = PrintScaleMode.Fit
        Else
            imgPrintDoc.ScaleMode = PrintScaleMode.Stretch
        End If
        ' Both settings must be in place before Print is called, or the document's defaults are
        ' used.
        imgPrintDoc.DefaultPageSettings = pageSettings
        imgPrintDoc.PrinterSettings = objPrinterSettings

        '' DO IT
        iLine = 8
        imgPrintDoc.Print()
        imgPrintDoc.Dispose()
        workspace.Dispose()

        WriteToLog("PrintImage", "Successfully printed " & imagefileName)
        StartPrintingImages = True
        Exit Function

endover:
        ' On error the function returns False, the value set at the start.
        YSUtil_MsgBox("Error " & Err.Number & " occurred.  Reason: " & Err.Description, _
        MsgBoxStyle.OkOnly, _
        m_section & ".StartPrintingPDFs")
        If Not imgPrintDoc Is Nothing Then imgPrintDoc.Dispose()
        If Not workspace Is Nothing Then workspace.Dispose()
    End Function
#End Region

#Region "Form Events"
    Private Sub Form_Initialize_Renamed()
        Me.Visible = False
    End Sub

#End Region

#Region "Form Events"

    ''' <summary>
    '''    SWITCH IT BACK TO A NORMAL TYPE FORM BY HIDING IT.
    '''    THIS IS NECESSARY WHEN THE PRINT IS F'D UP 
    '''    AND HAS NO CONTROL BOX ON IT AND THE USER CAN'T
    '''    REACH THE WINDOW TO CLOSE IT.
    ''' </summary>
    Private Sub frmPrintIMAGE_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        Me.ShowInTaskbar = False
        Me.Visible = False
    End Sub

    Private Sub frmPrintIMAGE_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        Me.Visible = False
    End Sub

    Private Sub frmPrintIMAGE_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ''
        '' DON'T SHOW THE FORM... REALLY, NOTHING'S HAPPENING HERE...
        ''
        Me.ShowInTaskbar = False
        Me.Visible = False
    End Sub

#End Region

End Class
