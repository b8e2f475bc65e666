Partial Module Global_Renamed

    Public Function Initialize(ByVal myFrmPrintPDF As frmPrintPDF) As Boolean

        ' Reads m_fileName, so Main must have parsed FileToPrint from the request before calling
        ' this.
        Initialize = myFrmPrintPDF.InitializePrintingPDFs(m_fileName)

    End Function

    Public Function StartPrinting(ByVal myFrmPrintPDF As frmPrintPDF) As Boolean

        StartPrinting = myFrmPrintPDF.StartPrintingPDFs()

    End Function

End Module
