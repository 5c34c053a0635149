Imports evrilix.ListLabel23
Imports System.Data.SqlClient
Imports Logging
Imports BRIVIREL
Imports BRIVIREL.WELNOLIN_WIN.Text

Namespace IdcFunc
''' <summary>
''' Sends a table of scanned rows to the output targets set in a profile: printer, file, database,
''' Excel, mail and FTP. DoSend can first split the rows with up to five condition profiles, so each
''' matching group goes out with its own profile and the remaining rows go out with the main
''' profile. SendtoDatenziele then runs the enabled targets in a fixed order and stops at the first
''' one that returns False. SendToFile and SendToExcel can split rows again into one file per
''' distinct value of the columns named in "[col.…]" placeholders. Shared state links the steps:
''' idc.LastFile and idc.LastPath carry the written file names on to the FTP and mail steps, and the
''' shared LL instance lets the page event fill in print variables.
''' </summary>
Public Class SendFunc
	Private Shared logmanager As WELNOLINLogManager = WELNOLINLogManager.getInstance()
	Private Shared logger As ILogAbstract = logmanager.getLogger(GetType(ImportFunc))
	Private Shared errorLogger As ILogAbstract = logmanager.getErrorLogger(GetType(ImportFunc))

	''' <summary>
	''' Shared helper used for event log writes in debug mode and for finding a printer by part of
	''' its name.
	''' </summary>
	Private Shared Helper As New cHelper
	''' <summary>
	''' Both are replaced on every SendToDB call, so they hold only the settings of the most recent
	''' database send.
	''' </summary>
	Private Shared dbCon As DBConnection
	Private Shared conParam As ConParams
	''' <summary>
	''' Kept as a shared field because LL_AutoDefineNewPage has no other way to reach the instance
	''' that SendToPrinter is printing with.
	''' </summary>
	Private Shared LL As ListLabel
	'#################################################################################################
	Public Shared Function DoSend(ByVal Dt As DataTable, ByVal _Profile As Profile_structure) As Boolean
		Dim bAnswer As Boolean = True

		Dim dt_Condition1 As New DataTable("Scans")
		Dim dt_Condition2 As New DataTable("Scans")
		Dim dt_Else As New DataTable("Scans")


		' A missing table counts as success, so the caller goes on as if nothing had to be sent.
		If Dt Is Nothing Then
			Return True
		End If

		' Without conditions, the whole table goes out with the main profile in one pass.
		If Not _Profile.bConditions Then
			' Mit Datensatz weiter
			bAnswer = SendtoDatenziele(_Profile, Dt, Dt.Rows.Count)

		Else
			'Bedingungsprofil vorhanden

			dt_Condition2 = HelpFunc.CopyDatatable(Dt)
			Dim profileCondition As Profile_structure
			Dim bCondition As Boolean
			For i As Integer = 0 To Dt.Columns.Count - 1
				dt_Condition1.Columns.Add(Dt.Columns(i).ColumnName, GetType(System.String))
				dt_Else.Columns.Add(Dt.Columns(i).ColumnName, GetType(System.String))
			Next

			' The five conditions are tried in order, and a row claimed by an earlier condition is
			' never offered to a later one.
			For iCount As Integer = 1 To 5

				bCondition = False
				dt_Condition1.Rows.Clear()
				dt_Else.Rows.Clear()

				' Bedingungsprofil
				Dim iIndex As Integer = Choose(iCount, FeldProperty.Condition1, FeldProperty.Condition2, FeldProperty.Condition3, FeldProperty.Condition4, FeldProperty.Condition5)
				profileCondition = Choose(iCount, Declariations.profile_Condition1, Declariations.profile_Condition2, Declariations.profile_Condition3, Declariations.profile_Condition4, Declariations.profile_Condition5)

				If Not IsDBNull(profileCondition) Then
					' Es wurde ein richtiges Profil geladen
					If Not dt_Condition2 Is Nothing Then
						' Datenquelle darf nicht leer sein.
						If dt_Condition2.Rows.Count > 0 Then
							' Es exitiert ein richtiger Datensatz


							For iDatasetCount As Integer = 0 To dt_Condition2.Rows.Count - 1
								' A row matches the condition as soon as any single column
								' matches, so the test is an OR across columns.
								bCondition = False

								'#############################################	
								For iScanCount As Integer = 0 To dt_Condition2.Columns.Count - 1

									' An empty field property string means this column takes no
									' part in any condition.
									If _Profile.FieldPropertyString(iScanCount) = "" Then
										' Feldeigenschaftenstring nicht gegeben
									Else
										Dim res() As String = _Profile.FieldPropertyString(iScanCount).Split("|")
										Dim strVergleich() As String
										Dim value As String
										value = res(iIndex)


										' A bare "=" is the empty rule, so this column is skipped
										' for this condition.
										If value = "=" Then
											' Keine Bedingung gegeben
										Else
											' Only the text before the first "=" is compared. For
											' example, the rule "42=" splits into "42" and "", and
											' it matches a row whose cell text is exactly "42".
											strVergleich = value.Split("=")

											If strVergleich(0) = dt_Condition2.Rows(iDatasetCount)(iScanCount).ToString Then
												' Bedingung wurde erfüllt
												bCondition = True
												Exit For

											End If
										End If
									End If
								Next


								' dt_Else gets the rows that matched and are sent with the
								' condition profile. dt_Condition1 gets the rows that did not
								' match and are carried to the next condition.
								If bCondition Then
									dt_Else.ImportRow(dt_Condition2.Rows(iDatasetCount))
								Else
									dt_Condition1.ImportRow(dt_Condition2.Rows(iDatasetCount))
								End If
							Next

							If dt_Else.Rows.Count > 0 Then
								' bAnswer is overwritten by each send, so the final result
								' reflects only the last send that ran.
								bAnswer = SendtoDatenziele(profileCondition, dt_Else, Dt.Rows.Count)
							End If

							' The unmatched rows become the working set for the next condition.
							dt_Condition2 = HelpFunc.CopyDatatable(dt_Condition1)
						End If
					End If
				End If
			Next


			' Rows that no condition claimed are sent with the fallback profile after all five
			' passes.
			If Not dt_Condition2 Is Nothing Then
				If dt_Condition2.Rows.Count > 0 Then
					bAnswer = SendtoDatenziele(profile, dt_Condition2, Dt.Rows.Count)
				End If
			End If

		End If

		Return bAnswer
	End Function
	'#################################################################################################
	Private Shared Function SendtoDatenziele(ByVal actProfile As Profile_structure, ByVal actDt As DataTable, ByVal iCount As Integer) As Boolean
		Dim bAnswer As Boolean = True
		If Not actDt Is Nothing Then

			' Application variables are recomputed only when the profile value contains "[", so a
			' plain value leaves the previous idc.appVar content in place. They are resolved from
			' idc.act_dtScans, not from actDt.
			If actProfile.appVar1_Value.IndexOf("[") <> -1 Then idc.appVar1 = HelpFunc.ReplaceVariable(idc.act_dtScans, actProfile.appVar1_Value, -1)
			If actProfile.appVar2_Value.IndexOf("[") <> -1 Then idc.appVar2 = HelpFunc.ReplaceVariable(idc.act_dtScans, actProfile.appVar2_Value, -1)
			If actProfile.appVar3_Value.IndexOf("[") <> -1 Then idc.appVar3 = HelpFunc.ReplaceVariable(idc.act_dtScans, actProfile.appVar3_Value, -1)
			If actProfile.appVar4_Value.IndexOf("[") <> -1 Then idc.appVar4 = HelpFunc.ReplaceVariable(idc.act_dtScans, actProfile.appVar4_Value, -1)
			If actProfile.appVar5_Value.IndexOf("[") <> -1 Then idc.appVar5 = HelpFunc.ReplaceVariable(idc.act_dtScans, actProfile.appVar5_Value, -1)

			' The order matters: SendToFile must run before mail and FTP, because those read the
			' file list it builds in idc.LastFile and idc.LastPath. Each later target runs only
			' while every earlier one has returned True.
			If actProfile.PrintEnabled Then bAnswer = SendToPrinter(actProfile, actDt)
			If bAnswer = True And actProfile.FileEnabled Then bAnswer = SendToFile(actProfile, actDt)
			If bAnswer = True And actProfile.dbEnabled Then bAnswer = SendToDB(actProfile, actDt)
			If bAnswer = True And actProfile.ExcelEnabled Then bAnswer = SendToExcel(actProfile, actDt)
			If bAnswer = True And actProfile.MailEnabled Then bAnswer = SendToMail(actProfile, actDt)
			If bAnswer = True And actProfile.FtpEnabled Then bAnswer = SendToFTP(actProfile, actDt)
		Else
			If Proj.Debug = True Then Helper.WriteToEventLog("SendtoDatenziele/actDT is nothing", Proj.App, EventLogEntryType.Information, Proj.DbUser)
		End If
		Return bAnswer
	End Function
	'#################################################################################################
	Private Shared Function SendToPrinter(ByVal actProfile As Profile_structure, ByVal actDt As DataTable) As Boolean
		Dim strPrinter As String = String.Empty
		Dim sLayout As String
		Dim bStart As Boolean

		If Proj.Debug = True Then Helper.WriteToEventLog("SendToPrinter/Start", Proj.App, EventLogEntryType.Information, Proj.DbUser)

		If Not actDt Is Nothing Then
			If actDt.Rows.Count > 0 Then

				' An empty layout is a setup error and is raised before any printing starts.
				If actProfile.PrintLayout = "" Then
					Throw New Exception("Für das Profil " + actProfile.sProfileName + " wurde kein Drucklayout hinterlegt!")
				End If

				Try

					' A new instance is made for each call and the page handler is attached, so
					' the print variables are defined for this print run.
					LL = New ListLabel
					AddHandler LL.AutoDefineNewPage, AddressOf LL_AutoDefineNewPage

					LL.Language = LlLanguage.English

					'Drucker ggfs. ermitteln
					If actProfile.PrintPrinter <> "" Then strPrinter = Helper.GetPrinterBySubstring(actProfile.PrintPrinter)

					'Teildrucklayouts können als kommasepariert angegeben werden
					For Each txt As String In actProfile.PrintLayout.Split(",")
						'Projekt laden										
						sLayout = Proj.PathApp & "\reports\" & txt.Trim
						' The file extension follows the project type: ".lbl" for labels, ".lst"
						' for everything else.
						If actProfile.PrintType = LlProject.Label Then sLayout = sLayout & ".lbl" Else sLayout = sLayout & ".lst"

						If Proj.Debug = True Then Helper.WriteToEventLog("SendtoPrinter/Layout=" & sLayout, Proj.App, EventLogEntryType.Information, Proj.DbUser)

						'Ausgabe
						Dim dv As DataView = actDt.DefaultView
						' The default view's sort is set to the profile's order before binding, so
						' every layout sees the rows in that order.
						dv.Sort = actProfile.PrintOrder
						LL.SetDataBinding(dv, "Scans")

						LL.AutoProjectFile = sLayout
						LL.AutoProjectType = actProfile.PrintType

						LL.AutoShowSelectFile = False
						LL.AutoDestination = LlPrintMode.Printer
						LL.AutoShowPrintOptions = False

						' An empty strPrinter is passed when the profile names no printer.
						LL.Print(strPrinter)
					Next

				Catch lex As ListLabelException

					' List & Label errors are passed on as a plain exception with only their
					' message and are not written to the error log.
					Throw New Exception(lex.Message)

				Catch ex As Exception
					If bStart = True Then
						LL.Core.LlPrintEnd(False)
					End If

					errorLogger.Error("Printing", ex)

					' Other errors are logged with their full exception, then rethrown with only
					' the message, so the caller loses the original type and stack.
					Throw New Exception(ex.Message)
				End Try
			End If
		End If
		Return True
	End Function
	'#################################################################################################
	Private Shared Sub LL_AutoDefineNewPage(ByVal sender As System.Object, ByVal e As evrilix.ListLabel23.AutoDefineNewPageEventArgs)
		LL.Variables.Add("system.pathwindows", Environment.ExpandEnvironmentVariables("%WinDir%"))
		LL.Variables.Add("system.pathapplication", Proj.PathProg)
		LL.Variables.Add("system.pathapplication_data", Proj.PathApp)
		LL.Variables.Add("system.date_yyyymmdd", Format(Now, "yyyyMMdd"))
		LL.Variables.Add("system.date_yyyymmdd_hhmmss", Format(Now, "yyyyMMdd_HHmmss"))
		LL.Variables.Add("system.date", Format(Now, "Long Date"))
		LL.Variables.Add("system.time", Format(Now, "Long Time"))
		LL.Variables.Add("system.datetime", Now.ToString)
		LL.Variables.Add("system.username", Proj.envUserName)
		LL.Variables.Add("system.machinename", Proj.envMachineName)
		LL.Variables.Add("system.userdomainname", Proj.envUserDomainName)

		LL.Variables.Add("idc.webshopuser", "webshopuser")


		LL.Variables.Add("idc.appVariable1", idc.appVar1)
		LL.Variables.Add("idc.appVariable2", idc.appVar2)
		LL.Variables.Add("idc.appVariable3", idc.appVar3)
		LL.Variables.Add("idc.appVariable4", idc.appVar4)
		LL.Variables.Add("idc.appVariable5", idc.appVar5)

	End Sub
	'#################################################################################################
	Private Shared Function SendToFile(ByVal actProfile As Profile_structure, ByVal actDt As DataTable) As Boolean
		Dim bAnswer As Boolean
		Dim sCol As String
		Dim sColNames As String = String.Empty
		Dim sProfile As String
		Dim Dt As DataTable
		Dim Dt_Else As DataTable
		Dim i As Integer
		Dim sVergleich As String
		Dim strCols() As String
		Dim dr As DataRow

		' The file lists are reset here, so mail and FTP later see only the files written in this
		' call.
		idc.LastPath = ""
		idc.LastFile = ""

		' Without "[col." in either the path or the name, all rows go into one file.
		If actProfile.FileName.IndexOf("[col.") = -1 And actProfile.FilePath.IndexOf("[col.") = -1 Then
			'Dateiname und Pfad ohne Spalten
			If SendToFileRows(actProfile, actDt) Then Return True
		Else

			'Spalteninhalt in Pfad/Dateiname
			sProfile = actProfile.FilePath & actProfile.FileName
			' Collects every column named in a placeholder. Each found "[col.name]" is removed
			' from sProfile, so the next call finds the next placeholder, and the loop ends when
			' none is left.
			Do
				sCol = WertAusString(sProfile, "[col.", "]", False, "")
				If sCol <> String.Empty Then
					sProfile = sProfile.Replace("[col." & sCol & "]", "")
					sColNames += sCol & ","
				End If
			Loop While sCol <> String.Empty

			' The list keeps a trailing comma, so Split adds a final empty entry. For example,
			' "[col.Cust]\[col.Ord].txt" gives {"Cust", "Ord", ""}.
			strCols = sColNames.Split(",")

			' Both tables get every source column typed as String, so imported rows keep all their
			' values as text.
			Dt = New DataTable
			Dt_Else = New DataTable

			For i = 0 To actDt.Columns.Count - 1
				Dt_Else.Columns.Add(actDt.Columns(i).ColumnName, GetType(System.String))
				Dt.Columns.Add(actDt.Columns(i).ColumnName, GetType(System.String))
			Next

			Do


				Dt_Else.Rows.Clear()
				Dt.Rows.Clear()

				If Not actDt Is Nothing Then
					If actDt.Rows.Count > 0 Then
						' The string "nothing" marks that no group key has been taken yet in this
						' pass.
						sVergleich = "nothing"

						For Each dr In actDt.Rows
							If sVergleich = "nothing" Then
								' The first remaining row fixes the key for this pass. Rows with
								' an equal key join Dt and are written to one file, and all other
								' rows wait in Dt_Else for a later pass.
								sVergleich = HelpFunc.GetRowFilterValue(dr, strCols)
								Dt.ImportRow(dr)
							Else
								If HelpFunc.GetRowFilterValue(dr, strCols) = sVergleich Then
									Dt.ImportRow(dr)
								Else
									Dt_Else.ImportRow(dr)
								End If
							End If
						Next

						If Dt.Rows.Count > 0 Then
							bAnswer = SendToFileRows(actProfile, Dt)
						End If

						' Each pass writes one group. For example, rows with keys A, B, A, C lead
						' to three files in the order A, B, C.
						actDt = HelpFunc.CopyDatatable(Dt_Else)
					End If
				End If
			Loop Until actDt Is Nothing OrElse actDt.Rows.Count <= 0

		End If
		Return bAnswer
	End Function
	'#################################################################################################
	Private Shared Function SendToExcel(ByVal actProfile As Profile_structure, ByVal actDt As DataTable) As Boolean
		If Proj.Debug = True Then Helper.WriteToEventLog("SendToExcel/Start", Proj.App, EventLogEntryType.Information, Proj.DbUser)

		Dim sCol As String
		Dim sColNames As String = String.Empty
		Dim sProfile As String
		Dim Dt As DataTable
		Dim Dt_Else As DataTable
		Dim i As Integer
		Dim sVergleich As String
		Dim strCols() As String
		Dim dr As DataRow
		Dim bAnswer As Boolean



		' The decision to group reads the placeholders in the file target's FilePath and FileName,
		' while SendToExcelRows builds its own name from ExcelFile and ExcelPath.
		If actProfile.FileName.IndexOf("[col.") = -1 And actProfile.FilePath.IndexOf("[col.") = -1 Then
			'Dateiname und Pfad ohne Spalten
			If SendToExcelRows(actProfile, actDt) Then Return True
		Else

			'Spalteninhalt in Pfad/Dateiname
			sProfile = actProfile.FilePath & actProfile.FileName
			Do
				sCol = WertAusString(sProfile, "[col.", "]", False, "")
				If sCol <> String.Empty Then
					sProfile = sProfile.Replace("[col." & sCol & "]", "")
					sColNames += sCol & ","
				End If
			Loop While sCol <> String.Empty

			strCols = sColNames.Split(",")

			Dt = New DataTable
			Dt_Else = New DataTable

			For i = 0 To actDt.Columns.Count - 1
				Dt_Else.Columns.Add(actDt.Columns(i).ColumnName, GetType(System.String))
				Dt.Columns.Add(actDt.Columns(i).ColumnName, GetType(System.String))
			Next

			Do


				' Apart from the final call to SendToExcelRows, grouping works the same as in
				' SendToFile: one workbook write per distinct key value, in the order the keys
				' first appear.
				Dt_Else.Rows.Clear()
				Dt.Rows.Clear()

				If Not actDt Is Nothing Then
					If actDt.Rows.Count > 0 Then
						sVergleich = "nothing"

						For Each dr In actDt.Rows
							If sVergleich = "nothing" Then
								sVergleich = HelpFunc.GetRowFilterValue(dr, strCols)
								Dt.ImportRow(dr)
							Else
								If HelpFunc.GetRowFilterValue(dr, strCols) = sVergleich Then
									Dt.ImportRow(dr)
								Else
									Dt_Else.ImportRow(dr)
								End If
							End If
						Next

						If Dt.Rows.Count > 0 Then
							bAnswer = SendToExcelRows(actProfile, Dt)
						End If

						actDt = HelpFunc.CopyDatatable(Dt_Else)
					End If
				End If
			Loop Until actDt Is Nothing OrElse actDt.Rows.Count <= 0

		End If
		Return bAnswer
	End Function
	'#################################################################################################
	Private Shared Function SendToDB(ByVal actProfile As Profile_structure, ByVal actDt As DataTable) As Boolean
		Dim res As String


		If Not actDt Is Nothing Then
			If actDt.Rows.Count > 0 Then
				If Proj.Debug = True Then Helper.WriteToEventLog("SendToDB/Start", Proj.App, EventLogEntryType.Information, Proj.DbUser)


				' A new connection object is made for each call, and its parameters come from the
				' profile's database type.
				dbCon = New DBConnection
				dbCon.getConnections()

				'Connection Parameter übergeben 
				conParam = dbCon.getParamObject(actProfile.dbType)
				conParam.UserName = actProfile.dbUser
				' The file path is resolved with the values of row 0, so all rows in this call go
				' to the same file.
				conParam.FilePath = HelpFunc.ReplaceVariable(actDt, actProfile.dbFile, 0)
				conParam.DatabaseName = actProfile.dbName
				conParam.UserPassword = actProfile.dbPassword
				conParam.ServerAdress = actProfile.dbServer
				conParam.ServerPort = actProfile.dbPort 'oledbport
				conParam.UseServerAdress = actProfile.dbServerMode

				' In single mode the stored procedure is resolved once from row 0 and passed along
				' with the connection parameters.
				If actProfile.dbStoredProcSingleMode Then
					conParam.StoredProcedure = HelpFunc.ReplaceVariable(actDt, actProfile.dbStoredProc, 0)
				End If

				'Prüfung ob integrierte Sicherheit genommen werden soll
				If conParam.NeedsIntergratedSecurity Then
					' Integrated security is used only when the connection type needs it and the
					' profile's auth text contains "windows", in any letter case.
					If actProfile.dbAuth.ToLower.IndexOf("windows") <> -1 Then
						conParam.UseIntergratedSec = True
					Else
						conParam.UseIntergratedSec = False
					End If
				Else
					conParam.UseIntergratedSec = False
				End If

				Dim dt As New DataTable
				Dim col As DataColumn
				Dim dr As DataRow


				' Rebuilds the rows in a new table with every column typed as String. The columns
				' are added while the first row is copied, so an empty source would give a table
				' with no columns.
				For i As Integer = 0 To actDt.Rows.Count - 1

					dr = dt.NewRow
					For iCol As Integer = 0 To actDt.Columns.Count - 1
						If i = 0 Then
							col = dt.Columns.Add(actDt.Columns(iCol).ColumnName, GetType(System.String))
						End If
						dr(iCol) = actDt.Rows(i)(iCol)
					Next

					dt.Rows.Add(dr)
				Next


				res = ""
				' The whole table is written in one call. A non-empty message from getErrorMessage
				' is turned into a DataException that stops all later targets.
				dbCon.writeData(actProfile.dbCatalog, dt, conParam)
				res = dbCon.getErrorMessage
				If res <> String.Empty Then
					Throw New DataException(res)
				End If


				' Wenn dbStoredProcSingleMode true => keine Row Abarbeitung
				If actProfile.dbStoredProcSingleMode = False Then

					' Outside single mode, the procedure text is resolved once per row with that
					' row's values and run once for each row.
					If Not String.IsNullOrEmpty(actProfile.dbStoredProc) Then

						For i As Integer = 0 To actDt.Rows.Count - 1
							Dim sProc As String = HelpFunc.ReplaceVariable(actDt, actProfile.dbStoredProc, i)

							dbCon.execStoredProcedure(sProc, conParam)
						Next

						' The error message is checked only after every row's procedure call, so a
						' failure in an early row does not stop the later calls.
						res = dbCon.getErrorMessage
						If res <> String.Empty Then
							Throw New DataException(res)
						End If
					End If

				End If
			End If
		End If

		Return True
	End Function
	'#################################################################################################
	Private Shared Function SendToFTP(ByVal actProfile As Profile_structure, ByVal actDt As DataTable) As Boolean

		' FTP uploads only the files that SendToFile wrote. With file output disabled it returns
		' False.
		If actProfile.FileEnabled = False Then
			Return False
		End If

		If Proj.Debug = True Then Helper.WriteToEventLog("SendToFTP/Start", Proj.App, EventLogEntryType.Information, Proj.DbUser)

		Dim sendFTP As cDS_FTP.cDS_FTP

		' The file and path lists are split in parallel and matched by index. The trailing comma
		' leaves one empty last entry, which the check below skips, so "a.txt,b.txt," gives two
		' uploads.
		Dim anDateiname As Array = Split(idc.LastFile, ",")
		Dim anPfad As Array = Split(idc.LastPath, ",")

		For i As Integer = 0 To anDateiname.Length - 1
			If Not anDateiname(i) = String.Empty Then
				sendFTP = New cDS_FTP.cDS_FTP
				sendFTP.pServer = actProfile.FtpServer
				' The port is set only when the profile gives one. A non-numeric value makes CInt
				' throw.
				If Not String.IsNullOrEmpty(actProfile.FtpPort) Then sendFTP.pPort = CInt(actProfile.FtpPort)
				sendFTP.pSSL = actProfile.FtpSSL
				sendFTP.pModusAktiv = Not (actProfile.FtpPassiv)
				sendFTP.pBinaer = Not actProfile.FtpAscii
				If Not String.IsNullOrEmpty(actProfile.FtpUser) Then sendFTP.pBenutzername = actProfile.FtpUser
				If Not String.IsNullOrEmpty(actProfile.FtpPassword) Then sendFTP.pPasswort = actProfile.FtpPassword
				sendFTP.pZielPfad = actProfile.FtpPathServer

				' Any non-zero proxy mode in the application settings turns the proxy on.
				sendFTP.pProxy = IIf(My.Settings.ProxyMode = 0, False, True)

				sendFTP.pPfad = anPfad(i)
				sendFTP.pDateiname = anDateiname(i)
				sendFTP.SendSync()
			End If
		Next

		Return True
	End Function
	'#################################################################################################
	Private Shared Function SendToMail(ByVal actProfile As Profile_structure, ByVal actDt As DataTable) As Boolean

		Dim myMail As New velleRo.velleRo

		If Proj.Debug = True Then Helper.WriteToEventLog("SendToMail/Start", Proj.App, EventLogEntryType.Information, Proj.DbUser)

		myMail.pSmtp = actProfile.MailSMTP
		myMail.pBenutzername = actProfile.MailUser
		myMail.pPasswort = actProfile.MailPassword
		myMail.pAbsender = actProfile.MailSender
		myMail.pEmpfaenger = actProfile.MailTo

		' The subject is resolved with the values of row 0, and the body text is used as stored.
		myMail.pMailBetreff = HelpFunc.ReplaceVariable(actDt, actProfile.MailSubject, 0)
		myMail.pMailText = actProfile.MailBody
		myMail.pSSL = actProfile.MailSSL

		' With send-as-text, the table's text form is added to the end of the body.
		If actProfile.MailSendAsText = True Then
			myMail.pMailText += HelpFunc.SetDataTableToString(actDt)
		End If

		'Split wegen "Mehrfachdatei"		
		If actProfile.MailSendAsAttachment And actProfile.FileEnabled Then
			Dim anDateiname As Array = Split(idc.LastFile, ",")
			Dim anPfad As Array = Split(idc.LastPath, ",")

			For i As Integer = 0 To anDateiname.Length - 1
				If Not anDateiname(i) = String.Empty Then
					myMail.pPfad = anPfad(i)
					myMail.pDateiname = anDateiname(i)
					myMail.sendEmailSync()
				End If
			Next

		Else
			myMail.sendEmailSync()
		End If

		Return True
	End Function
	'#################################################################################################
	Private Shared Function SendToExcelRows(ByVal actProfile As Profile_structure, ByVal actDt As DataTable) As Boolean
		Dim rowIndex As Integer = 0

		Dim objExcel As New cDS_Excel.cDS_Excel()
		' Name and path are resolved with row 0, which is enough because the grouping in
		' SendToExcel gives all rows the same key values.
		objExcel.pDateiname = HelpFunc.ReplaceVariable(actDt, actProfile.ExcelFile, rowIndex)
		objExcel.pPfad = HelpFunc.ReplaceVariable(actDt, actProfile.ExcelPath, rowIndex)
		objExcel.pExcelStart = False
		objExcel.pDatensatz = actDt
		objExcel.pSchreibmodus = actProfile.ExcelMode

		objExcel.SaveData()

		Return True
	End Function
	'#################################################################################################
	Private Shared Function SendToFileRows(ByVal actProfile As Profile_structure, ByVal actDt As DataTable) As Boolean
		Dim objDatei As New cDS_Datei.cDS_Datei()

		objDatei.pDateiname = HelpFunc.ReplaceVariable(actDt, actProfile.FileName, 0)
		objDatei.pPfad = HelpFunc.ReplaceVariable(actDt, actProfile.FilePath, 0)
		' Every written file adds its path and name with a trailing comma. Mail and FTP later
		' split these lists by comma and pair the entries by position.
		idc.LastPath += objDatei.pPfad & ","
		idc.LastFile += objDatei.pDateiname & ","
		objDatei.pDatensatz = actDt
		objDatei.pExEnabled = actProfile.FileExEnabled
		objDatei.pExProg = HelpFunc.ReplaceVariable(actDt, actProfile.FileExProg, 0)
		objDatei.pExParam = HelpFunc.ReplaceVariable(actDt, actProfile.FileExParam, 0)
		' The file placeholders are replaced after ReplaceVariable, with the already resolved name
		' and path.
		objDatei.pExParam = objDatei.pExParam.Replace("[file.name]", objDatei.pDateiname)
		objDatei.pExParam = objDatei.pExParam.Replace("[file.path]", objDatei.pPfad)

		objDatei.pFormatTop = HelpFunc.ReplaceVariable(actDt, actProfile.FileFormat_V_top, 0)
		' Header and footer are resolved once from row 0, while the body template is resolved with
		' index -1.
		objDatei.pFormatBody = HelpFunc.ReplaceVariable(actDt, actProfile.FileFormat_V_body, -1)
		objDatei.pFormatBottom = HelpFunc.ReplaceVariable(actDt, actProfile.FileFormat_V_bottom, 0)
		objDatei.pFormatvorlage = actProfile.FileFormat_V
		objDatei.pSchreibmodus = actProfile.FileMode
		objDatei.pTrennzeichen = actProfile.FileFormat_T_Char
		objDatei.SaveData()

		Return True
	End Function
	'#################################################################################################
End Class
End Namespace
