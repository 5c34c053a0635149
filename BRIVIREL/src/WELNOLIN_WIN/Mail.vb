Imports System.Net.Mail
Namespace WELNOLIN_WIN
''' <summary>
''' All settings are Shared, so every caller in the process sees and changes the same values.
''' </summary>
Public Class Mail
    ''' <summary>Der Text welcher in die Betreffszeile kommen soll. </summary>
    Public Shared Property Betreff As String
    ''' <summary>Der Text für den Absender. Name + Mail-Adresse. Alternativ nur Mailadresse</summary>
    Public Shared Property Absender As String
    ''' <summary>Das Passwort eines email-Benutzers von dem aus der Mail-Server angesteuert wird</summary>
    Public Shared Property AbsenderPasswort As String
    ''' <summary>Empfangsserver (Post-Eingang)</summary>
    Public Shared Property AbsenderHost As String
    ''' <summary>Der User, der dem Programm zu Verfügung gestellt ist</summary>
    Public Shared Property Username As String
    ''' <summary>Der Empfänger der Mail als Name-Adresse.</summary>
    Public Shared Property Empfänger As String
    ''' <summary>Der anzuzeigende Text</summary>
    Public Shared Property Text As String

    ''' <summary> Sendet eine Text-Mail mit Anhang. Kann auch ohne Anhang versendet werden. Ein leerer String hat die Bedeutung "ohne Anhang"   
    ''' <para></para>
    ''' Rückgabe eines Leerstrings ist eine erfolgreiche Versendung. Ansonsten die Fehlermeldung.   
    ''' <para></para>
    ''' Der Hostserver, der Absender-Account und das Passwort sind zur Verfügung stehende Mitarbeiter-Konten (zur Nutzung durch die Software)</summary>
    ''' <param name="_fromMail">Sender-Account</param>
    ''' <param name="_user">Benutzernamen für email-Netzwerk-Zugriff</param>
    ''' <param name="_password">Passwort für den email-Netzwerk-Zugriff</param>
    ''' <param name="_host">Adresse des Hostservers (zur Versendung der Mail-Nachricht)</param>
    ''' <param name="_toMail">Empfänger der Mail-Nachricht</param>
    ''' <param name="_Subject">Betreffstext der Mail-Nachricht (subject)</param>
    ''' <param name="_body">Mail-Text bzw. Nachricht</param>
    ''' <param name="_attachment">Dateianhänge als kommaseparierte Dateipfade</param>
    Public Shared Function SendMail(_fromMail As String, _user As String, _password As String, _host As String,
                                    _toMail As String, _Subject As String, _body As String, _attachment As String) As String
        ' These values stay set after the call, so later calls to Send reuse them.
        Username = _user
        AbsenderPasswort = _password
        AbsenderHost = _host
        Absender = _fromMail
        Empfänger = _toMail
        Betreff = _Subject
        Text = _body
        Return Send(_attachment)
    End Function
    ''' <summary> Sendet eine Text-Mail mit Anhang. Kann auch ohne Anhang versendet werden. Ein leerer String hat die Bedeutung "ohne Anhang"   
    ''' <para></para>
    ''' Rückgabe eines Leerstrings ist eine erfolgreiche Versendung. Ansonsten die Fehlermeldung</summary>
    ''' <param name="Attachment">Der Pfad auf einen Attchment ("Pfad/Datei.Endung")</param>
    Public Shared Function Send(Attachment As String) As String
        ' VB string comparison treats Nothing as equal to an empty string. An unset user therefore
        ' also switches to the account in the appSettings MailUserName, MailUserPassword and
        ' MailServer of the program's .config, and this replaces any password and host that were
        ' set.
        If Username = String.Empty Then
            Username = Configuration.ConfigurationManager.AppSettings("MailUserName")
            AbsenderPasswort = Configuration.ConfigurationManager.AppSettings("MailUserPassword")
            AbsenderHost = Configuration.ConfigurationManager.AppSettings("MailServer")
        End If
        Dim objMsg As New MailMessage

        ' Anmeldung beim Server '----------------------
        Dim objAnmeldung As New System.Net.NetworkCredential
        objAnmeldung.UserName = Username
        objAnmeldung.Password = AbsenderPasswort

        objMsg.IsBodyHtml = False

        Dim objClient As New System.Net.Mail.SmtpClient
        ' Folgende Einstellungen bei mir muss die Einstellung für SSL 
        ' unter ADComputer auf Fallch stehen.

        objClient.Host = AbsenderHost
        ' The port is always 25, whatever host is set.
        objClient.Port = 25
        objClient.UseDefaultCredentials = False
        objClient.Credentials = objAnmeldung

        Try
            ' Both address lines throw on a malformed or empty address. The catch turns this into
            ' the returned message. Absender may have the form "Name <address>".
            objMsg.From = New MailAddress(Absender)
            ' The To collection also accepts several addresses separated by commas.
            objMsg.To.Add(Empfänger) 'aktuellen Standardmailserver 
            'Nachricht konfigurieren
            objMsg.Subject = Betreff
            objMsg.Body = Text

            'wenn vorhanden, anhägen
            If Not Attachment = String.Empty Then
                For Each strPfad As String In Attachment.Split(","c)
                    Dim objAttachment As New Attachment(strPfad.Trim())
                    objMsg.Attachments.Add(objAttachment)
                Next
            End If

            'nachricht versenden
            objClient.Send(objMsg)
            Return ""
        Catch ex As Exception

            ' An empty return means the mail was sent. Any other text is the exception message.
            Return ex.Message

        Finally
            ' Disposing the message also releases the attachment's file handle.
            objMsg.Dispose()
            objClient.Dispose()
        End Try

    End Function

End Class
End Namespace
