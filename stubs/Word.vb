' A plain stand-in for the part of Word's object model that frmPrintHTML calls. It opens no
' document and prints nothing: Open only checks that the file exists, PrintOut writes one line
' to standard output with everything it was asked to do, and Quit writes "Word Quit".
Namespace Microsoft.Office.Interop.Word

    Public Enum WdAlertLevel
        wdAlertsNone = 0
    End Enum

    Public Enum WdPrintOutRange
        wdPrintAllDocument = 0
        wdPrintSelection = 1
        wdPrintCurrentPage = 2
        wdPrintRangeOfPages = 4
    End Enum

    Public Enum WdUnits
        wdStory = 6
    End Enum

    Public Enum WdMovementType
        wdMove = 0
    End Enum

    Public Enum WdOrientation
        wdOrientPortrait = 0
        wdOrientLandscape = 1
    End Enum

    Public Class Application
        Public DisplayAlerts As WdAlertLevel
        Public ActivePrinter As String
        Public ReadOnly Documents As New Documents(Me)

        Public Sub Quit(Optional ByVal SaveChanges As Object = Nothing)
            ' This only writes a line, while Word's Quit ends the application.
            Console.WriteLine("Word Quit")
        End Sub
    End Class

    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Documents
        Private m_app As Application
        Friend m_open As New List(Of Document)

        Friend Sub New(ByVal app As Application)
            m_app = app
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return m_open.Count
            End Get
        End Property

        ''' <summary>
        ''' Fails, as Word does, for a file that does not exist.
        ''' </summary>
        Public Function Open(ByVal FileName As Object, Optional ByVal ConfirmConversions As Object = Nothing, Optional ByVal [ReadOnly] As Object = Nothing, _
            Optional ByVal AddToRecentFiles As Object = Nothing, Optional ByVal Visible As Object = Nothing) As Document
            ' This checks existence only and loads nothing, while Word opens and reads the file.
            If Not IO.File.Exists(CStr(FileName)) Then
                Throw New IO.FileNotFoundException("This file could not be found. (" & CStr(FileName) & ")", CStr(FileName))
            End If
            Dim doc As New Document(Me, m_app, CStr(FileName))
            m_open.Add(doc)
            Return doc
        End Function
    End Class

    Public Class Document
        Private m_docs As Documents
        Private m_app As Application
        Private m_name As String
        Public ReadOnly ActiveWindow As New Window
        Public ReadOnly PageSetup As New PageSetup

        Friend Sub New(ByVal docs As Documents, ByVal app As Application, ByVal name As String)
            m_docs = docs
            m_app = app
            m_name = name
        End Sub

        ''' <summary>
        ''' Writes one line to standard output: the document, the active printer, every option
        ''' passed, then the page setup's margins and orientation.
        ''' </summary>
        Public Sub PrintOut(Optional ByVal Background As Object = Nothing, Optional ByVal Range As Object = Nothing, Optional ByVal Copies As Object = Nothing, _
            Optional ByVal Pages As Object = Nothing, Optional ByVal Collate As Object = Nothing, Optional ByVal ManualDuplexPrint As Object = Nothing)
            ' This prints nothing, unlike Word's PrintOut, which sends the document to the
            ' printer.
            Console.WriteLine("Word PrintOut: " & m_name & "; printer " & m_app.ActivePrinter & "; Background " & Convert.ToString(Background) & _
                "; Range " & Convert.ToString(Range) & "; Pages " & Convert.ToString(Pages) & "; Copies " & Convert.ToString(Copies) & _
                "; Collate " & Convert.ToString(Collate) & "; Duplex " & Convert.ToString(ManualDuplexPrint) & "; margins top " & PageSetup.TopMargin & " bottom " & PageSetup.BottomMargin & _
                " left " & PageSetup.LeftMargin & " right " & PageSetup.RightMargin & "; " & PageSetup.Orientation.ToString())
        End Sub

        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing)
            m_docs.m_open.Remove(Me)
        End Sub
    End Class

    Public Class Window
        Public ReadOnly Selection As New Selection
    End Class

    Public Class Selection
        Public Function HomeKey(Optional ByVal Unit As Object = Nothing, Optional ByVal Extend As Object = Nothing) As Integer
            ' This always returns 0, while Word's HomeKey returns how many characters the
            ' selection moved.
            Return 0
        End Function

        ''' <summary>
        ''' This does nothing, while Word inserts a break at the selection.
        ''' </summary>
        Public Sub InsertBreak(Optional ByVal Type As Object = Nothing)
        End Sub
    End Class

    Public Class PageSetup
        Public TopMargin As Single
        Public BottomMargin As Single
        Public LeftMargin As Single
        Public RightMargin As Single
        Public Orientation As WdOrientation
    End Class

End Namespace
