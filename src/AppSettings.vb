Imports System.IO
Imports System.Xml
Imports System.Text

''' <summary>
''' Stores string settings as add elements with key and value attributes under
''' /configuration/appSettings, in a file that is either per user or shared by all users.
''' </summary>
Public Class AppSettings

    'Acest enumerator va dicata tipul fisierului de config care va fi folosit
    Public Enum Config
        SharedFile = 0 'Usually C:\Documents and Settings\All Users\Application Data
        PrivateFile = 1 'Usually C:\Documents and Settings\<user_name>\Application Data
    End Enum

    Private _configFileName As String
    Private ReadOnly _configFileType As Config

    Sub New(ByVal ConfigFileType As Config)
        'Obtinem o instanta atunci cand cream o instanta a clasei
        'AppSettings, aceasta poate diferi de la utilizator la utilizator
        _configFileType = ConfigFileType
        ' The constructor makes sure the folder and the file exist, so GetSetting and SaveSetting
        ' can load the file from then on.
        InitializeConfigFile()
    End Sub

    Private Sub InitializeConfigFile()
        Dim sb As New StringBuilder
        ' Only the two Config members add a base folder. Any other value leaves the path without a
        ' base folder.
        Select Case _configFileType
            Case Config.PrivateFile
                sb.Append(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData))
            Case Config.SharedFile
                sb.Append(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData))
        End Select

        'Aceasta va crea directorul pentru aplicatie
        sb.Append("\melleLia\")
        ' The folder is the base folder, then a fixed subfolder, then ProductName. The file inside
        ' it is named ProductName.config.
        sb.Append(Application.ProductName)

        'Va verifica daca directorul aplicatiei exista, daca nu va fi creat
        If (Not Directory.Exists(sb.ToString())) Then
            ' CreateDirectory also creates any missing parent folders.
            Directory.CreateDirectory(sb.ToString())
        End If

        'Configuram numele fisierului de config
        sb.Append("\")
        sb.Append(Application.ProductName)
        sb.Append(".config")
        _configFileName = sb.ToString()

        'Cream fisierul de configurare
        If (Not File.Exists(_configFileName)) Then
            ' This runs only when the file is missing, so existing settings are never overwritten.
            Dim Sw As New StreamWriter(File.Open(_configFileName, FileMode.Create))

            Sw.WriteLine("<?xml version=""1.0"" encoding=""utf-8""?>")
            Sw.WriteLine("<configuration>")
            Sw.WriteLine("  <appSettings>")
            Sw.WriteLine("    <!--   Setările aplicatiei sunt introduse aici.-->")
            Sw.WriteLine("    <!--   Exemplu: <add key=""denumire_setare"" value=""valoare_setare""/> -->")
            Sw.WriteLine("  </appSettings>")
            Sw.WriteLine("</configuration>")
            Sw.Close()
        End If
    End Sub

    ''' <summary>
    ''' Citeste valoarea setarei specificate
    ''' </summary>
    ''' <param name="key">Specifica setarea a citi.</param>
    ''' <returns>Valoarea setarii salvate</returns>
    ''' <exception cref="System">Daca metoda esueaza throws.</exception>
    Public Function GetSetting(ByVal key As String) As String
        'Load the XML
        Dim xDoc As New XmlDocument
        ' The file is reread on every call, so changes saved by other instances are picked up.
        xDoc.Load(_configFileName)

        'Fa cere xpath
        Dim xNode As XmlNode
        ' The key is placed inside a double-quoted XPath literal, so a key must not contain a
        ' double quote.
        xNode = xDoc.DocumentElement.SelectSingleNode("/configuration/appSettings/add[@key=""" & key & """]")
        If Not xNode Is Nothing Then
            Return xNode.Attributes.GetNamedItem("value").Value
        Else
            ' Nothing means the key is absent. A stored empty value comes back as an empty string.
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Salveaza setarea specificata
    ''' </summary>
    ''' <param name="key">Numele setarii de salvat.</param>
    ''' <param name="value">Valoarea setarii.</param>
    ''' <exception cref="System">Daca metoda esueaza throws.</exception>
    Public Sub SaveSetting(ByVal key As String, ByVal value As String)
        'Load the XML
        Dim xDoc As New XmlDocument
        Dim xNode As XmlElement
        xDoc.Load(_configFileName)

        'Cauta xpath
        xNode = CType(xDoc.DocumentElement.SelectSingleNode("/configuration/appSettings/add[@key=""" & key & """]"), XmlElement)
        If Not xNode Is Nothing Then
            ' If the key appears more than once, only the first matching element is updated.
            xNode.Attributes.GetNamedItem("value").Value = value
        Else
            'Prinde elementul radacina
            xNode = xDoc.CreateElement("add")
            xNode.SetAttribute("key", key)
            xNode.SetAttribute("value", value)

            'Cauta elementul de appSetting
            Dim appNode As XmlNode
            appNode = xDoc.DocumentElement.SelectSingleNode("/configuration/appSettings")
            If Not appNode Is Nothing Then
                appNode.AppendChild(xNode)
            Else
                ' This branch runs only when the appSettings element is missing; it recreates that
                ' element under the root.
                Try
                    'Try to create the append node and add the item
                    appNode = xDoc.DocumentElement.SelectSingleNode("/configuration")
                    appNode.AppendChild(xDoc.CreateElement("appSettings"))
                    appNode = xDoc.DocumentElement.SelectSingleNode("/configuration/appSettings")
                    appNode.AppendChild(xNode)
                Catch ex As Exception
                    Throw New Exception("Could not set value", ex)
                End Try
            End If
        End If 'save the file
        ' The whole document is rewritten on every call.
        xDoc.Save(_configFileName)
    End Sub
End Class
