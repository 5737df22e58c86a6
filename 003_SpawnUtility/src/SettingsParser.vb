' Reads and writes true/false flags kept as setting elements in one fixed XML file. ShowLaunchPage
' loads the file into the shared _xmlDoc field. It then calls getNodeValue, which reads that same
' field, finds the setting whose type attribute matches, and passes its value attribute through
' getAttributeValue and Boolean.TryParse. UpdateSettingsXml loads its own local document, rewrites
' one value attribute and saves the whole file. Every failure is caught and returned as False
' instead of being thrown.
Imports System.IO
Imports System.Xml
Public Class SettingsParser
    ''' <summary>
    ''' getNodeValue reads only this field, so it needs ShowLaunchPage to have loaded a document
    ''' here first; ShowLaunchPage then sets the field to Nothing.
    ''' </summary>
    Private _xmlDoc As New XmlDocument
    'This function opens ybsettings.xml and returns boolean value of the setting "spawnPowerPntMsg"
    Public Function ShowLaunchPage() As Boolean
        Dim xmlElementSettings As XmlNode = Nothing
        Dim xmlNodeList As XmlNodeList
        Dim sXmlFilePath As String = "C:\Temp\YBSettings.xml"
        Dim sExpression As String
        Dim bRetValue As Boolean = False
        xmlNodeList = Nothing

        Try
            If File.Exists(sXmlFilePath) Then
                _xmlDoc.Load(sXmlFilePath)
                If _xmlDoc Is Nothing Then Exit Try
                sExpression = "//settings"
                xmlElementSettings = _xmlDoc.DocumentElement.SelectSingleNode(sExpression)
                ' A missing setting, a missing value attribute, or text other than true/false
                ' (case is ignored) all give False, so only an explicit true shows the launch
                ' page.
                bRetValue = getNodeValue("spawnPowerPntMsg")
                _xmlDoc = Nothing
            Else
                bRetValue = False
                ' The Catch below handles this throw, so a missing file is reported as False.
                Throw New IOException("Unable to load settings xml File " & sXmlFilePath)
            End If
        Catch ex As Exception

            bRetValue = False
        Finally
            If (Not _xmlDoc Is Nothing) Then
                _xmlDoc = Nothing
            End If
        End Try
        ShowLaunchPage = bRetValue
    End Function
    'Function to update the XML file config values
    Public Function UpdateSettingsXml(ByRef prmsAttributeName As String, ByRef prmsAttributeValue As String) As Boolean
        Dim xmlDoc As XmlDocument = Nothing
        Dim sExpression As String = ""
        Dim xmlKey As XmlElement = Nothing
        Dim xmlNode As XmlNode = Nothing
        Dim status As Boolean = True
        Dim path As String = "C:\Temp\YBSettings.xml"

        Try
            ' When the file does not exist, nothing is written and status keeps its initial True.
            If File.Exists(path) Then
                xmlDoc = New XmlDocument
                xmlDoc.Load(path)
                If (Not xmlDoc Is Nothing) Then
                    xmlNode = xmlDoc.DocumentElement.SelectSingleNode("/settings/setting[@type='" + prmsAttributeName + "']")
                    If (Not xmlNode Is Nothing) Then
                        ' If the matched element has no value attribute, Attributes("value") is
                        ' Nothing, the assignment throws, and the Catch returns False; if no
                        ' element matches, the file is still saved and True is returned.
                        xmlNode.Attributes("value").Value = prmsAttributeValue
                    End If
                End If
                xmlDoc.Save(path)
                status = True
            End If
        Catch ex As Exception
            status = False
        Finally
            If (Not xmlDoc Is Nothing) Then
                xmlDoc = Nothing
            End If
        End Try
        UpdateSettingsXml = status
    End Function
    'Function to return a boolean value of the given setting
    Private Function getNodeValue(ByRef prmsAttributeName As String) As Boolean
        Dim xmlElementSettings As XmlElement = Nothing
        Dim b As Boolean
        Dim xmlNode As XmlNode
        Try
            xmlNode = _xmlDoc.DocumentElement.SelectSingleNode("//setting[@type='" + prmsAttributeName + "']")
            xmlElementSettings = xmlNode
            Boolean.TryParse(getAttributeValue(xmlElementSettings, "value"), b)
        Catch ex As Exception
            b = False
        End Try
        getNodeValue = b

    End Function
    'Function to return the attribute value of a given XML element
    Private Function getAttributeValue(ByRef prmXmlElement As XmlElement, ByRef prmsAttribName As String)
        Try
            If (Not prmXmlElement Is Nothing) Then
                If (prmXmlElement.HasAttribute(prmsAttribName)) Then
                    getAttributeValue = prmXmlElement.GetAttribute(prmsAttribName)
                    Exit Function
                End If
            End If
        Catch ex As Exception
            getAttributeValue = "NA"
        End Try
        ' This line is reached when the element is Nothing or lacks the attribute; "NA" fails
        ' Boolean.TryParse in getNodeValue, so the result is False.
        Return "NA"
    End Function
End Class
