Imports System
Imports System.Text
Imports System.IO
Imports System.Xml
Imports System.Reflection


''' <summary>
''' Stores name/description pairs as attributes of opz elements under Configuration/Settings in an
''' XML file kept beside the executing assembly.
''' </summary>
Public Class ClassAppSettings


    Public Enum TipoFileSetting
        AppSettingFile
        PrivateFile
    End Enum




    Private _configFileName As String
    Private _configFileType As TipoFileSetting
    ''' <summary>
    ''' These strings are the XML element and attribute names used both to build the skeleton file
    ''' and in every XPath query.
    ''' </summary>
    Dim named As String = "name"
    Dim desc As String = "description"
    Dim element As String = "opz"
    Dim rootElement As String = "Configuration"
    Dim settingsElement As String = "Settings"

    ''' <summary>
    ''' The type must be stored before InitializeConfigFile runs, because that method chooses the
    ''' folder from it.
    ''' </summary>
    Public Sub New(ConfigFileType As TipoFileSetting, nome_file As String)

        _configFileType = ConfigFileType
        InitializeConfigFile(nome_file)

    End Sub

    Private Sub InitializeConfigFile(nome_file As String)

        Dim nomeFile As New StringBuilder()


        'Compone il nome del file, ShareDirectory o AppDirectory
        Select Case _configFileType

            Case TipoFileSetting.PrivateFile
                nomeFile.Append(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location))


            Case TipoFileSetting.AppSettingFile
                nomeFile.Append(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location))


            Case Else

        End Select


        'crea il path se non è presente
        If Not Directory.Exists(nomeFile.ToString()) Then

            Directory.CreateDirectory(nomeFile.ToString())

        End If

        'Compone il nome del file senza estensione

        nomeFile.Append("\")
        ' For example, nome_file "settings" with the assembly in C:\App gives C:\App\settings.xml;
        ' the .xml extension is always added.
        nomeFile.Append(nome_file)
        'Aggiunge la default extension xml

        nomeFile.Append(".xml")

        _configFileName = nomeFile.ToString()

        'crea il file se non esiste 
        If Not File.Exists(_configFileName) Then
            ' A new file gets only an empty Settings section with comments, so GetSetting returns
            ' "" until something is saved.
            Dim writer As New StreamWriter(File.Open(_configFileName, FileMode.Create))

            writer.WriteLine("<?xml version=""1.0"" encoding=""utf-8""?>")
            writer.WriteLine("<" & rootElement & ">")
            writer.WriteLine("  <" & settingsElement & ">")
            writer.WriteLine("    <!--This is the schema of the config-->")
            writer.WriteLine("    <!--   Example: <" & element & named & "=""nameconfig"" " & desc & "=""process""/> -->")
            writer.WriteLine("  </" & settingsElement & ">")
            writer.WriteLine("</" & rootElement & ">")
            writer.Close()
        End If

    End Sub

    ''' <summary>
    ''' Returns the description attribute of the opz element whose name matches. It returns "" when
    ''' the file or the element is missing. The name is placed inside double quotes in the XPath, so
    ''' it must not contain one.
    ''' </summary>
    Public Function GetSetting(name As String) As String
        Dim node As XmlNode
        Dim xmlDoc As New XmlDocument()

        If File.Exists(_configFileName) Then

            xmlDoc.Load(_configFileName)
            node = xmlDoc.DocumentElement.SelectSingleNode("/" & rootElement & "/" & settingsElement & "/" & element & "[@" & named & "=""" & name & """]")
            If Not node Is Nothing Then
                Return node.Attributes.GetNamedItem(desc).Value
            Else
                Return ""
            End If


        Else
            Return ""
        End If


    End Function

    ''' <summary>
    ''' XmlDocument.Load throws if the file is absent; the constructor creates it beforehand. The
    ''' whole document is rewritten on every call.
    ''' </summary>
    Public Sub SaveSetting(name As String, descr As String)

        Dim node As XmlElement
        Dim xmlDoc As New XmlDocument()

        xmlDoc.Load(_configFileName)

        node = xmlDoc.DocumentElement.SelectSingleNode("/" & rootElement & "/" & settingsElement & "/" & element & "[@" & desc & "=""" & name & """]")

        ' Always builds a new element, which then takes the place of any earlier entry with the
        ' same name.
        node = xmlDoc.CreateElement(element)

        node.SetAttribute(named, name)
        node.SetAttribute(desc, descr)


        Dim settingsNode As XmlNode = xmlDoc.DocumentElement.SelectSingleNode("/" & rootElement & "/" & settingsElement)
        If settingsNode IsNot Nothing Then

            Dim existingNode As XmlNode = xmlDoc.DocumentElement.SelectSingleNode("/" & rootElement & "/" & settingsElement & "/" & element & "[@" & named & "=""" & name & """]")

            ' Replacing instead of appending keeps one entry for each name when the file has no
            ' duplicates already.
            If existingNode Is Nothing Then

                settingsNode.AppendChild(node)

            Else

                settingsNode.ReplaceChild(node, existingNode)

            End If

        Else
            ' Recreates a missing Settings section under the root before adding the entry; if the
            ' root element is missing, the save of the entry is abandoned with a message.
            If settingsNode Is Nothing Then

                Try
                    settingsNode = xmlDoc.DocumentElement.SelectSingleNode("/" & rootElement)
                    settingsNode.AppendChild(xmlDoc.CreateElement(settingsElement))
                    settingsNode = xmlDoc.DocumentElement.SelectSingleNode("/" & rootElement & "/" & settingsElement)

                    settingsNode.AppendChild(node)


                Catch ex As Exception
                    Beep()
                    MsgBox("It isn't possibile to save the config." & vbCrLf & ex.Message, MsgBoxStyle.Information, "Metodo " & System.Reflection.MethodBase.GetCurrentMethod().Name)


                End Try
            End If
        End If

        xmlDoc.Save(_configFileName)
    End Sub


End Class
