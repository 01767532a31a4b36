' Reads the schema of the SQLite database whose path the constructor stores, and keeps each
' table's column names in one shared string, PPCSYS_COLS. loadInfos must run first;
' getTableColumns only reads that string back through ExtraInfo, using "|" as separator and the
' table name as key.
Imports VBNorvato
Imports System.Data.Common

Imports System.Data.SQLite

Public Class ScanDBProperties

	Private dbPathPPCSYS As String
	Public PPCSYS_COLS As String

	Public Sub New(ByVal ppcsys As String)
		dbPathPPCSYS = ppcsys
	End Sub

	''' <summary>
	''' Permet de charger les différentes infos sur la base
	''' </summary>
	Public Function loadInfos() As Boolean
		Dim sqlC As SQLiteDBTools = New SQLiteDBTools(dbPathPPCSYS)
		Dim rq As String = ""

		If sqlC.OpenConnexion() Then
			Dim dt As DataTable = sqlC.cnx.GetSchema("Tables")
			Dim i As Integer = 0
			Dim tbList As String() = Nothing
			Dim row As DataRow
			For Each row In dt.Rows
				ReDim Preserve tbList(i)
				tbList(i) = row("TABLE_NAME").ToString()
				i += 1
			Next

			If i > 0 Then
				Dim rTemp As String = ""
				' GetSchema("columns") takes restrictions as catalog, schema, table, column; only
				' the table slot is set on each pass of the loop.
				Dim restrictions(3) As String
				restrictions(0) = Nothing ' Catalog 
				restrictions(1) = Nothing
				restrictions(2) = ""  'Table Name 
				restrictions(3) = Nothing 'Column Name
				PPCSYS_COLS = ""
				For i = 0 To tbList.Length - 1
					restrictions(2) = tbList(i)
					dt = sqlC.cnx.GetSchema("columns", restrictions)
					' Each table adds "|table=col1,col2"; the leading "|" is stripped after the
					' loop, so tables A(x,y) and B(z) give "A=x,y|B=z".
					PPCSYS_COLS &= "|" & tbList(i) & "="
					rTemp = ""
					For Each row In dt.Rows
						rTemp &= "," & row("COLUMN_NAME").ToString()
					Next
					PPCSYS_COLS &= rTemp.Substring(1)
				Next
				PPCSYS_COLS = PPCSYS_COLS.Substring(1)
			End If
			sqlC.CloseConnexion()
		End If
		sqlC = Nothing
		' Returns True even when the connection does not open; PPCSYS_COLS then keeps its previous
		' value.
		Return True
	End Function

	Public Function getTableColumns(ByVal tbName As String) As String
		Dim ei As VBNorvato.ExtraInfo = New VBNorvato.ExtraInfo()
		ei.Separator = "|"
		ei.Total = PPCSYS_COLS
		getTableColumns = ei.Value(tbName)
		ei = Nothing
	End Function

End Class
