' Holds the program's global state in a module and defines the value types behind it. idc carries
' run-time values such as the upload start time, the five app variables and the current scan
' table. Proj carries application paths and environment names, and profile plus five condition
' profiles carry the settings of an output profile. HelpFunc reads these globals directly when it
' expands placeholders, formats fields and checks fields, so they must be filled before those
' helpers run. All three types are Structures, so assigning one to another variable copies its
' fields, while arrays and tables inside it still point to the same objects.
Imports cDS_Datei.XMLData
Imports System.Data
Imports BRIVIREL
Imports System.Security.AccessControl
Imports System.Net.Mail

Module Declariations
    ''' <summary>
    ''' ReplaceVariable inserts UploadStartTime and appVar1 to appVar5 unchanged for
    ''' [system.uploadstarttime] and [app.variable1] to [app.variable5].
    ''' </summary>
    Public idc As IDC_structure

    ''' <summary>
    ''' PathProg, PathApp and the env fields fill the matching [system.*] placeholders, and
    ''' PathMyDoc and PathApp also locate user.ini and global.ini for the counters.
    ''' </summary>
    Public Proj As Project_structure

    ''' <summary>
    ''' CheckField and GetValueFormated read only profile; the condition profiles share the same
    ''' layout.
    ''' </summary>
    Public profile, profile_Condition1, profile_Condition2, profile_Condition3, profile_Condition4, profile_Condition5 As Profile_structure

    Public hasFileError As Boolean

End Module

'< Strukturen >

'IDC
Public Structure IDC_structure
    Public UploadStartTime As String
    Public LastPath As String
    Public LastFile As String

    Public appVar1 As String
    Public appVar2 As String
    Public appVar3 As String
    Public appVar4 As String
    Public appVar5 As String

    Public act_dtScans As Data.DataTable
    Public act_arrScanRows As String(,)
End Structure

'Projekt
Public Structure Project_structure
    Public App As String
    Public Debug As Boolean

    Public Logging As Boolean

    Public DbUser As String
    Public DebugPoint As String
    Public DebugMethod As String

    Public PathProfile As String
    Public Profile As String

    Public PathProg As String
    Public PathApp As String
    Public PathMyDoc As String
    Public PathPublicDoc As String

    Public envMachineName As String
    Public envUserName As String
    Public envUserDomainName As String

End Structure

Public Structure Profile_structure
    Public sProfileName As String

    Public FieldCount As Integer
    Public bGroup As Boolean
    Public bConditions As Boolean
    Public bCheck As Boolean
    ''' <summary>
    ''' Holds one entry per field column, and each entry is a '|'-separated list whose positions are
    ''' the FeldProperty values; GetFieldProperty indexes this array by column number and then by
    ''' property position.
    ''' </summary>
    Public FieldPropertyString As String()

    Public iOrderColumn As Integer

    Public ImportPath As String
    Public ImportFile As String
    Public ImportTrenner As String
    Public ImportFields As String

    Public FileEnabled As Boolean
    Public FilePath As String
    Public FileName As String
    Public FileMode As Boolean

    Public FileFormat_T As Boolean
    Public FileFormat_T_Char As String
    Public FileFormat_V As Boolean
    Public FileFormat_V_top As String
    Public FileFormat_V_body As String
    Public FileFormat_V_bottom As String

    Public FileExEnabled As Boolean
    Public FileExProg As String
    Public FileExParam As String

    Public PrintEnabled As Boolean
    Public PrintLayout As String
    Public PrintType As Integer
    Public PrintPrinter As String
    Public PrintCount As Integer
    Public PrintOrder As String

    Public ExcelEnabled As Boolean
    Public ExcelPath As String
    Public ExcelFile As String
    Public ExcelMode As Boolean

    Public MailEnabled As Boolean
    Public MailSMTP As String
    Public MailUser As String
    Public MailPassword As String
    Public MailSSL As Boolean
    Public MailTo As String
    Public MailSender As String
    Public MailSubject As String
    Public MailBody As String
    Public MailSendAsAttachment As Boolean
    Public MailSendAsText As Boolean

    Public FtpEnabled As Boolean
    Public FtpPassword As String
    Public FtpPathServer As String
    Public FtpPort As String
    Public FtpServer As String
    Public FtpUser As String
    Public FtpAscii As Boolean
    Public FtpPassiv As Boolean
    Public FtpSSL As Boolean

    Public dbEnabled As Boolean
    Public dbType As String
    Public dbServer As String
    Public dbPort As String
    Public dbFile As String
    Public dbServerMode As Boolean
    Public dbStoredProcSingleMode As Boolean
    Public dbAuth As String
    Public dbUser As String
    Public dbPassword As String
    Public dbName As String
    Public dbStoredProc As String
    Public dbCatalog As String

    Public lkEnabled As Boolean
    Public lkType As String
    Public lkServer As String
    Public lkPort As String
    Public lkFile As String
    Public lkServerMode As Boolean
    Public lkAuth As String
    Public lkUser As String
    Public lkPassword As String
    Public lkName As String
    Public lkCatalog As String
    Public lkKey As String
    Public lkValue As String
    Public lkViewFields As String

    Public appVar1_Desc As String
    Public appVar2_Desc As String
    Public appVar3_Desc As String
    Public appVar4_Desc As String
    Public appVar5_Desc As String

    Public appVar1_Value As String
    Public appVar2_Value As String
    Public appVar3_Value As String
    Public appVar4_Value As String
    Public appVar5_Value As String

    Public appVisible1 As Boolean
    Public appVisible2 As Boolean
    Public appVisible3 As Boolean
    Public appVisible4 As Boolean
    Public appVisible5 As Boolean

    Public appUpdate1 As Boolean
    Public appUpdate2 As Boolean
    Public appUpdate3 As Boolean
    Public appUpdate4 As Boolean
    Public appUpdate5 As Boolean

    Public appMust1 As Boolean
    Public appMust2 As Boolean
    Public appMust3 As Boolean
    Public appMust4 As Boolean
    Public appMust5 As Boolean

    Public appSave1 As Boolean
    Public appSave2 As Boolean
    Public appSave3 As Boolean
    Public appSave4 As Boolean
    Public appSave5 As Boolean
End Structure
