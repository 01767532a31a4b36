' Exposes a reader-style interface whose results live in public string fields: getStatus empties
' EventText, HandleData empties the data, type, source, time and length texts, and InitRead and
' ReadData return True unconditionally, so callers that test their result always continue.
Imports System

Public Class BarcodScanner
	Public MyReadNotifyHandler As EventHandler = Nothing
	Public MyStatusNotifyHandler As EventHandler = Nothing
	Private MyReader As Object = Nothing
	Private MyReaderData As Object = Nothing
	Public msgError As String
	Public EventText, DataText, TypeText As String
	Public SourceText, TimeText, LengthText As String

	Public Function InitRead() As Boolean
		Return True
	End Function

	''' <summary>
	''' Only the reader data reference is released here; MyReader is left as it is.
	''' </summary>
	Public Sub TermReader()
		MyReaderData = Nothing
	End Sub

	Private Sub StartRead()

	End Sub

	Private Sub StopRead()

	End Sub

	Private Sub StartStatus()

	End Sub

	Private Sub StopStatus()

	End Sub

	Public Sub getStatus()
		EventText = ""
	End Sub

	Public Function ReadData() As Boolean
		Return True

	End Function

	Private Sub HandleData(ByVal TheReaderData As Object)
		DataText = ""
		TypeText = ""
		SourceText = ""
		TimeText = ""
		LengthText = ""
	End Sub

	Public Sub Activation()
	End Sub
	Public Sub Desactivation()
	End Sub

	Public Sub Scan()
	End Sub
End Class
