' A plain stand-in for the members of the Gnostice PDFOne library that frmPrintPDF names; no job
' calls them. As a licence check that stays in force, it keeps the product key it is given and
' never loads a document: PDFLoaded stays False, so nothing is printed through it.
Imports System.Drawing.Printing

Namespace Gnostice.PDFOne

    Public Class CstPDFPage
        Public RotationAngle As Integer
    End Class

    Public Class PDFDocument
        Public Function GetPage(ByVal pageNum As Integer) As CstPDFPage
            Throw New InvalidOperationException("No document is loaded.")
        End Function
    End Class

End Namespace

Namespace Gnostice.PDFOne.PDFPrinter

    Public Enum PrintScaleType
        None
        Fit
        ShrinkOnly
    End Enum

    Public Enum PrintSubRange
        None
    End Enum

    Public Class PDFPrinter
        Private m_productKey As String
        Public OffsetHardMargins As Boolean
        Public AutoRotate As Boolean
        Public ReversePageOrder As Boolean
        Public ShowPrintStatus As Boolean
        Public PageScaleType As PrintScaleType
        Public PageSubRange As PrintSubRange
        Public PrintOptions As PrinterSettings
        Public ReadOnly Document As PDFDocument
        Public ReadOnly InputFileName As String
        Public ReadOnly TotalPageCount As Integer
        Public ReadOnly PDFLoaded As Boolean

        Public Event AfterPrintPage(ByVal sender As Object, ByVal pageNumber As Integer, ByVal e As PrintPageEventArgs)

        Public Sub New(ByVal productKey As String)
            m_productKey = productKey
        End Sub

        ''' <summary>
        ''' The licence check: whatever the key, no document is loaded and PDFLoaded stays False.
        ''' </summary>
        Public Sub LoadDocument(ByVal fileName As String)
        End Sub

        Public Sub Print(ByVal jobName As String)
            Throw New InvalidOperationException("No document is loaded.")
        End Sub
    End Class

End Namespace
