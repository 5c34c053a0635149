' Loads device profiles from INI files into Profile_structure records. load_Profile fills the
' shared main profile through read_ConfigProfile, which reads one file's field list and all its
' export, lookup, application-variable and import settings. Each field line passes through
' Check_Kompatible, which pads it to a fixed column count and fills blank flag columns with
' defaults. Only while the main profile is read, the condition columns of each field name further
' profiles, which load_ProfileCondition reads without conditions into profile_Condition1 to
' profile_Condition5. Every read also copies the five application variable values into idc, and a
' missing file ends the load with an exception.
Imports System.IO
Imports BRIVIREL
Imports Logging

Namespace IdcFunc
''' <summary>
''' Has only shared members, so its state lives in the shared profile and condition variables and in
''' idc, not in instances.
''' </summary>
Public Class ProfileFunc
    ''' <summary>
    ''' Shared loggers taken once per type from the singleton log manager, with a separate logger
    ''' for errors.
    ''' </summary>
    Private Shared logmanager As IWRLogManager = IWRLogManager.getInstance()
    Private Shared logger As ILogAbstract = logmanager.getLogger(GetType(ProfileFunc))
    Private Shared errorLogger As ILogAbstract = logmanager.getErrorLogger(GetType(ProfileFunc))

    ''' <summary>
    ''' Reads the named profile as the main profile straight into the shared profile variable, so
    ''' the condition sub-profiles are reset and reloaded too. A missing file raises the exception
    ''' from read_ConfigProfile, and a False result becomes an exception here, so callers get True
    ''' or an exception.
    ''' </summary>
    Public Shared Function load_Profile(ByVal ProfileName As String) As Boolean
        Dim bRueckgabe = True
        If Not read_ConfigProfile(ProfileName, True, profile) Then
            Throw New Exception("Profile " & ProfileName & " not loaded!")
        End If
        Return bRueckgabe
    End Function
    ''' <summary>
    ''' Fills sProfileContainer from one INI file and returns True. A missing file throws instead of
    ''' returning False. With blnHauptprofil set, it also resets and reloads the shared condition
    ''' profiles. Settings with no key fall back to the defaults given in each INIRead call.
    ''' </summary>
    Public Shared Function read_ConfigProfile(ByVal sProfile As String, ByVal blnHauptprofil As Boolean, ByRef sProfileContainer As Profile_structure) As Boolean
        Dim bRueckgabe As Boolean = True  ' TRUE = OK, FALSE = Fehler !
        Dim FieldPropertyString As String = ""

        ' Marks the method and step on Proj's shared debug fields before any work.
        Proj.DebugMethod = "Read_ConfigProfile"
        Proj.DebugPoint = "\Start"
        ' Clears the flags and condition profiles of the previous main profile first, so a profile
        ' with fewer conditions does not keep old sub-profiles. The loop below only ever sets
        ' these flags to True.
        If blnHauptprofil Then
            profile.bGroup = False
            profile.bCheck = False
            profile_Condition1 = Nothing
            profile_Condition2 = Nothing
            profile_Condition3 = Nothing
            profile_Condition4 = Nothing
            profile_Condition5 = Nothing
        End If

        ' A bare name is resolved inside Proj.PathProfile with ".ini" appended, e.g. "Scale"
        ' becomes PathProfile & "Scale.ini". A value with a directory part is used unchanged,
        ' extension included, so bare names are expected without extension.
        If Path.GetFileName(sProfile) = sProfile Then
            sProfile = Proj.PathProfile & sProfile & ".ini"
        End If
        Dim profilePath As String = sProfile
        ' From here sProfile holds only the name without extension, which becomes sProfileName.
        ' The full file path stays in profilePath.
        sProfile = Path.GetFileNameWithoutExtension(sProfile)
        ' The file check comes before any container field is written, so a failed load leaves the
        ' container as it was, apart from the main-profile resets above.
        If File.Exists(profilePath) = False Then
            bRueckgabe = False
            Throw New Exception("Profile " & profilePath & " not found!")
        End If
        sProfileContainer.sProfileName = sProfile
        sProfileContainer.bConditions = False
        ' A read with only a section name gives the section's key names joined by null characters.
        ' The same array later holds the property string for each key, replacing the key name in
        ' place.
        sProfileContainer.FieldPropertyString = IWR_WIN.IO.INIRead(profilePath, "receiving_Fields").Split(Chr(0))
        sProfileContainer.FieldCount = 0
        ' Blank entries, such as those from trailing null characters, are skipped. FieldCount ends
        ' as one past the last non-blank index, not as a count of non-blank entries.
        For i As Integer = 0 To sProfileContainer.FieldPropertyString.Length - 1
            If Not sProfileContainer.FieldPropertyString(i) = "" Then
                FieldPropertyString = IWR_WIN.IO.INIRead(profilePath, "receiving_Fields", sProfileContainer.FieldPropertyString(i), "")
                ' Normalises the line before indexing, so the FeldProperty positions read below
                ' exist and the flag columns are never blank.
                FieldPropertyString = Check_Kompatible(FieldPropertyString)
                Dim itemArray As String() = FieldPropertyString.Split("|")
                sProfileContainer.FieldPropertyString(i) = FieldPropertyString
                ' The column text is converted implicitly to Boolean, so "0" gives False and "1"
                ' gives True. The defaults from Check_Kompatible keep blank columns from failing
                ' the conversion.
                If itemArray(FeldProperty.Group) Then sProfileContainer.bGroup = True
                If itemArray(FeldProperty.Check) Then sProfileContainer.bCheck = True

                ' Condition profiles are read with blnHauptprofil False, so they never load
                ' conditions of their own and loading cannot recurse. When several fields name the
                ' same condition slot, the last field with a non-blank entry decides its content.
                If blnHauptprofil Then
                    If load_ProfileCondition(itemArray(FeldProperty.Condition1), profile_Condition1) Then sProfileContainer.bConditions = True
                    If load_ProfileCondition(itemArray(FeldProperty.Condition2), profile_Condition2) Then sProfileContainer.bConditions = True
                    If load_ProfileCondition(itemArray(FeldProperty.Condition3), profile_Condition3) Then sProfileContainer.bConditions = True
                    If load_ProfileCondition(itemArray(FeldProperty.Condition4), profile_Condition4) Then sProfileContainer.bConditions = True
                    If load_ProfileCondition(itemArray(FeldProperty.Condition5), profile_Condition5) Then sProfileContainer.bConditions = True
                End If
                ' Set for each non-blank entry, so after the loop it marks the last field read.
                sProfileContainer.FieldCount = i + 1
            End If
        Next
        ' An order column beyond FieldCount is treated as unset. For example, with FieldCount 4, a
        ' value of 6 becomes -1 while 4 is kept.
        sProfileContainer.iOrderColumn = IWR_WIN.IO.INIRead(profilePath, "misc", "orderColumn", "-1")
        If sProfileContainer.FieldCount < sProfileContainer.iOrderColumn Then sProfileContainer.iOrderColumn = -1
        sProfileContainer.FileEnabled = IWR_WIN.IO.INIRead(profilePath, "export_file", "enabled", "0")
        sProfileContainer.FilePath = IWR_WIN.IO.INIRead(profilePath, "export_file", "path", "")
        sProfileContainer.FileName = IWR_WIN.IO.INIRead(profilePath, "export_file", "file", "")
        sProfileContainer.FileMode = IWR_WIN.IO.INIRead(profilePath, "export_file", "mode", "-1")
        sProfileContainer.FileFormat_T = IWR_WIN.IO.INIRead(profilePath, "export_file", "format_t", "0")
        sProfileContainer.FileFormat_V = IWR_WIN.IO.INIRead(profilePath, "export_file", "format_v", "0")
        sProfileContainer.FileFormat_T_Char = IWR_WIN.IO.INIRead(profilePath, "export_file", "format_t_char", "")
        sProfileContainer.FileFormat_V_top = IWR_WIN.IO.INIRead(profilePath, "export_file", "format_v_top", "")
        sProfileContainer.FileFormat_V_body = IWR_WIN.IO.INIRead(profilePath, "export_file", "format_v_body", "")
        sProfileContainer.FileFormat_V_bottom = IWR_WIN.IO.INIRead(profilePath, "export_file", "format_v_bottom", "")
        ' "[13]" lets single-line INI values carry line breaks. Each occurrence becomes CRLF in
        ' the top, body and bottom templates.
        sProfileContainer.FileFormat_V_top = sProfileContainer.FileFormat_V_top.Replace("[13]", vbCrLf)
        sProfileContainer.FileFormat_V_body = sProfileContainer.FileFormat_V_body.Replace("[13]", vbCrLf)
        sProfileContainer.FileFormat_V_bottom = sProfileContainer.FileFormat_V_bottom.Replace("[13]", vbCrLf)
        sProfileContainer.FileExEnabled = IWR_WIN.IO.INIRead(profilePath, "export_file", "ex_enabled", "0")
        sProfileContainer.FileExProg = IWR_WIN.IO.INIRead(profilePath, "export_file", "ex_prog", "")
        sProfileContainer.FileExParam = IWR_WIN.IO.INIRead(profilePath, "export_file", "ex_param", "")

        sProfileContainer.ExcelEnabled = IWR_WIN.IO.INIRead(profilePath, "export_excel", "enabled", "0")
        sProfileContainer.ExcelFile = IWR_WIN.IO.INIRead(profilePath, "export_excel", "file", "")
        sProfileContainer.ExcelPath = IWR_WIN.IO.INIRead(profilePath, "export_excel", "path", "")
        sProfileContainer.ExcelMode = IWR_WIN.IO.INIRead(profilePath, "export_excel", "mode", "-1")

        sProfileContainer.PrintEnabled = IWR_WIN.IO.INIRead(profilePath, "export_print", "enabled", "0")
        sProfileContainer.PrintLayout = IWR_WIN.IO.INIRead(profilePath, "export_print", "layout", "")
        sProfileContainer.PrintPrinter = IWR_WIN.IO.INIRead(profilePath, "export_print", "printer", "")
        sProfileContainer.PrintType = IWR_WIN.IO.INIRead(profilePath, "export_print", "type", "1")
        sProfileContainer.PrintCount = IWR_WIN.IO.INIRead(profilePath, "export_print", "count", "1")
        sProfileContainer.PrintOrder = IWR_WIN.IO.INIRead(profilePath, "export_print", "order", "")

        sProfileContainer.MailEnabled = IWR_WIN.IO.INIRead(profilePath, "export_mail", "enabled", "0")
        sProfileContainer.MailSMTP = IWR_WIN.IO.INIRead(profilePath, "export_mail", "smtp", "")
        sProfileContainer.MailSSL = IWR_WIN.IO.INIRead(profilePath, "export_mail", "ssl", "0")
        sProfileContainer.MailUser = IWR_WIN.IO.INIRead(profilePath, "export_mail", "user", "")
        sProfileContainer.MailPassword = IWR_WIN.IO.INIRead(profilePath, "export_mail", "password", "")
        ' A value written as crypt[...] is decrypted with the library's 3DES helper, using the
        ' text between "crypt[" and "]". Any other value is kept as plain text. The database and
        ' lookup passwords below are taken as read.
        If sProfileContainer.MailPassword.StartsWith("crypt[") Then
            Dim CrptString As String = IWR_WIN.Text.WertAusString(sProfileContainer.MailPassword, "crypt[", "]", False, "")
            sProfileContainer.MailPassword = IWR_WIN.Allg.deCryptStringWith3Des(CrptString, "CHANGE_ME_KEY")
        End If
        sProfileContainer.MailSender = IWR_WIN.IO.INIRead(profilePath, "export_mail", "sender", "")
        sProfileContainer.MailTo = IWR_WIN.IO.INIRead(profilePath, "export_mail", "mailto", "")
        sProfileContainer.MailSubject = IWR_WIN.IO.INIRead(profilePath, "export_mail", "subject", "")
        sProfileContainer.MailBody = IWR_WIN.IO.INIRead(profilePath, "export_mail", "body", "")
        sProfileContainer.MailSendAsText = IWR_WIN.IO.INIRead(profilePath, "export_mail", "sendastext", "0")
        sProfileContainer.MailSendAsAttachment = IWR_WIN.IO.INIRead(profilePath, "export_mail", "sendasattachment", "0")

        sProfileContainer.FtpEnabled = IWR_WIN.IO.INIRead(profilePath, "export_ftp", "enabled", "0")
        sProfileContainer.FtpServer = IWR_WIN.IO.INIRead(profilePath, "export_ftp", "server", "")
        sProfileContainer.FtpPort = IWR_WIN.IO.INIRead(profilePath, "export_ftp", "port", "")
        sProfileContainer.FtpAscii = IWR_WIN.IO.INIRead(profilePath, "export_ftp", "ascii", "0")
        sProfileContainer.FtpPassiv = IWR_WIN.IO.INIRead(profilePath, "export_ftp", "passiv", "0")
        sProfileContainer.FtpSSL = IWR_WIN.IO.INIRead(profilePath, "export_ftp", "ssl", "0")
        sProfileContainer.FtpUser = IWR_WIN.IO.INIRead(profilePath, "export_ftp", "user", "")
        sProfileContainer.FtpPassword = IWR_WIN.IO.INIRead(profilePath, "export_ftp", "password", "")
        If sProfileContainer.FtpPassword.StartsWith("crypt[") Then
            Dim CrptString As String = IWR_WIN.Text.WertAusString(sProfileContainer.FtpPassword, "crypt[", "]", False, "")
            sProfileContainer.FtpPassword = IWR_WIN.Allg.deCryptStringWith3Des(CrptString, "CHANGE_ME_KEY")
        End If
        sProfileContainer.FtpPathServer = IWR_WIN.IO.INIRead(profilePath, "export_ftp", "path", "")

        ' The database export and lookup sections read the same kinds of connection keys, but each
        ' fills its own set of container fields.
        sProfileContainer.dbEnabled = IWR_WIN.IO.INIRead(profilePath, "export_db", "enabled", "0")
        sProfileContainer.dbType = IWR_WIN.IO.INIRead(profilePath, "export_db", "type", "")
        sProfileContainer.dbServer = IWR_WIN.IO.INIRead(profilePath, "export_db", "server", "")
        sProfileContainer.dbPort = IWR_WIN.IO.INIRead(profilePath, "export_db", "port", "")
        sProfileContainer.dbServerMode = IWR_WIN.IO.INIRead(profilePath, "export_db", "servermode", "0")
        sProfileContainer.dbStoredProcSingleMode = IWR_WIN.IO.INIRead(profilePath, "export_db", "storedproceduremode", "1")
        sProfileContainer.dbFile = IWR_WIN.IO.INIRead(profilePath, "export_db", "file", "")
        sProfileContainer.dbName = IWR_WIN.IO.INIRead(profilePath, "export_db", "dbname", "")
        sProfileContainer.dbUser = IWR_WIN.IO.INIRead(profilePath, "export_db", "user", "")
        sProfileContainer.dbPassword = IWR_WIN.IO.INIRead(profilePath, "export_db", "password", "")
        sProfileContainer.dbAuth = IWR_WIN.IO.INIRead(profilePath, "export_db", "authentification", "")
        sProfileContainer.dbStoredProc = IWR_WIN.IO.INIRead(profilePath, "export_db", "storedprocedure", "")
        sProfileContainer.dbCatalog = IWR_WIN.IO.INIRead(profilePath, "export_db", "catalog", "")

        sProfileContainer.lkEnabled = IWR_WIN.IO.INIRead(profilePath, "lookup", "enabled", "0")
        sProfileContainer.lkType = IWR_WIN.IO.INIRead(profilePath, "lookup", "type", "")
        sProfileContainer.lkServer = IWR_WIN.IO.INIRead(profilePath, "lookup", "server", "")
        sProfileContainer.lkPort = IWR_WIN.IO.INIRead(profilePath, "lookup", "port", "")
        sProfileContainer.lkServerMode = IWR_WIN.IO.INIRead(profilePath, "lookup", "servermode", "0")
        sProfileContainer.lkFile = IWR_WIN.IO.INIRead(profilePath, "lookup", "file", "")
        sProfileContainer.lkName = IWR_WIN.IO.INIRead(profilePath, "lookup", "dbname", "")
        sProfileContainer.lkUser = IWR_WIN.IO.INIRead(profilePath, "lookup", "user", "")
        sProfileContainer.lkPassword = IWR_WIN.IO.INIRead(profilePath, "lookup", "password", "")
        sProfileContainer.lkAuth = IWR_WIN.IO.INIRead(profilePath, "lookup", "authentification", "")
        sProfileContainer.lkCatalog = IWR_WIN.IO.INIRead(profilePath, "lookup", "catalog", "")
        sProfileContainer.lkKey = IWR_WIN.IO.INIRead(profilePath, "lookup", "key", "")
        sProfileContainer.lkValue = IWR_WIN.IO.INIRead(profilePath, "lookup", "value", "")
        sProfileContainer.lkViewFields = IWR_WIN.IO.INIRead(profilePath, "lookup", "viewfields", "")

        sProfileContainer.appVar1_Desc = IWR_WIN.IO.INIRead(profilePath, "app_var", "var1_desc", "")
        sProfileContainer.appVar2_Desc = IWR_WIN.IO.INIRead(profilePath, "app_var", "var2_desc", "")
        sProfileContainer.appVar3_Desc = IWR_WIN.IO.INIRead(profilePath, "app_var", "var3_desc", "")
        sProfileContainer.appVar4_Desc = IWR_WIN.IO.INIRead(profilePath, "app_var", "var4_desc", "")
        sProfileContainer.appVar5_Desc = IWR_WIN.IO.INIRead(profilePath, "app_var", "var5_desc", "")
        sProfileContainer.appVar1_Value = IWR_WIN.IO.INIRead(profilePath, "app_var", "var1_value", "")
        sProfileContainer.appVar2_Value = IWR_WIN.IO.INIRead(profilePath, "app_var", "var2_value", "")
        sProfileContainer.appVar3_Value = IWR_WIN.IO.INIRead(profilePath, "app_var", "var3_value", "")
        sProfileContainer.appVar4_Value = IWR_WIN.IO.INIRead(profilePath, "app_var", "var4_value", "")
        sProfileContainer.appVar5_Value = IWR_WIN.IO.INIRead(profilePath, "app_var", "var5_value", "")
        ' Every read, condition profiles included, writes its values into idc. Conditions load
        ' inside the field loop above, before this point, so when the main profile is read its own
        ' values are the ones left in idc.
        idc.appVar1 = sProfileContainer.appVar1_Value
        idc.appVar2 = sProfileContainer.appVar2_Value
        idc.appVar3 = sProfileContainer.appVar3_Value
        idc.appVar4 = sProfileContainer.appVar4_Value
        idc.appVar5 = sProfileContainer.appVar5_Value
        sProfileContainer.appVisible1 = IWR_WIN.IO.INIRead(profilePath, "app_var", "var1_visible", "0")
        sProfileContainer.appVisible2 = IWR_WIN.IO.INIRead(profilePath, "app_var", "var2_visible", "0")
        sProfileContainer.appVisible3 = IWR_WIN.IO.INIRead(profilePath, "app_var", "var3_visible", "0")
        sProfileContainer.appVisible4 = IWR_WIN.IO.INIRead(profilePath, "app_var", "var4_visible", "0")
        sProfileContainer.appVisible5 = IWR_WIN.IO.INIRead(profilePath, "app_var", "var5_visible", "0")
        sProfileContainer.appUpdate1 = IWR_WIN.IO.INIRead(profilePath, "app_var", "var1_update", "0")
        sProfileContainer.appUpdate2 = IWR_WIN.IO.INIRead(profilePath, "app_var", "var2_update", "0")
        sProfileContainer.appUpdate3 = IWR_WIN.IO.INIRead(profilePath, "app_var", "var3_update", "0")
        sProfileContainer.appUpdate4 = IWR_WIN.IO.INIRead(profilePath, "app_var", "var4_update", "0")
        sProfileContainer.appUpdate5 = IWR_WIN.IO.INIRead(profilePath, "app_var", "var5_update", "0")
        sProfileContainer.appMust1 = IWR_WIN.IO.INIRead(profilePath, "app_var", "var1_must", "0")
        sProfileContainer.appMust2 = IWR_WIN.IO.INIRead(profilePath, "app_var", "var2_must", "0")
        sProfileContainer.appMust3 = IWR_WIN.IO.INIRead(profilePath, "app_var", "var3_must", "0")
        sProfileContainer.appMust4 = IWR_WIN.IO.INIRead(profilePath, "app_var", "var4_must", "0")
        sProfileContainer.appMust5 = IWR_WIN.IO.INIRead(profilePath, "app_var", "var5_must", "0")
        ' Unlike the other application-variable flags, which default to "0", save defaults to "1",
        ' so variables are saved unless the profile turns saving off.
        sProfileContainer.appSave1 = IWR_WIN.IO.INIRead(profilePath, "app_var", "var1_save", "1")
        sProfileContainer.appSave2 = IWR_WIN.IO.INIRead(profilePath, "app_var", "var2_save", "1")
        sProfileContainer.appSave3 = IWR_WIN.IO.INIRead(profilePath, "app_var", "var3_save", "1")
        sProfileContainer.appSave4 = IWR_WIN.IO.INIRead(profilePath, "app_var", "var4_save", "1")
        sProfileContainer.appSave5 = IWR_WIN.IO.INIRead(profilePath, "app_var", "var5_save", "1")

        sProfileContainer.ImportPath = IWR_WIN.IO.INIRead(profilePath, "import_file", "path", "")
        sProfileContainer.ImportFile = IWR_WIN.IO.INIRead(profilePath, "import_file", "file", "")
        sProfileContainer.ImportFields = IWR_WIN.IO.INIRead(profilePath, "import_file", "fields", "")
        ' Import lines default to a semicolon separator when no separator key is set.
        sProfileContainer.ImportTrenner = IWR_WIN.IO.INIRead(profilePath, "import_file", "separator", ";")

        Return bRueckgabe
    End Function
    ''' <summary>
    ''' Returns the field line padded to at least 30 pipe-separated columns, with blank flag columns
    ''' set to defaults. Lines with more than 30 columns keep all of them.
    ''' </summary>
    Private Shared Function Check_Kompatible(ByVal FieldPropertyString As String) As String
        Dim itemArray As String()
        Dim myreturn As String = ""

        Dim CountItemLength As Integer = FieldPropertyString.Split("|").Length
        ' Padding appends the missing separators, e.g. "a|b|1" has 3 columns and gets 27 more "|",
        ' giving 30 columns with the new ones empty. This lets older, shorter lines be indexed up
        ' to position 29.
        If CountItemLength < 30 Then
            'Propertys auf einheitliche Länge amnpassen
            FieldPropertyString = FieldPropertyString & New String("|", 30 - CountItemLength)
        End If
        itemArray = FieldPropertyString.Split("|")
        ' Komptabilitäten für Versionen....
        If itemArray(FeldProperty.Group) = String.Empty Then itemArray(FeldProperty.Group) = "0"
        If itemArray(FeldProperty.Summarise) = String.Empty Then itemArray(FeldProperty.Summarise) = "0"
        If itemArray(FeldProperty.Enabled) = String.Empty Then itemArray(FeldProperty.Enabled) = "1"
        If itemArray(FeldProperty.Visible) = String.Empty Then itemArray(FeldProperty.Visible) = "1"
        If itemArray(FeldProperty.Check) = String.Empty Then itemArray(FeldProperty.Check) = "0"
        If itemArray(FeldProperty.CheckOkCol) = String.Empty Then itemArray(FeldProperty.CheckOkCol) = "0"
        If itemArray(FeldProperty.CheckOkMsg) = String.Empty Then itemArray(FeldProperty.CheckOkMsg) = "0"
        If itemArray(FeldProperty.CheckNotOkCol) = String.Empty Then itemArray(FeldProperty.CheckNotOkCol) = "0"
        If itemArray(FeldProperty.CheckNotOkMsg) = String.Empty Then itemArray(FeldProperty.CheckNotOkMsg) = "0"
        ' Prefixing each item with "|" and then dropping the first character rejoins the columns
        ' in the same form as the input. For example, items a, b and 1 become "a|b|1".
        For rg As Integer = 0 To itemArray.Length - 1
            myreturn &= "|" & itemArray(rg)
        Next
        Return myreturn.Substring(1)
    End Function
    ''' <summary>
    ''' Reads a condition entry of the form key=name into profilCondition as a sub-profile. Returns
    ''' True only when a name follows the first "=" and the read succeeds. A missing file propagates
    ''' the exception from read_ConfigProfile.
    ''' </summary>
    Private Shared Function load_ProfileCondition(ByVal sCondition As String, ByRef profilCondition As Profile_structure) As Boolean
        ' Ladet die Conditionstables 1-5 und übergiebt die nach 
        ' einlesen und auswerten des Feldes in Feld11-15 in die Haupttabelle
        If Not sCondition = "=" AndAlso Not sCondition = "" Then
            ' Only the text between the first and second "=" is used as the name, e.g. "x=Sub"
            ' loads "Sub", resolved as a bare name in Proj.PathProfile.
            Dim itemArray As String() = sCondition.Split("=")
            If Not itemArray(1) = "" Then
                If read_ConfigProfile(itemArray(1), False, profilCondition) Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

End Class
End Namespace
