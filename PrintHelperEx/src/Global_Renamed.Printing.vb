Partial Module Global_Renamed

    Public Function Initialize(ByVal myFrmPrintPDF As frmPrintPDF) As Boolean

        Dim myReturnValue As Boolean
        myReturnValue = myFrmPrintPDF.InitializePrintingPDFs(m_fileName)

        Initialize = myReturnValue

    End Function

    Public Function StartPrinting(ByVal myFrmPrintPDF As frmPrintPDF) As Boolean

        Dim myReturnValue As Boolean
        myReturnValue = myFrmPrintPDF.StartPrintingPDFs()

        StartPrinting = myReturnValue

    End Function

End Module
