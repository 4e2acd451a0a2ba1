Imports System
Imports System.Text
Imports System.IO
Imports System.Xml
Imports System.Reflection


Public Class ClassAppSettings


    Public Enum TipoFileSetting
        AppSettingFile
        PrivateFile
    End Enum




    Private _configFileName As String
    Private _configFileType As TipoFileSetting
    Dim named As String = "name"
    Dim desc As String = "description"
    Dim element As String = "opz"
    Dim imp1 As String = "Configuration"
    Dim imp2 As String = "Settings"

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
        nomeFile.Append(nome_file)
        'Aggiunge la default extension xml

        nomeFile.Append(".xml")

        _configFileName = nomeFile.ToString()

        'crea il file se non esiste 
        If Not File.Exists(_configFileName) Then
            Dim stream001 As New StreamWriter(File.Open(_configFileName, FileMode.Create))

            stream001.WriteLine("<?xml version=""1.0"" encoding=""utf-8""?>")
            stream001.WriteLine("<" & imp1 & ">")
            stream001.WriteLine("  <" & imp2 & ">")
            stream001.WriteLine("    <!--This is the schema of the config-->")
            stream001.WriteLine("    <!--   Example: <" & element & "" & named & "=""nameconfig"" " & desc & "=""process""/> -->")
            stream001.WriteLine("  </" & imp2 & ">")
            stream001.WriteLine("</" & imp1 & ">")
            stream001.Close()
        End If

    End Sub

    Public Function GetSetting(name As String) As String
        Dim node As XmlNode
        Dim xmlDoc As New XmlDocument()

        If File.Exists(_configFileName) Then

            xmlDoc.Load(_configFileName)
            node = xmlDoc.DocumentElement.SelectSingleNode("/" & imp1 & "/" & imp2 & "/" & element & "[@" & named & "=""" & name & """]")
            If Not node Is Nothing Then
                Return node.Attributes.GetNamedItem("" & desc & "").Value
            Else
                Return ""
            End If


        Else
            Return ""
        End If


    End Function

    Public Sub SaveSetting(name As String, descr As String)

        Dim node As XmlElement
        Dim xmlDoc As New XmlDocument()

        xmlDoc.Load(_configFileName)

        node = xmlDoc.DocumentElement.SelectSingleNode("/" & imp1 & "/" & imp2 & "/" & element & "[@" & desc & "=""" & name & """]")

        node = xmlDoc.CreateElement(element)

        node.SetAttribute(named, name)
        node.SetAttribute(desc, descr)


        Dim imp3 As XmlNode = xmlDoc.DocumentElement.SelectSingleNode("/" & imp1 & "/" & imp2)
        If imp3 IsNot Nothing Then

            Dim NewImp3 As XmlNode = xmlDoc.DocumentElement.SelectSingleNode("/" & imp1 & "/" & imp2 & "/" & element & "[@" & named & "=""" & name & """]")

            If NewImp3 Is Nothing Then

                imp3.AppendChild(node)

            Else

                imp3.ReplaceChild(node, NewImp3)

            End If

        Else
            If imp3 Is Nothing Then

                Try
                    imp3 = xmlDoc.DocumentElement.SelectSingleNode("/" & imp1 & "")
                    imp3.AppendChild(xmlDoc.CreateElement(imp2))
                    imp3 = xmlDoc.DocumentElement.SelectSingleNode("/" & imp1 & "/" & imp2)

                    imp3.AppendChild(node)


                Catch ex As Exception
                    Beep()
                    MsgBox("It isn't possibile to save the config." & vbCrLf & ex.Message, MsgBoxStyle.Information, "Metodo " & System.Reflection.MethodBase.GetCurrentMethod().Name)


                End Try
            End If
        End If

        xmlDoc.Save(_configFileName)
    End Sub


End Class
