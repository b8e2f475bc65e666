Option Explicit On
Imports System.Threading

<System.Runtime.InteropServices.ProgIdAttribute("CLog_NET.CLog")> _
Public Class CLog

    Private Function GetAppTitle() As String
        GetAppTitle = m_appTitle
    End Function

	'--------------------------------------------------------------------------------------------
	' SaveMessage - Writes text to log file if user is keeping log
	'--------------------------------------------------------------------------------------------
	Public Sub SaveMessage(ByRef moduleName As String, ByRef title As String, ByRef message As String, Optional ByRef forceIt As Boolean = False)
		On Error GoTo SaveMessage_Err
		Dim msgString As String, logFileName As String
		Dim appDataFolder As String, logFilePathName As String
		Dim FNum As System.IO.StreamWriter, result As Integer

		'get value from registry if user is keeping log
		result = GetSetting(m_appTitle, "ElnetoSoftware", "LogFileWanted", "0")
		' Any nonzero setting enables logging; a non-numeric setting raises an error and nothing
		' is written.
		If (result <> 0) Or forceIt Then
			logFileName = "ElnetoSoftwareLog.txt"
			appDataFolder = GetSetting(m_appTitle, "ElnetoSoftware", "AppDataFolder", Environ("APPDATA"))
            logFilePathName = GetSetting(m_appTitle, "ElnetoSoftware", "LogFilePathName", appDataFolder & logFileName)

            'put date and time on message
            msgString = Now & vbTab & moduleName & vbTab & title & vbTab & message
            ' If another call holds the lock for more than 100 ms, this message is dropped
            ' unwritten.
            If Monitor.TryEnter(Me, 100) Then
                ' Open the new file.  If it already exists, we'll append to it.
                If My.Computer.FileSystem.FileExists(logFilePathName) Then
                    FNum = New System.IO.StreamWriter(logFilePathName, True)
                Else
                    FNum = New System.IO.StreamWriter(logFilePathName, False)
                End If

                ' Write an Output to the file.
                FNum.WriteLine(msgString)
                ' Write all the content to the file
                FNum.Flush()
                ' Close the file.
                FNum.Close()
                Monitor.Exit(Me)
            End If
        End If

		Exit Sub
' Every error is swallowed, so callers never learn a message was lost.
SaveMessage_Err:
		Err.Clear()
		Resume SaveMessage_Release
SaveMessage_Release:
		' A failed write still closes the file and lets go of the lock.
		On Error Resume Next
		FNum.Close()
		If Monitor.IsEntered(Me) Then Monitor.Exit(Me)
	End Sub

	'--------------------------------------------------------------------------------------------
	' Truncate - When write to this if it gets "too" long
	'			 Returns false if error
	'--------------------------------------------------------------------------------------------
	Public Function Truncate(Optional ByRef toFileLength As Integer = -1) As Boolean
		On Error GoTo Truncate_Err
		Dim fileLength As Integer
		Dim logFileName As String
		Dim logFilePathName As String
		Dim freeFNum As Short
		Dim tooBig As Integer
		Truncate = False

		logFileName = "ElnetoSoftwareLog.txt"
		logFilePathName = GetSetting(GetAppTitle, "ElnetoSoftware", "LogFilePathName", GetSetting(GetAppTitle, "ElnetoSoftware", "AppDataFolder", Environ("APPDATA")) & logFileName)

		freeFNum = FreeFile
		If My.Computer.FileSystem.FileExists(logFilePathName) Then
			FileOpen(freeFNum, logFilePathName, OpenMode.Input)
			' LOF returns a Long; a length over Integer.MaxValue overflows here and the function
			' returns False.
			fileLength = LOF(freeFNum)
			' 2048000 bytes is 2000 × 1024, about 2 MB.
			tooBig = 2048000
			FileClose(freeFNum)
			If fileLength > tooBig Then
				' The whole file is deleted, not shortened.
				Kill(logFilePathName)
			End If
		End If
		' Also True when the file is missing or under the limit; only the error path returns
		' False.
		Truncate = True
		Exit Function
Truncate_Err:
		Err.Clear()
	End Function

End Class
