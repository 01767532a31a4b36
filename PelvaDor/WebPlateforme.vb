' Talks to a web platform over HTTP through a WebTools instance passed in by the caller: it checks
' a login, lists groups and affaires, tests access to an affaire, exchanges text with the
' SUPERVISEUR or SYNCHRO page, downloads a binary file and uploads a file. Each URL is a root,
' given a trailing "/" if it lacks one, followed by a page constant. When both login and password
' are given, a function first calls webPlateform_Connect on the same WebTools, then sends its own
' request through that object. XML replies are read with XmlInfo. A WebException becomes an empty
' string, False or a one-element array holding Nothing.
Imports System.Net
Imports VBNorvato
Imports VBNorvato.TelbevanWebReadFiles

Imports System.Data.Common
Imports System.Data.SQLite

Imports Symbol
Imports Symbol.Barcode

Module WebPlateforme
	Public Const cSuperviseur_ServeurPage As String = "SUPERVISEUR/saveInfos.aspx"
	Public Const cSynchro_ServeurPage As String = "SYNCHRO/pocket.aspx"
	Public Const cServeur_CheckCnx As String = "COMMUN/Connexion.aspx"
	Public Const cServeur_Groupes As String = "COMMUN/Groupes.aspx"
	Public Const cServeur_Affaires As String = "COMMUN/Affaires.aspx"

	''' <summary>
	''' Permet de récupérer la liste des groupes de l'application
	''' </summary>
	''' <param name="wt">Tool de connexion</param>
	''' <param name="urlServeur">Racine de la plateforme</param>
	''' <param name="app">Nom de l'application</param>
	''' <param name="login">Login</param>
	''' <param name="pwd">Password</param>
	Public Function webPlateform_getGroupes(ByRef wt As WebTools, urlServeur As String, app As String, Optional ByVal login As String = "", Optional ByVal pwd As String = "") As TelbevanWebGroupe()
		Dim sR As String
		Dim sPars As String
		Dim url As String
		Try
			' With both login and pwd non-empty, a failed connection returns the one-element
			' Nothing array. That is the same result as an empty reply or a WebException, so
			' callers see a single failure shape.
			If login <> "" And pwd <> "" Then
				If webPlateform_Connect(wt, urlServeur, login, pwd) = False Then
					Dim gr1(0) As TelbevanWebGroupe
					gr1(0) = Nothing
					Return gr1
				End If
			End If
			sPars = "app=" & app
			url = urlServeur
			If url.LastIndexOf("/") < url.Length - 1 Then url &= "/"
			url &= cServeur_Groupes
			sR = wt.doRequest(url, , , sPars)
			' grs starts with one slot. If the reply has no "groupes" node or no children, that
			' slot stays Nothing, so every return path yields at least one element.
			Dim grs(0) As TelbevanWebGroupe
			If sR.Length > 0 Then
				Dim xmli As XmlInfo = New XmlInfo
				If xmli.loadXML(sR) Then
					If xmli.CD("groupes") Then
						' The first child is read when CDFirstChild returns more than -1, and each
						' further child while CDNextChild returns more than 0. ReDim Preserve
						' grows the array by one slot per child.
						If xmli.CDFirstChild > -1 Then
							grs(0) = New TelbevanWebGroupe(xmli.Value("id"), xmli.Value("nom"))
							Do While xmli.CDNextChild > 0
								ReDim Preserve grs(UBound(grs) + 1)
								grs(UBound(grs)) = New TelbevanWebGroupe(xmli.Value("id"), xmli.Value("nom"))
							Loop
						End If
					End If
				End If
			Else
				Dim gr1(0) As TelbevanWebGroupe
				gr1(0) = Nothing
				Return gr1
			End If
			Return grs
		Catch ex As WebException
			Dim gr1(0) As TelbevanWebGroupe
			gr1(0) = Nothing
			Return gr1
		End Try
	End Function

	''' <summary>
	''' Permet de récupérer la liste des affaires d'un ppcsys
	''' </summary>
	''' <param name="wt">Tool de connexion</param>
	''' <param name="urlServeur">Racine de la plateforme</param>
	''' <param name="app">Nom de l'application</param>
	''' <param name="gid">ID du groupe</param>
	''' <param name="login">Login</param>
	''' <param name="pwd">Password</param>
	Public Function webPlateform_getAffaires(ByRef wt As WebTools, urlServeur As String, app As String, gid As String, Optional ByVal login As String = "", Optional ByVal pwd As String = "") As TelbevanWebGroupe()
		Dim sR As String
		Dim sPars As String
		Dim url As String
		Dim xmli As XmlInfo
		Try
			If login <> "" And pwd <> "" Then
				If webPlateform_Connect(wt, urlServeur, login, pwd) = False Then
					Dim gr1(0) As TelbevanWebGroupe
					gr1(0) = Nothing
					Return gr1
				End If
			End If
			' a=l is sent with app and gid, and the items come from the children of the reply's
			' "affaires" node.
			sPars = "app=" & app & "&gid=" & gid & "&a=l"
			url = urlServeur
			If url.LastIndexOf("/") < url.Length - 1 Then url &= "/"
			url &= cServeur_Affaires
			sR = wt.doRequest(url, , , sPars)
			Dim grs(0) As TelbevanWebGroupe
			If sR.Length > 0 Then
				xmli = New XmlInfo
				If xmli.loadXML(sR) Then
					If xmli.CD("affaires") Then
						If xmli.CDFirstChild > -1 Then
							' Items use code as id. When nom is empty, the code is also used as
							' the name, since ToString shows nom in lists.
							If xmli.Value("nom") <> "" Then
								grs(0) = New TelbevanWebGroupe(xmli.Value("code"), xmli.Value("nom"))
							Else
								grs(0) = New TelbevanWebGroupe(xmli.Value("code"), xmli.Value("code"))
							End If
							Do While xmli.CDNextChild > 0
								ReDim Preserve grs(UBound(grs) + 1)
								grs(UBound(grs)) = New TelbevanWebGroupe(xmli.Value("id"), xmli.Value("nom"))
								If xmli.Value("nom") <> "" Then
									grs(UBound(grs)) = New TelbevanWebGroupe(xmli.Value("code"), xmli.Value("nom"))
								Else
									grs(UBound(grs)) = New TelbevanWebGroupe(xmli.Value("code"), xmli.Value("code"))
								End If
							Loop
						End If
					End If
				End If
			Else
				Dim gr1(0) As TelbevanWebGroupe
				gr1(0) = Nothing
				Return gr1
			End If
			Return grs
		Catch ex As WebException
			Dim gr1(0) As TelbevanWebGroupe
			gr1(0) = Nothing
			Return gr1
		End Try
	End Function

	''' <summary>
	''' Methode de connexion sur la plate forme
	''' </summary>
	''' <param name="wt">Composant se Web Communication</param>
	''' <param name="url">url racine de la plateforme</param>
	''' <param name="login">Login</param>
	''' <param name="pwd">Password</param>
	''' <param name="msgAlert">Affichage des messages d'alerte</param>
	Public Function webPlateform_Connect(ByRef wt As WebTools, url As String, login As String, pwd As String, Optional ByVal msgAlert As Boolean = True) As Boolean
		Dim sUrl As String
		Dim sTemp As String
		Dim xmli As XmlInfo
		Dim badChars() As Char
		sUrl = url.Trim
		' Defaults to False; only a reply whose "login" node holds "1" returns True, and any other
		' XML falls through with False.
		webPlateform_Connect = False
		If sUrl.LastIndexOf("/") < sUrl.Length - 1 Then
			sUrl &= "/"
		End If
		' Login and password are refused before any request when they are empty or contain *, ?, _
		' or %. The alert is shown only when msgAlert is True.
		ReDim badChars(3)
		badChars(0) = "*"
		badChars(1) = "?"
		badChars(2) = "_"
		badChars(3) = "%"
		' wt is ByRef, so a WebTools created here is handed back to the caller and reused by its
		' later requests.
		If wt Is Nothing Then
			wt = New WebTools()
		End If
		Try

			Dim sPars As String = ""
			If login = "" Or login.IndexOfAny(badChars) >= 0 Then
				If msgAlert Then
					MsgBox("Identifiant manquant ou caractères interdits")
				End If
				Return (False)
			Else
				' Credentials are sent as l=...&p=... to COMMUN/Connexion.aspx under the
				' normalised root.
				sPars = "l=" & login
			End If
			If pwd = "" Or pwd.IndexOfAny(badChars) >= 0 Then
				If msgAlert Then
					MsgBox("Mot de passe manquant")
				End If
				Return (False)
			Else
				sPars &= "&p=" & pwd
			End If
			sTemp = wt.doRequest(sUrl & cServeur_CheckCnx, , , sPars)
			If sTemp.Length > 0 Then
				xmli = New XmlInfo
				If xmli.loadXML(sTemp) Then
					If xmli.CD("login") Then
						If xmli.Value() = "1" Then
							Return (True)
						End If
					End If
				End If
			Else
				Return False
			End If
		Catch exp As WebException
			If msgAlert Then
				MsgBox("Serveur indisponible : " & exp.Message)
			End If
			Return (False)
		End Try
	End Function

	''' <summary>
	''' Permet de voir si les codes de connexions au ppcsys sont corrects 
	''' pour permettre la synchro
	''' </summary>
	Public Function webPlateform_TestConnectAffaire(ByRef wt As WebTools, url As String, login As String, pwd As String, app As String, gid As String, aff As String, Optional ByVal msgAlert As Boolean = True) As Boolean
		Dim sUrl As String
		Dim sTemp As String
		Dim sPars As String
		Dim xmli As XmlInfo

		sUrl = url.Trim
		webPlateform_TestConnectAffaire = False
		If sUrl.LastIndexOf("/") < sUrl.Length - 1 Then sUrl &= "/"
		Try
			If wt Is Nothing Then wt = New WebTools()
			' Connect receives the untrimmed url; it trims it and adds the slash itself.
			If webPlateform_Connect(wt, url, login, pwd, msgAlert) = False Then
				webPlateform_TestConnectAffaire = False
				Exit Function
			End If
			sPars = "a=test&app=" & app & "&gid=" & gid & "&aff=" & aff
			' Only SUPERVISEUR and SYNCHRO choose a page. Any other app leaves sUrl at the root
			' with its trailing slash.
			If app = "SUPERVISEUR" Then
				sUrl &= cSuperviseur_ServeurPage
			ElseIf app = "SYNCHRO" Then
				sUrl &= cSynchro_ServeurPage
			End If
			sTemp = wt.doRequest(sUrl, , , sPars)
			If sTemp.Length > 0 Then
				xmli = New XmlInfo
				If xmli.loadXML(sTemp) Then
					' Access is granted only when the reply's "test" node holds "1". An empty
					' reply, unreadable XML or any other value leaves the False set at the start.
					If xmli.CD("test") Then
						If xmli.Value() = "1" Then
							Return (True)
						End If
					End If
				End If
			End If
		Catch exp As WebException
			If msgAlert Then
				MsgBox("Serveur indisponible : " & exp.Message)
			End If
			Return (False)
		End Try
	End Function

	''' <summary>
	''' Permet de communiquer avec le serveur de l'application
	''' </summary>
	Public Function webPlateform_Servercommunication(ByRef wt As WebTools, urlServeur As String, app As String, params As String, Optional ByVal login As String = "", Optional ByVal pwd As String = "", Optional ByVal msgAlert As Boolean = True) As String
		Dim sR As String
		Dim sUrl As String
		Dim xParams As ExtraInfo = New ExtraInfo()
		xParams.Separator = "&"
		xParams.Total = params
		Try
			If login <> "" And pwd <> "" Then
				If webPlateform_Connect(wt, urlServeur, login, pwd, msgAlert) = False Then Return ""
			End If
			sUrl = urlServeur
			If sUrl.LastIndexOf("/") < sUrl.Length - 1 Then sUrl &= "/"
			If app = "SUPERVISEUR" Then
				sUrl &= cSuperviseur_ServeurPage
			ElseIf app = "SYNCHRO" Then
				sUrl &= cSynchro_ServeurPage
			End If
			' params is passed as the fourth argument of doRequest, as in the other request
			' functions. The reply text is returned unchanged, or "" on an empty reply, a failed
			' login or a WebException.
			sR = wt.doRequest(sUrl, "", "", params)
			If sR.Length > 0 Then Return sR
		Catch ex As WebException
			Return ""
		End Try
		Return ""
	End Function

	''' <summary>
	''' Récupère un fichier binaire de la plateforme
	''' </summary>
	''' <param name="url">url du ppcsys</param>
	''' <param name="saveFile">fichier de save sur la machine</param>
	''' <param name="ecraseSiExisteDeja">si true : ecrase le fichier s'il existe déjà</param>
	''' <param name="login">login</param>
	''' <param name="pwd">mot de passe</param>
	Public Function webPlateForm_downloadFile(ByVal wt As WebTools, url As String, saveFile As String, Optional ByVal params As String = "", Optional ByVal ecraseSiExisteDeja As Boolean = False, Optional ByVal login As String = "", Optional ByVal pwd As String = "") As String
		Dim xParams As ExtraInfo = New ExtraInfo()
		xParams.Separator = "&"
		xParams.Total = params
		Try
			If login <> "" And pwd <> "" Then
				' Login failures stay silent here because msgAlert is forced to False.
				If webPlateform_Connect(wt, url, login, pwd, False) = False Then Return ""
			End If
			Dim oStream As IO.Stream
			' Always targets the SYNCHRO page; params decides what the server sends back.
			If url.LastIndexOf("/") < url.Length - 1 Then url &= "/"
			url &= cSynchro_ServeurPage
			' A Nothing stream skips the save and ends with an empty string.
			oStream = wt.doRequestBinaryResponse(url, "", "", params)
			If Not oStream Is Nothing Then

				Try
					' When ecraseSiExisteDeja is set, an existing file is deleted first. Otherwise
					' an existing name gets "_" plus Unic.GetUnicName6 and the extension ".db", so
					' C:\d\base.db becomes C:\d\base_<suffix>.db.
					If ecraseSiExisteDeja And IO.File.Exists(saveFile) Then
						IO.File.Delete(saveFile)
					Else
						If IO.File.Exists(saveFile) Then
							Dim sPath As String = IO.Path.GetDirectoryName(saveFile)
							Dim sFile As String = IO.Path.GetFileNameWithoutExtension(saveFile)
							sFile &= "_" & Unic.GetUnicName6("", False)
							saveFile = sPath & "\" & sFile & ".db"
						End If
					End If

				Catch ex As Exception
					' If the delete or the path change throws, the stream is closed and "" is
					' returned without saving.
					If Not oStream Is Nothing Then oStream.Close()
					Return ""
				End Try

				' On success, the path actually written is returned, which may be the renamed one,
				' so callers should use the returned value rather than saveFile.
				If CaraStream.savefile(oStream, saveFile, False) Then
					Return saveFile
				Else
					Return ""
				End If
			End If
		Catch ex As WebException
			Return ""
		End Try
		Return ""
	End Function

	''' <summary>
	''' Permet d'envoyer un fichier sur le ppcsys
	''' </summary>
	''' <param name="urlServeur">url du PPCSYS</param>
	''' <param name="app">nom de l'application</param>
	''' <param name="params">param à passer à la page : exemple : a=4092&f=73 ....</param>
	''' <param name="fn">fichier à envoyer</param>
	''' <param name="login">login</param>
	''' <param name="pwd">mot de passe</param>
	''' <param name="msgAlert">True si affichage des erreurs</param>
	Public Function webPlateform_ServerSend(ByRef wt As WebTools, urlServeur As String, app As String, params As String, fn As String, Optional ByVal login As String = "", Optional ByVal pwd As String = "", Optional ByVal msgAlert As Boolean = True) As String
		Dim sR As String
		Dim sUrl As String
		Dim xParams As ExtraInfo = New ExtraInfo()
		xParams.Separator = "&"
		xParams.Total = params
		Try
			If login <> "" And pwd <> "" Then
				If webPlateform_Connect(wt, urlServeur, login, pwd, msgAlert) = False Then Return ""
			End If
			sUrl = urlServeur
			If sUrl.LastIndexOf("/") < sUrl.Length - 1 Then sUrl &= "/"
			If app = "SUPERVISEUR" Then
				sUrl &= cSuperviseur_ServeurPage
			ElseIf app = "SYNCHRO" Then
				sUrl &= cSynchro_ServeurPage
			End If
			' Unlike the other functions, params goes into the query string. It is joined with "&"
			' when the URL already holds a "?" past its first character, and with "?" otherwise.
			If params <> "" Then
				If sUrl.IndexOf("?") > 0 Then
					sUrl &= "&" & params
				Else
					sUrl &= "?" & params
				End If
			End If
			' Image extensions go through UploadBinaryFile with a MIME type built from the
			' lowercased extension, so ".PNG" gives "image/png". Any other file goes through
			' uploadFile.
			Select Case IO.Path.GetExtension(fn).ToLower()
				Case ".jpg", ".jpeg", ".gif", ".png", ".bmp", ".tiff"
					sR = wt.UploadBinaryFile(sUrl, fn, "image/" & IO.Path.GetExtension(fn).ToLower().Substring(1), Nothing, Nothing)
				Case Else
					sR = wt.uploadFile(sUrl, fn, Nothing, Nothing)
			End Select
			' The server's reply text is returned as is; "" means no reply, a failed login or a
			' WebException.
			If sR.Length > 0 Then Return sR
		Catch ex As WebException
			Return ""
		End Try
		Return ""
	End Function

	''' <summary>
	''' Pairs an id with a display name. ToString returns nom so lists show the name, while getID
	''' gives the id, which holds the code for affaires.
	''' </summary>
	Public Class TelbevanWebGroupe
		Public id As String
		Public nom As String
		Public Sub New(ByVal gid As String, ByVal groupe As String)
			id = gid
			nom = groupe
		End Sub
		Public Overrides Function ToString() As String
			Return nom
		End Function
		Public Function getID() As String
			Return id
		End Function
	End Class

End Module
