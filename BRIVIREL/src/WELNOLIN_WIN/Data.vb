Imports System.Xml

Namespace WELNOLIN_WIN
Public Class Data
    'Refernz-Typen
    ''' <summary>Serialisierte Liste, kann per "Load"-Auswählen und per "Save"-Anlegen von Parameterwerten (xml) verwendet werden.  </summary>
    Public Class ListMember
        Dim myShortName As String
        Dim myLongName As String

        ''' <summary>
        ''' Note the order of the arguments: the long name comes first and the short name second.
        ''' </summary>
        Public Sub New(strLongName As String, strShortName As String)
            myShortName = strShortName
            myLongName = strLongName
        End Sub
        Public ReadOnly Property ShortName As String
            Get
                Return myShortName
            End Get
        End Property
        Public ReadOnly Property LongName As String
            Get
                Return myLongName
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return LongName
        End Function
    End Class

    ''' <summary>
    ''' oField must not be Nothing, because Equals is called on it.
    ''' </summary>
    Public Shared ReadOnly Property dbFieldToString(oField As Object) As String
        Get
            If oField.Equals(DBNull.Value) Then
                Return ""
            Else
                Return oField.ToString()
            End If
        End Get
    End Property

    ''' <summary>Gibt den Standardwert zurück, wenn der Wert Nothing oder DBNull ist.</summary>
    Public Shared Function NotNull(Of T)(Value As T, DefaultValue As T) As T
        If Value Is Nothing OrElse IsDBNull(Value) Then
            Return DefaultValue
        Else
            Return Value
        End If
    End Function

    ''' <summary>Schreibt Daten aus Database in qXML-Datei    
    ''' <para></para>
    ''' Findet noch kein Schreiben des XML-Kopfes statt.</summary>
    Public Class Xml
        ''' <summary>Schreibt einer XML-Datei direkt entsprechend der Eingabe    
        ''' <para></para>
        ''' fileName als Dateiname inklusive Pfadangabe     
        ''' <para></para>
        ''' dt als Datatable-Objekt mit der Inhaltsprechung. Viuele dt.DV     
        ''' <para></para>
        ''' Das Tag PDARET und RET werden fest im Programm eingebunden.</summary>
        Public Shared Sub WriteXmlFile(ByVal fileName As String, ByVal dt As DataTable)
            ' Output shape: <PDARET><RET>0</RET><ROW><Column>value</Column>…</ROW>…</PDARET>. RET
            ' is always "0". If dt is Nothing, the file holds only RET. An existing file is
            ' overwritten.
            Dim xmlSettings As XmlWriterSettings = New XmlWriterSettings()
            xmlSettings.Indent = True
            xmlSettings.IndentChars = "    "

            Using writer As XmlWriter = XmlWriter.Create(fileName, xmlSettings)
                writer.WriteStartElement("PDARET")
                writer.WriteElementString("RET", "0")
                If dt IsNot Nothing Then
                    For rowCount As Integer = 0 To dt.Rows.Count - 1
                        writer.WriteStartElement("ROW")
                        For columnCount As Integer = 0 To dt.Columns.Count - 1
                            ' Column names become element names, so they must be valid XML names.
                            ' DBNull cells are written as empty elements.
                            writer.WriteElementString(dt.Columns(columnCount).ColumnName, If(IsDBNull(dt.Rows(rowCount)(columnCount)), "", CStr(dt.Rows(rowCount)(columnCount))))
                        Next
                        writer.WriteEndElement()
                    Next
                End If
                writer.WriteEndElement()
                writer.Flush()
                writer.Close()
            End Using
        End Sub

        ''' <summary>
        ''' The constructor loads the file, so a missing or malformed file throws there. Every
        ''' SetSetting call writes the whole document back to the file.
        ''' </summary>
        Public Class Settings
            Dim _File As String
            Dim _Key As String
            Dim _Value As String
            Dim _Doc As New XmlDocument
            Sub New(StrFile As String)
                _File = StrFile
                _Doc.Load(_File)
            End Sub
            ''' <summary>Liest einen Zeichenkettenwert zu einem Key aus aus. Wird kein Wert gefunden, wird ein Standardwert verwendet."
            ''' </summary>
            Overloads Function GetSettingDefault(StrKey As String, StrDefault As String) As String
                'https://www.roboter-forum.com/showthread.php?9996-Xml-h%C3%B6ren-und-verstehen-dafl%C3%BCr-brauche-ich-doch-mehr-Einfachheit
                Dim xMain As XmlNode
                ' The key is placed between single quotes, so a key that contains an apostrophe
                ' makes the expression invalid. The path starts at the document, so the root
                ' element must be "configuration".
                xMain = _Doc.SelectSingleNode("configuration/appSettings/add[@key='" & StrKey & "']")
                If xMain Is Nothing Then Return StrDefault
                ' An empty value attribute returns "" and not the default value.
                Return ReadWithDefault(xMain.Attributes("value").Value, StrDefault)
            End Function
            ''' <summary> Sucht den Knoten, dessen Suchfeld den Suchinhalt enthält, und liest dessen Rückgabefeld aus.
            ''' Wird kein Wert gefunden, wird ein Standardwert verwendet.</summary>
            Overloads Function GetSettingDefault(SuchKey As String, SuchInhalt As String, retField As String, StrDefault As String) As String
                Dim rückgabeWert As String = StrDefault
                Dim bodyNode As XmlNode = _Doc.DocumentElement
                Dim SuchPfad As String = "//"
                Dim SuchAttribut As String = "[contains("
                ' The last part of SuchKey is the field to search in, and the parts before it form
                ' the path. Example: "Items/Item/Name", "abc" gives
                ' "//Items/Item[contains(Name,'abc')]". A SuchKey with only one part gives
                ' "/[contains(...)]", which is not valid.
                Dim SuchFeldArray() As String = SuchKey.Split("/"c)
                For i As Integer = 0 To SuchFeldArray.Length - 1
                    If i < SuchFeldArray.Length - 1 Then
                        SuchPfad = SuchPfad & "/" & SuchFeldArray(i)
                    Else
                        SuchAttribut = SuchAttribut & SuchFeldArray(i)
                    End If
                Next
                ' contains() matches any substring, and only the first matching node is used.
                Dim xExist As XmlNode = bodyNode.SelectSingleNode(SuchPfad.Substring(1) & SuchAttribut & ",'" & SuchInhalt & "')]")
                If xExist Is Nothing Then Return rückgabeWert
                ' Only the direct children of the matching node are checked. The name comparison
                ' is case-sensitive.
                For Each node As XmlNode In xExist.ChildNodes
                    If node.Name = retField Then
                        Return node.InnerText
                    End If
                Next
                Return rückgabeWert
            End Function
            ''' <summary> Liest einen Zeichenkettenwert zu einem Key aus aus. Wird kein Wert gefunden, wird ein Standardwert verwendet.
            ''' <para></para>
            ''' StrSection als "Main/Test"-Pfad zum gesuchten 
            ''' </summary>
            ''' <param name="strSection">Pfad ("path") zum Keywort</param>
            ''' <param name="StrKey">Key der den Wert enthält wie "Sammelpfad"</param>
            ''' <param name="StrDefault">falls nicht gefunden wird dieser Wert verwendet</param>
            Overloads Function GetSettingDefault(strSection As String, StrKey As String, StrDefault As String) As String
                Dim xMain As XmlNode
                ' strSection is an XPath from the document node, for example "Main/Test" plus
                ' "Sammelpfad" gives "Main/Test/Sammelpfad". The root element must be its first
                ' step.
                xMain = _Doc.SelectSingleNode(strSection & "/" & StrKey)
                If xMain Is Nothing Then Return StrDefault
                ' InnerText is never Nothing, so an empty element returns "" and not the default
                ' value.
                Return ReadWithDefault(xMain.InnerText, StrDefault)
            End Function

            ''' <summary>Fügt dem Settings-Objekt einen neuen Wert hinzu. Existiert der Key schon, wird der Wert überschrieben.
            ''' </summary>
            Sub SetSetting(StrKey As String, StrValue As String)
                Dim xMain As XmlNode
                xMain = _Doc.SelectSingleNode("configuration/appSettings/add[@key='" & StrKey & "']")
                If xMain Is Nothing Then
                    ' New keys are appended under /configuration/appSettings, so that element must
                    ' already exist.
                    Dim xAppSet As XmlNode = _Doc.SelectSingleNode("/configuration/appSettings")
                    Dim oSetting As XmlElement = _Doc.CreateElement("add")
                    Dim Key As XmlAttribute = _Doc.CreateAttribute("key")
                    Key.Value = StrKey
                    Dim oValue As XmlAttribute = _Doc.CreateAttribute("value")
                    oValue.Value = StrValue
                    oSetting.Attributes.Append(Key)
                    oSetting.Attributes.Append(oValue)
                    xAppSet.AppendChild(oSetting)

                ElseIf xMain IsNot Nothing Then
                    xMain.Attributes("value").Value = StrValue
                End If
                _Doc.Save(_File)
            End Sub
            ''' <summary>Fügt dem Settings-Objekt einen neuen Wert als Key-Zuweisung hinzu.
            ''' <para></para>
            ''' Kann verwendet werden um Objekteigenschaften zu übergebenü
            ''' <para></para>
            ''' Status: Meiner Meinung nach fehlerhaft und ungetestet (08.03.2022).</summary>
            Public Sub SetSetting(strSection As String, strKey As String, strValue As String)

                Dim oNode As XmlNode
                oNode = _Doc.SelectSingleNode(strSection & "/" & strKey)
                If oNode Is Nothing Then
                    ' Only the key element is created when it is missing. strSection must already
                    ' exist.
                    Dim xMainNode As XmlNode = _Doc.SelectSingleNode(strSection)
                    Dim xNewElement As XmlElement = _Doc.CreateElement(strKey)
                    xNewElement.InnerText = strValue
                    xMainNode.AppendChild(xNewElement)
                Else
                    oNode.InnerText = strValue
                End If
                _Doc.Save(_File)
            End Sub

            Private Function ReadWithDefault(StrValue As String, StrDefault As String) As String
                ' Only Nothing falls back to the default value. An empty string is returned as it
                ' is.
                Return IIf(StrValue Is Nothing, StrDefault, StrValue)
            End Function

        End Class

    End Class
End Class

Module HastTableExtensions

    ''' <summary> Kopiert eine Hashtable in eine andere hinein und verwendet den x.Name als Key.    
    ''' <para></para>
    ''' Meines WIssens unbenutzt.</summary>
    <System.Runtime.CompilerServices.Extension()>
    Function Copy(ByVal hTable As Hashtable) As Hashtable
        Dim hReturn As New Hashtable
        Dim oEnumerator As IDictionaryEnumerator
        oEnumerator = hTable.GetEnumerator()
        Do While oEnumerator.MoveNext()
            Dim oWs As Object = oEnumerator.Value
            hReturn.Add(oWs.Name, oWs)
        Loop
        Return hReturn
    End Function

End Module
End Namespace
