Option Explicit On

Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Text
Imports System.IO
Imports System.Reflection
Imports System.Resources
Imports System.Xml
Imports GardaTia.Resources

Public Class RPathManager

#Region "Member Variables"

    Const CLASSNAME As String = "RPathManager"
    Const BELRIVOCOREPACKVERSION As String = "5.0.2905.2008"
    Const BELRIVOMINIPACKVERSION As String = "5.0.2905.2008"

    Private gsAlluserpath As String
    Private gsBelrivoAllUsersPath As String
    Private gAryLstModifiableFiles As System.Collections.ArrayList
    Private gsBelrivoInstallationDir As String
    Private gsSystem32Path As String

    Public Shared gsApplicationStartupPath As String

    Public pyramidPath As String = GetBelrivoPath() + "\Pyramid.000"
    Private Enc As New Encrypt

    'Store the Resources into the static variable.
    Private Shared _ResourceManagerObject As New Resources.ResourceManager("PackRegistryManager.Resource", Reflection.Assembly.GetExecutingAssembly)
    Public Shared BrilanixResourceManagerObject As ResourceManager = ResourceHandler.GetResourceHandler
#End Region

#Region "Methods"

    Public Sub New()

        gsApplicationStartupPath = Application.StartupPath & "\temp\"

        gsAlluserpath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
        gsSystem32Path = Environment.GetFolderPath(Environment.SpecialFolder.System)
        gsBelrivoAllUsersPath = gsAlluserpath & "\" & ResourceHandler.ApplicationName
        Try
            gsBelrivoInstallationDir = GetBelrivoPath() + "\"

            'to access the files which has the attribute 'ReadOnly' or 'Write access denied' 
            gAryLstModifiableFiles = New ArrayList
            gAryLstModifiableFiles.Add(gsBelrivoInstallationDir & "License_ViewLog.txt")
            gAryLstModifiableFiles.Add(gsBelrivoInstallationDir & "AddOns.xml")

        Catch ex As Exception

        End Try

    End Sub

    Public Shared Function GetBelrivoPath() As String

        Dim lsBelrivoPath As String = ""
        Try
            Dim lsBelrivoRegKey As String = GetString("BELRIVO_REG_KEY") & "\" & ResourceHandler.ApplicationName

            Dim lRegistryKey As Microsoft.Win32.RegistryKey
            lRegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(lsBelrivoRegKey, False)

            'Check Belrivo properly installed or not
            If lRegistryKey Is Nothing Then Return False

            lsBelrivoPath = CStr(lRegistryKey.GetValue("ApplicationPath"))
            lRegistryKey.Close()
            Return lsBelrivoPath
        Catch objException As Exception
            Register.LogException("RPathManager.GetBelrivoPath, " & objException.Source, objException.Message, False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Encapsulated method to fetch the packPath against the given pack id
    ''' </summary>
    ''' <param name="packName">Pack Name</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Shared Function GetPackInstalledPath(ByVal packName As String) As String

        Dim lsPackPath As String = ""
        Try
            Dim lsPackRegKey As String = GetString("BELRIVO_REG_KEY") & "\" & packName

            Dim lRegistryKey As Microsoft.Win32.RegistryKey
            lRegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(lsPackRegKey, False)

            'Check Belrivo properly installed or not
            If lRegistryKey Is Nothing Then Return False

            lsPackPath = Path.Combine(CStr(lRegistryKey.GetValue("ApplicationPath")), packName)
            lRegistryKey.Close()
            Return lsPackPath
        Catch objException As Exception
            Register.LogException("RPathManager.GetPackInstalledPath, " & objException.Source, objException.Message, False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Encapsulated method to fetch the MetaData File Path from Registry
    ''' </summary>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Shared Function GetPackMetaDataFilePath() As String
        Dim lsPackMetaDataFilePath As String = ""
        Try
            Dim lsBelrivoRegKey As String = GetString("BELRIVO_REG_KEY") & "\" & ResourceHandler.ApplicationName

            Dim lRegistryKey As Microsoft.Win32.RegistryKey
            lRegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(lsBelrivoRegKey, False)

            'Check Belrivo properly installed or not
            If lRegistryKey Is Nothing Then Return False

            lsPackMetaDataFilePath = CStr(lRegistryKey.GetValue("IMPackMetaDataPath"))
            lRegistryKey.Close()
            Return lsPackMetaDataFilePath
        Catch objException As Exception
            Register.LogException("RPathManager.GetPackMetaDataFilePath, " & objException.Source, objException.Message, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Get the resource string of a particular id. This function is used for preventing the yawnbuster textes.
    ''' </summary>
    ''' <param name="pId">Resource Id.</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Shared Function GetString(ByRef pId As String) As String

        Try
            'Reterieve the string from the Resource file using the Resource Id.
            Dim lsResourceValueCMS As String = _ResourceManagerObject.GetString(pId)

            Return lsResourceValueCMS ' Return Resource Text                      
        Catch objException As Exception
            Register.LogException("RPathManager.GetString, " & objException.Source, objException.Message, False)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Get the resource string of a particular id. This function is used for preventing the Brilanix textes.
    ''' </summary>
    ''' <param name="pId">Resource Id.</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Shared Function GetStringForBrilanix(ByRef pId As String) As String

        Try
            'Reterieve the string from the Resource file using the Resource Id.
            Dim lsResourceValue As String = ResourceHandler.GetString(pId)

            Return lsResourceValue ' Return Resource Text                      
        Catch objException As Exception
            Register.LogException("RPathManager.GetStringForBrilanix, " & objException.Source, objException.Message, False)
            Return ""
        End Try

    End Function
    ''' <summary>
    ''' IN the belrivo all users folde, add write permission for all users
    ''' </summary>
    ''' <returns>bool</returns>
    ''' <remarks></remarks>
    Private Function SetFilePermission() As Boolean
        Try
            AssignPermission(gsBelrivoAllUsersPath)
            Dim lsBelrivoAppPath As String = Application.StartupPath
            AssignPermission(lsBelrivoAppPath)
            Dim lsBelrivoPath As String = lsBelrivoAppPath + "\" + ResourceHandler.ApplicationName

            AssignPermission(lsBelrivoPath)
            AssignPermission(lsBelrivoPath + "\Activities")
            AssignPermission(lsBelrivoAppPath + "\Help")

            If Directory.Exists("C:\Temp") = False Then
                Directory.CreateDirectory("C:\Temp")
            End If
            AssignPermission("C:\Temp")
            Dim lsModifyingFiles As String
            Try
                For Each lsModifyingFiles In gAryLstModifiableFiles
                    Try
                        AssignPermission(lsModifyingFiles)
                    Catch ex As Exception
                    End Try

                Next

            Catch ex As Exception
            End Try

            Return True
        Catch objException As Exception
            Register.LogException("RPathManager.SetFilePermission, " & objException.Source, objException.Message, False)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Create Belrivo root folder in All User folder
    ''' </summary>
    ''' <returns>bool</returns>
    ''' <remarks></remarks>
    Private Function CreateBelrivoFolder() As Boolean


        Try

            Dim lblnIsFileExists As Boolean
            If Directory.Exists(gsBelrivoAllUsersPath) Then
                'Check Belrivo root folder is exists
                lblnIsFileExists = File.Exists(gsBelrivoAllUsersPath & "\AssemblyInfo.xml")
                If lblnIsFileExists Then 'Check File is Exits
                    File.Delete(gsBelrivoAllUsersPath & "\AssemblyInfo.xml")
                    File.Copy(gsApplicationStartupPath & "AssemblyInfo.xml", gsBelrivoAllUsersPath & "\AssemblyInfo.xml")
                Else
                    File.Copy(gsApplicationStartupPath & "AssemblyInfo.xml", gsBelrivoAllUsersPath & "\AssemblyInfo.xml")
                End If
                lblnIsFileExists = File.Exists(gsBelrivoAllUsersPath & "\smartFlash.swf")
                If lblnIsFileExists Then 'Check File is Exits
                    File.Delete(gsBelrivoAllUsersPath & "\smartFlash.swf")
                    File.Copy(gsApplicationStartupPath & "smartFlash.swf", gsBelrivoAllUsersPath & "\smartFlash.swf")
                Else
                    File.Copy(gsApplicationStartupPath & "smartFlash.swf", gsBelrivoAllUsersPath & "\smartFlash.swf")
                End If
            Else

                Directory.CreateDirectory(gsBelrivoAllUsersPath) 'Create Belrivo root folder if it is not exits
                lblnIsFileExists = File.Exists(gsBelrivoAllUsersPath & "\AssemblyInfo.xml")
                If lblnIsFileExists Then 'Check File is Exits
                    File.Delete(gsBelrivoAllUsersPath & "\AssemblyInfo.xml")
                    File.Copy(gsApplicationStartupPath & "AssemblyInfo.xml", gsBelrivoAllUsersPath & "\AssemblyInfo.xml")
                Else
                    File.Copy(gsApplicationStartupPath & "AssemblyInfo.xml", gsBelrivoAllUsersPath & "\AssemblyInfo.xml")
                End If

                lblnIsFileExists = File.Exists(gsBelrivoAllUsersPath & "\smartFlash.swf")
                If lblnIsFileExists Then 'Check File is Exits
                    File.Delete(gsBelrivoAllUsersPath & "\smartFlash.swf")
                    File.Copy(gsApplicationStartupPath & "smartFlash.swf", gsBelrivoAllUsersPath & "\smartFlash.swf")
                Else
                    File.Copy(gsApplicationStartupPath & "smartFlash.swf", gsBelrivoAllUsersPath & "\smartFlash.swf")
                End If
            End If
            'Yawnbuster changes for enabling LO name and type in YawnBuster
            FillAssemblyInfoXMLFile()
            Return True
        Catch objException As Exception
            Register.LogException("RPathManager.CreateBelrivoFolder, " & objException.Source, objException.Message, False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Create Raptvity Interctivity Folder inside the All User folder and copy the Interctivity file from temp folder to that folder.
    ''' </summary>
    ''' <returns>bool</returns>
    ''' <remarks></remarks>
    Private Function CreateBelrivoInteractivityFolder() As Boolean

        Try
            If Directory.Exists(gsBelrivoAllUsersPath & "\Interactivities") Then
                'Check Belrivo Coreinteractivity file is exists
                If Not File.Exists(gsBelrivoAllUsersPath & "\Interactivities\" & ResourceHandler.GetString("Software_EABFileName")) Then
                    File.Copy(gsApplicationStartupPath & ResourceHandler.GetString("Software_EABFileName"), gsBelrivoAllUsersPath & "\Interactivities\" & ResourceHandler.GetString("Software_EABFileName"))
                End If

                'Check Trail Interactivity file is exists
                If Not File.Exists(gsBelrivoAllUsersPath & "\Interactivities\" & ResourceHandler.GetString("Software_TrialFileName")) Then
                    File.Copy(gsApplicationStartupPath & ResourceHandler.GetString("Software_TrialFileName"), gsBelrivoAllUsersPath & "\Interactivities\" & ResourceHandler.GetString("Software_TrialFileName"))
                End If
            Else
                Directory.CreateDirectory(gsBelrivoAllUsersPath & "\Interactivities")
                If Not File.Exists(gsBelrivoAllUsersPath & "\Interactivities\" & ResourceHandler.GetString("Software_EABFileName")) Then
                    File.Copy(gsApplicationStartupPath & ResourceHandler.GetString("Software_EABFileName"), gsBelrivoAllUsersPath & "\Interactivities\" & ResourceHandler.GetString("Software_EABFileName"))
                End If
                If Not File.Exists(gsBelrivoAllUsersPath & "\Interactivities\" & ResourceHandler.GetString("Software_TrialFileName")) Then
                    File.Copy(gsApplicationStartupPath & ResourceHandler.GetString("Software_TrialFileName"), gsBelrivoAllUsersPath & "\Interactivities\" & ResourceHandler.GetString("Software_TrialFileName"))
                End If
            End If


            Return True
        Catch objException As Exception
            Register.LogException("RPathManager.CreateBelrivoInteractivityFolder, " & objException.Source, objException.Message, False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Step kept for the data folder; no folder is created here.
    ''' </summary>
    ''' <returns>bool</returns>
    ''' <remarks></remarks>
    Private Function CreateBelrivoDataFolder() As Boolean

        Try
            Return True
        Catch objException As Exception
            Register.LogException("RPathManager.CreateBelrivoDataFolder, " & objException.Source, objException.Message, False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Create the IDX folder inside the All user folder and copy the files to that folder from the temp folder.
    ''' </summary>
    ''' <returns>bool</returns>
    ''' <remarks></remarks>
    Private Function CreateBelrivoIDXFolder() As Boolean

        Try
            If Directory.Exists(gsBelrivoAllUsersPath & "\Interactivities\IDX") Then
                'Check regular dll file is exists
                Dim lblnIsFileExists As Boolean = File.Exists(gsBelrivoAllUsersPath & "\Interactivities\IDX\RegularDLL.dll")
                If lblnIsFileExists Then
                    File.Delete(gsBelrivoAllUsersPath & "\Interactivities\IDX\RegularDLL.dll")
                    File.Copy(gsApplicationStartupPath & "RegularDLL.dll", gsBelrivoAllUsersPath & "\Interactivities\IDX\RegularDLL.dll")
                Else
                    File.Copy(gsApplicationStartupPath & "RegularDLL.dll", gsBelrivoAllUsersPath & "\Interactivities\IDX\RegularDLL.dll")
                End If


                'Check trail dll file is exists
                If Not File.Exists(gsBelrivoAllUsersPath & "\Interactivities\IDX\TrialDLL.dll") Then
                    File.Copy(gsApplicationStartupPath & "TrialDLL.dll", gsBelrivoAllUsersPath & "\Interactivities\IDX\TrialDLL.dll")
                End If

                'Check readfromnode dll file is exists
                If Not File.Exists(gsBelrivoAllUsersPath & "\Interactivities\IDX\RFN.dll") Then
                    File.Copy(gsApplicationStartupPath & "RFN.dll", gsBelrivoAllUsersPath & "\Interactivities\IDX\RFN.dll")
                End If

            Else
                Directory.CreateDirectory(gsBelrivoAllUsersPath & "\Interactivities\IDX")
                Dim lblnIsFileExists As Boolean = File.Exists(gsBelrivoAllUsersPath & "\Interactivities\IDX\RegularDLL.dll")
                If lblnIsFileExists Then
                    File.Delete(gsBelrivoAllUsersPath & "\Interactivities\IDX\RegularDLL.dll")
                    File.Copy(gsApplicationStartupPath & "RegularDLL.dll", gsBelrivoAllUsersPath & "\Interactivities\IDX\RegularDLL.dll")
                Else
                    File.Copy(gsApplicationStartupPath & "RegularDLL.dll", gsBelrivoAllUsersPath & "\Interactivities\IDX\RegularDLL.dll")
                End If
                If Not File.Exists(gsBelrivoAllUsersPath & "\Interactivities\IDX\TrialDLL.dll") Then
                    File.Copy(gsApplicationStartupPath & "TrialDLL.dll", gsBelrivoAllUsersPath & "\Interactivities\IDX\TrialDLL.dll")
                End If
                If Not File.Exists(gsBelrivoAllUsersPath & "\Interactivities\IDX\RFN.dll") Then
                    File.Copy(gsApplicationStartupPath & "RFN.dll", gsBelrivoAllUsersPath & "\Interactivities\IDX\RFN.dll")
                End If
            End If

            Return True
        Catch objException As Exception
            Register.LogException("RPathManager.CreateBelrivoIDXFolder, " & objException.Source, objException.Message, False)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Create the Pack folder inside the All user folder and copy the Pack file to that folder from the temp folder.
    ''' </summary>
    ''' <returns>bool</returns>
    ''' <remarks></remarks>
    Private Function CreateBelrivoPackFolder() As Boolean

        Try
            If Directory.Exists(gsBelrivoAllUsersPath & "\Packs") Then
                'Check core Pack file which exists
                If Not File.Exists(gsBelrivoAllUsersPath & "\Packs\" & ResourceHandler.GetString("PackFileName")) Then
                    File.Copy(gsApplicationStartupPath & ResourceHandler.GetString("PackFileName"), gsBelrivoAllUsersPath & "\Packs\" & ResourceHandler.GetString("PackFileName"))
                    'Copy the file 'YBPackInfo.xml' from gsApplicationStartupPath to gsBelrivoAllUsersPath\Packs location
                    File.Copy(gsApplicationStartupPath & "YBPackInfo.xml", gsBelrivoAllUsersPath & "\Packs\YBPackInfo.xml", True)
                End If
            Else
                Directory.CreateDirectory(gsBelrivoAllUsersPath & "\Packs")
                If Not File.Exists(gsBelrivoAllUsersPath & "\Packs\" & ResourceHandler.GetString("PackFileName")) Then
                    File.Copy(gsApplicationStartupPath & ResourceHandler.GetString("PackFileName"), gsBelrivoAllUsersPath & "\Packs\" & ResourceHandler.GetString("PackFileName"))
                    'Copy the file 'YBPackInfo.xml' from gsApplicationStartupPath to gsBelrivoAllUsersPath\Packs location
                    File.Copy(gsApplicationStartupPath & "YBPackInfo.xml", gsBelrivoAllUsersPath & "\Packs\YBPackInfo.xml", True)
                End If

            End If

            Return True
        Catch objException As Exception
            Register.LogException("RPathManager.CreateBelrivoPackFolder, " & objException.Source, objException.Message, False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Check whether given pack entry present in the PACKINFO.xml file
    ''' </summary>
    ''' <param name="prmsPackName">Pack Name</param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Private Function IsPackEntryPresent(ByVal prmsPackName As String) As Boolean
        Dim lobjXmlDoc As XmlDocument
        Try
            lobjXmlDoc = New XmlDocument
            lobjXmlDoc.Load(gsBelrivoAllUsersPath & "\Packs\" & ResourceHandler.GetString("PACK_INFO_XML_FILE"))

            Dim lobjNode As XmlNode = lobjXmlDoc.DocumentElement.SelectSingleNode("//PackInfo")

            Dim lsPackStatus As Boolean
            Dim liPackCounter As Integer
            For liPackCounter = 0 To lobjNode.ChildNodes.Count - 1
                If StrComp(prmsPackName, lobjNode.ChildNodes(liPackCounter).Attributes("name").Value, CompareMethod.Text) = 0 Then
                    lsPackStatus = True
                    Exit For
                End If
            Next
            Return lsPackStatus
        Catch objException As Exception
            Register.LogException("RPathManager.IsPackEntryPresent, " & objException.Source, objException.Message, False)
            Exit Function
        Finally
            lobjXmlDoc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Update the pack node while installation, if it is not already present
    ''' </summary>
    ''' <param name="prmsPackName">PackName</param>
    ''' <returns> Boolean value</returns>
    ''' <remarks></remarks>
    Private Function UpdatePackInfoXmlFile(ByVal prmsPackName) As Boolean
        Dim lobjXmlDoc As XmlDocument
        Try
            Dim liId As Integer

            liId = CInt(Environment.GetCommandLineArgs()(3))
            'Load XML document
            lobjXmlDoc = New XmlDocument
            lobjXmlDoc.Load(gsBelrivoAllUsersPath & ResourceHandler.GetString("PACK_INFO_XML_FILE"))
            Dim lobjNode As XmlNode = lobjXmlDoc.DocumentElement.SelectSingleNode("//PackInfo")

            ' Create New Package element 
            Dim lobjNewPackNode As XmlNode = lobjXmlDoc.CreateNode(XmlNodeType.Element, "Pack", "")
            ' create Id  attribute
            Dim lobjAttributeId As XmlNode = lobjXmlDoc.CreateNode(XmlNodeType.Attribute, "id", "")
            lobjAttributeId.Value = CStr(liId)
            'Append attribute to new Package node
            lobjNewPackNode.Attributes.SetNamedItem(lobjAttributeId)
            lobjAttributeId = lobjXmlDoc.CreateNode(XmlNodeType.Attribute, "name", "")
            lobjAttributeId.Value = CStr(prmsPackName)
            lobjNewPackNode.Attributes.SetNamedItem(lobjAttributeId)
            'Append new node at correct position
            lobjNode.AppendChild(lobjNewPackNode)
            'save xml document
            lobjXmlDoc.Save(gsBelrivoAllUsersPath & ResourceHandler.GetString("PACK_INFO_XML_FILE"))
            Return True
        Catch objException As Exception
            Register.LogException("RPathManager.UpdatePackInfoXmlFile, " & objException.Source, objException.Message, False)
            Return False
        Finally
            lobjXmlDoc = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Update Pack related xml schema dll
    ''' </summary>
    ''' <returns>Boolean value</returns>
    ''' <remarks></remarks>
    Public Function UpdateXMLSchemaDlls() As Boolean
        Return 1
    End Function

    Private Shared Function checkIfPackPresent(ByRef prmXmlDoc As XmlDocument, ByRef prmsPackName As String) As Boolean
        'function check if the pack with given name is present if present return true else false
        Dim lobjPackNode As XmlNode = Nothing

        Try

            lobjPackNode = _
                prmXmlDoc.DocumentElement. _
                SelectSingleNode("//Packs/Pack[@Name='" & prmsPackName & "']")

            If lobjPackNode Is Nothing Then Return False
            Return True
        Catch ex As Exception
            Register.LogException("RPathManager.checkIfPackPresent, " & ex.Source, ex.Message, False)
            Return False
        End Try

    End Function

    Public Shared Sub UpdatePackMetaDataXML(ByVal InstUnst As String, ByVal PackName As String, Optional ByVal PackDescription As String = "")
        'FUNCTION: ADD OR REMOVE DETAILS INTO OR FROM PACKSMETADATA XML
        'PURPOSE:  FOR ADD AND REMOVE FUNCTION TO THE PACKAGE INSTALLER  
        ' INSTUNST = INSTALL ADDS THE PACK TO THE XML
        ' INSTUNST = UNINSTALL REMOVES THE PACK FROM THE XML
        Dim lobjXmlDoc As New XmlDocument
        Dim lblnDocEmpty As Boolean = False
        Dim lsMetaDoc As String = ""
        Dim lobjNode As XmlNode, lobjNewPackNode As XmlNode
        Dim lobjAttribute As System.Xml.XmlNode
        Dim lobjPacksNode As XmlNode
        Dim lnXNodeType As XmlNodeType
        Dim lobjRegKey As RegistryKey
        Dim lsAppPath As String, lsMeta As String
        Try
            lobjRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Northwind Software\YawnBuster", True)
            lsMeta = CType(lobjRegKey.GetValue("IMPackMetaDataPath"), String)
            lsAppPath = CType(lobjRegKey.GetValue("ApplicationPath"), String)
            'Load XML document
            lobjXmlDoc.Load(lsMeta)

            If Not (IsNothing(lobjXmlDoc)) Then
                'SELECT THE PACKS NODE
                lobjPacksNode = lobjXmlDoc.DocumentElement.SelectSingleNode("/Packs")

                If Not (IsNothing(lobjPacksNode)) Then

                    If StrComp("INSTALL", InstUnst, CompareMethod.Text) = 0 Then

                        'TEST PACKNAME 
                        If Not (checkIfPackPresent(lobjXmlDoc, PackName)) Then
                            'NOT PRESENT SO WE ADD IT TO THE XML
                            lobjNode = lobjPacksNode.ChildNodes.Item(0)
                            lobjNewPackNode = lobjXmlDoc.CreateNode(XmlNodeType.Element, "Pack", "")
                            'ADD ATTRIBUTES TO THE NEW NODE
                            'create Name attribute
                            lobjAttribute = lobjXmlDoc.CreateNode(XmlNodeType.Attribute, "Name", "")
                            lobjAttribute.Value = PackName
                            lobjNewPackNode.Attributes.SetNamedItem(lobjAttribute)

                            'create Path attribute
                            lobjAttribute = lobjXmlDoc.CreateNode(XmlNodeType.Attribute, "Path", "")
                            lobjAttribute.Value = lsAppPath & "YawnBuster\Activities\" & PackName
                            lobjNewPackNode.Attributes.SetNamedItem(lobjAttribute)
                            ' create Description attribute
                            lobjAttribute = lobjXmlDoc.CreateNode(XmlNodeType.Attribute, "Description", "")
                            lobjAttribute.Value = PackDescription
                            lobjNewPackNode.Attributes.SetNamedItem(lobjAttribute)
                            'Append new node at correct position
                            lobjPacksNode.InsertAfter(lobjNewPackNode, lobjNode)


                        End If

                    ElseIf StrComp("UNINSTALL", InstUnst, CompareMethod.Text) = 0 Then
                        'WE MUST REMOVE THE PACK SO WE SEARCH FOR ITS NAME
                        lobjAttribute = lobjPacksNode.SelectSingleNode("//Pack[@Name='" & PackName & "']")
                        'DIRECTLY GET THE PARENT WHICH IS PACKS AND DELETE THE CHILD NODE
                        lobjAttribute.ParentNode.RemoveChild(lobjAttribute)

                    End If

                    If Not (IsNothing(lobjAttribute)) Then
                        If Not (IsNothing(lobjNewPackNode)) Then
                            'TEST WHETHER THE PACKS SECTION IS EMPTY
                            If lobjPacksNode.ChildNodes.Count = 0 Then
                                lblnDocEmpty = True

                            End If
                        End If

                    End If

                End If

            End If

            'SAVE THE METADATA XML SO WE COMMIT ANY CHANGES
            If lblnDocEmpty Then
                'WE WANT TO DELETE THE PACKAGEINFO XML BECAUSE ENTIRE PACKS SECTION HAS BEEN REMOVED
                System.IO.File.Delete(lsMeta)
            Else
                lobjXmlDoc.Save(lsMeta)
            End If
        Catch objExp As Exception
            Register.LogException("RPathManager.UpdatePackMetaDataXML, " & objExp.Source, objExp.Message, False)

        Finally
            'CLEAN UP
            lobjXmlDoc = Nothing
            lobjNewPackNode = Nothing
            lobjAttribute = Nothing
            lnXNodeType = Nothing
            lobjNode = Nothing
            lobjPacksNode = Nothing

        End Try


    End Sub


#Region "Copy all user files"

    ''' <summary>
    ''' Assign File permission for other users
    ''' </summary>
    ''' <param name="prmPath">File Path</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function AssignPermission(ByVal prmPath As String) As Boolean
        Try
            If InStr(prmPath, """") > 0 Then Return False
            Dim lscaclsString As String = """" + prmPath + """ /T /E /G ""Authenticated Users"":F"
            Shell("CACLS " + lscaclsString, AppWinStyle.Hide)
            Return True
        Catch objException As Exception
            Register.LogException("RPathManager.prmPath, " & objException.Source, objException.Message, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copy files to belrivo all users folder
    ''' </summary>
    ''' <returns>bool</returns>
    ''' <remarks></remarks>
    Public Function CopyAlluserFiles() As Boolean
        Dim lsC_Drive_Temp_Folder As String = "C:\Temp"
        Try

            If Not CreateBelrivoFolder() Then Return False
            If Not CreateBelrivoInteractivityFolder() Then Return False
            If Not CreateBelrivoDataFolder() Then Return False
            If Not CreateBelrivoIDXFolder() Then Return False
            If Not CreateBelrivoPackFolder() Then Return False
            CreateRegistryEntryForTrialVersion()
            'to set permission for normal user to access files which need read and write access
            SetFilePermission()
            If Not CheckAndUpdatePackInfoXmlFile() Then Return False
            'Yawnbuster changes for enabling LO name and type in YawnBuster

            If Directory.Exists(lsC_Drive_Temp_Folder) = True Then
                If File.Exists(lsC_Drive_Temp_Folder & "\YBSettings.xml") = False Then
                    File.Copy(gsApplicationStartupPath & "\YBSettings.xml", lsC_Drive_Temp_Folder & "\YBSettings.xml")
                End If
            Else
                Directory.CreateDirectory("C:\Temp")
                File.Copy(gsApplicationStartupPath & "\YBSettings.xml", lsC_Drive_Temp_Folder & "\YBSettings.xml")
            End If


            Return True
        Catch objException As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Create File entry in pyramid file, if the file name doesn't exit it create the file name with value based on ProductId and SessionID
    ''' </summary>
    ''' <param name="ProductId">value to be stored in file name value</param>
    ''' <param name="SessionId">value to be stored in file name value</param>
    ''' <returns>Nothing</returns>
    ''' <remarks></remarks>
    Public Function CreatePyramidFileEntry(ByVal ProductId As String, ByVal SessionId As String)
        Dim lswriter As StreamWriter
        Dim lsPyramidWriter As StreamWriter = Nothing
        Try
            Dim lsnewPyramidFileName As String

            If File.Exists(pyramidPath) Then
                File.Delete(pyramidPath)
            End If
            If Not File.Exists(pyramidPath) Then

                lsPyramidWriter = File.CreateText(pyramidPath)
                lsnewPyramidFileName = RPathManager.RandomString(7, True) & ".dat"
                lsPyramidWriter.WriteLine(Enc.EncryptRegistryCode("FileName=" + lsnewPyramidFileName))

                If Not (File.Exists(gsSystem32Path & lsnewPyramidFileName)) Then
                    lswriter = File.CreateText(gsSystem32Path & "/" & lsnewPyramidFileName)
                    AssignPermission(gsSystem32Path & "/" & lsnewPyramidFileName)
                    lswriter.WriteLine(Enc.EncryptRegistryCode("ProductId=" + ProductId))
                    lswriter.WriteLine(Enc.EncryptRegistryCode("SessionId=" + SessionId))
                    lswriter.Close()
                    lswriter = Nothing
                Else
                    lsPyramidWriter.Close()
                    lsPyramidWriter = Nothing
                    File.Delete(pyramidPath)
                    CreatePyramidFileEntry(ProductId, SessionId)
                End If

                lsPyramidWriter.Close()
                lsPyramidWriter = Nothing
            End If

        Catch objException As Exception
            Register.LogException("RPathManager.CreatePyramidFileEntry, " & objException.Source, objException.Message, False)
            'There will be no fail safe options.
        Finally
            If Not lsPyramidWriter Is Nothing Then
                lsPyramidWriter.Close()
                lsPyramidWriter = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Delete Pyramid Entry
    ''' </summary>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Function DeletePyramidFileEntry() As Boolean
        Dim lsReader As StreamReader
        Dim lsReadInfo As String
        Dim lnewsSRegistry As String
        Dim lsEnctyptedInfo() As String
        Dim lsnewsPyramidFileName As String = Nothing

        Try
            If File.Exists(pyramidPath) Then
                If System.IO.File.Exists(pyramidPath) Then
                    lsReader = File.OpenText(pyramidPath)
                    Do
                        lsReadInfo = lsReader.ReadLine()
                        If StrComp(lsReadInfo, "", CompareMethod.Binary) <> 0 Then
                            lnewsSRegistry = Enc.decryptRegistryCode(lsReadInfo).TrimEnd(ChrW(0))
                            lsEnctyptedInfo = lnewsSRegistry.Split(New Char() {CChar("=")})

                            If (StrComp(lsEnctyptedInfo(0), "FileName", CompareMethod.Binary) = 0) Then

                                lsnewsPyramidFileName = lsEnctyptedInfo(1)

                            End If

                        End If
                    Loop Until lsReadInfo Is Nothing

                    lsReader.Close()
                    lsReader = Nothing

                    'Delete the pyramid file content with the name lsnewsPyramidFileName. 
                    If System.IO.File.Exists(gsSystem32Path & "/" & lsnewsPyramidFileName) Then
                        System.IO.File.Delete(gsSystem32Path & "/" & lsnewsPyramidFileName)
                    End If

                    System.IO.File.Delete(pyramidPath)
                End If
            End If
            Return True
        Catch objException As Exception
            Register.LogException("RPathManager.DeletePyramidFileEntry, " & objException.Source, objException.Message, False)
            Return False
        Finally
            If Not lsReader Is Nothing Then
                lsReader.Close()
                lsReader = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Generate an alphanumeric RandomString of fixed length.
    ''' </summary>
    ''' <param name="size">Length of the string</param>
    ''' <param name="lowerCase">Specifies whether or not the string should only contain lowercase chars.</param>
    ''' <returns>Alphanumeric string of the specified length.</returns>
    ''' <remarks></remarks>
    Public Shared Function RandomString(ByVal size As Integer, ByVal lowerCase As Boolean) As String
        Dim builder As New StringBuilder()
        Try

            Dim ch As Char
            Dim i As Integer
            Dim random As New System.Random()

            For i = 0 To size - 1
                ch = CChar(CStr(10 * random.NextDouble()))
                builder.Append(ch)
            Next

            If lowerCase Then Return builder.ToString.ToLower()
            Return builder.ToString()
        Catch objException As Exception
            Register.LogException("RPathManager.RandomString, " & objException.Source, objException.Message, False)
        End Try

    End Function

    ''' <summary>
    ''' Delete All user files
    ''' </summary>
    ''' <returns>bool</returns>
    ''' <remarks></remarks>
    Public Function DeletAlluserFiles() As Boolean

        Dim lblnIsCreateFolder As Boolean = False
        Dim lblnIsTrialFileExit As Boolean = False
        Dim lblnIsTrialDatFile As Boolean = False
        Dim lblnIsMoveFolder As Boolean = False
        Dim lblnIsPacksFolder As Boolean = False
        Dim lblnIsSetupErrorLog As Boolean = False
        Dim lblnIsLicViewLog As Boolean = False
        Dim lblnIsIBErrorLog As Boolean = False
        Dim lblnIsSwfFile As Boolean = False
        Dim lblnIsLogFile As Boolean = False


        Try
            'TO REMOVE READONLY ATTRIBUTE FROM ALL THE FILES UNDER ALLUSER FOLDER 
            RemoveReadOnlyOfFiles(gsBelrivoAllUsersPath)

            'Delete the AssemblyInfo.xml file from the Belrivo root folder.
            If File.Exists(gsBelrivoAllUsersPath & "\AssemblyInfo.xml") Then
                File.Delete(gsBelrivoAllUsersPath & "\AssemblyInfo.xml")
            End If

            'Delete the SmartFlash.swf file from the Belrivo root folder.

            If File.Exists(gsBelrivoAllUsersPath & "\smartFlash.swf") Then
                File.Delete(gsBelrivoAllUsersPath & "\smartFlash.swf")
            End If

            'Check all use temp folder exits, if not create temp folder
            If Not (Directory.Exists(gsAlluserpath & "\ybTemp")) Then
                lblnIsCreateFolder = True
                Directory.CreateDirectory(gsAlluserpath & "\ybTemp")
            End If

            'copy License_ViewLog.txt file to alluser temp(All Users\.YawnBuster\ybTemp), if file is exists
            If (File.Exists(gsBelrivoAllUsersPath & "\License_ViewLog.txt")) Then
                File.Copy(gsBelrivoAllUsersPath & "\License_ViewLog.txt", gsAlluserpath & "\ybTemp\ybLicense_ViewLog.txt", True)
                lblnIsLicViewLog = True
            End If

            'copy Setup_ErrorLog.txt file to alluser temp(All Users\.YawnBuster\ybTemp), if file is exists
            If (File.Exists(gsBelrivoAllUsersPath & "\Setup_ErrorLog.txt")) Then
                File.Copy(gsBelrivoAllUsersPath & "\Setup_ErrorLog.txt", gsAlluserpath & "\ybTemp\ybSetup_ErrorLog.txt", True)
                lblnIsSetupErrorLog = True
            End If
            'copy IB_ErrorLog.txt file to alluser temp(All Users\.YawnBuster\ybTemp), if file is exists
            If (File.Exists(gsBelrivoAllUsersPath & "\IB_ErrorLog.txt")) Then
                File.Copy(gsBelrivoAllUsersPath & "\IB_ErrorLog.txt", gsAlluserpath & "\ybTemp\ybIB_ErrorLog.txt", True)
                lblnIsIBErrorLog = True
            End If


            'copy Trail.dat file to alluser temp(All Users\.YawnBuster\ybTemp), if file is exists
            If File.Exists(gsBelrivoAllUsersPath & "\Interactivities\" & ResourceHandler.GetString("Software_TrialFileName")) Then
                lblnIsTrialFileExit = True
                File.Copy(gsBelrivoAllUsersPath & "\Interactivities\" & ResourceHandler.GetString("Software_TrialFileName"), gsAlluserpath & "\ybTemp\ybTrial.dat", True)
            End If

            'copy core Pack file to alluser temp(All Users\.YawnBuster\ybTemp), if file is exists
            If File.Exists(gsBelrivoAllUsersPath & "\Packs\" & ResourceHandler.GetString("PackFileName")) Then
                lblnIsPacksFolder = True
                File.Copy(gsBelrivoAllUsersPath & "\Packs\" & ResourceHandler.GetString("PackFileName"), gsAlluserpath & "\ybTemp\" & ResourceHandler.GetString("PackFileName"), True)
                File.Copy(gsBelrivoAllUsersPath & "\Packs\" & ResourceHandler.GetString("PACK_INFO_XML_FILE"), gsAlluserpath & "\ybTemp\" & ResourceHandler.GetString("PACK_INFO_XML_FILE"), True)
            End If

            'move Swf folder to alluser temp(All Users\.YawnBuster\ybTemp), if file is exists
            If Directory.Exists(gsBelrivoAllUsersPath & "\swf") Then
                lblnIsMoveFolder = True
                Directory.Move(gsBelrivoAllUsersPath & "\swf", gsAlluserpath & "\ybTemp\swf")
            End If
            If (File.Exists(gsBelrivoAllUsersPath & "\Log.txt")) Then
                File.Copy(gsBelrivoAllUsersPath & "\Log.txt", gsAlluserpath & "\ybTemp\ybLog.txt", True)
                lblnIsLogFile = True
            End If
            'Delete all user root folder
            Directory.Delete(gsBelrivoAllUsersPath, True)

            'Create all user sub folders
            Directory.CreateDirectory(gsBelrivoAllUsersPath)
            Directory.CreateDirectory(gsBelrivoAllUsersPath & "\Interactivities")
            Directory.CreateDirectory(gsBelrivoAllUsersPath & "\Interactivities\IDX")
            Directory.CreateDirectory(gsBelrivoAllUsersPath & "\Packs")

            'Copy core Pack file from alluser temp (All Users\.YawnBuster\ybTemp) to All user Pack folder
            If lblnIsPacksFolder Then
                File.Copy(gsAlluserpath & "\ybTemp\" & ResourceHandler.GetString("PackFileName"), gsBelrivoAllUsersPath & "\Packs\" & ResourceHandler.GetString("PackFileName"), True)
                File.Copy(gsAlluserpath & "\ybTemp\" & ResourceHandler.GetString("PACK_INFO_XML_FILE"), gsBelrivoAllUsersPath & "\Packs\" & ResourceHandler.GetString("PACK_INFO_XML_FILE"), True)
            End If
            If lblnIsMoveFolder Then
                Directory.Move(gsAlluserpath & "\ybTemp\swf", gsBelrivoAllUsersPath & "\swf")
            End If



            Directory.CreateDirectory(gsBelrivoAllUsersPath & "\Interactivities\IDX")


            If lblnIsLicViewLog Then
                File.Copy(gsAlluserpath & "\ybTemp\ybLicense_ViewLog.txt", gsBelrivoAllUsersPath & "\License_ViewLog.txt", True)
            End If

            If lblnIsSetupErrorLog Then
                File.Copy(gsAlluserpath & "\ybTemp\ybSetup_ErrorLog.txt", gsBelrivoAllUsersPath & "\Setup_ErrorLog.txt", True)
            End If

            If lblnIsIBErrorLog Then
                File.Copy(gsAlluserpath & "\ybTemp\ybIB_ErrorLog.txt", gsBelrivoAllUsersPath & "\IB_ErrorLog.txt", True)
            End If

            If lblnIsLogFile Then
                File.Copy(gsAlluserpath & "\ybTemp\ybLog.txt", gsBelrivoAllUsersPath & "\Log.txt", True)
            End If

            ''Copy Trail.dat file from alluser temp (All Users\.YawnBuster\ybTemp) to All user Interactivities folder if the file exits.
            If lblnIsTrialFileExit Then
                File.Copy(gsAlluserpath & "\ybTemp\ybTrial.dat", gsBelrivoAllUsersPath & "\Interactivities\" & ResourceHandler.GetString("Software_TrialFileName"), True)
            End If
            ''To delete temp folder if it is created inside allUser path
            If lblnIsCreateFolder Or Directory.Exists(gsAlluserpath & "\ybTemp") Then
                Directory.Delete(gsAlluserpath & "\ybTemp", True)
            End If

            Return True

        Catch objException As Exception
            Register.LogException("RPathManager.DeletAlluserFiles, " & objException.Source, objException.Message, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Here we will copy the old MyExample folder, if the mEUpgrade node is present in Settings.xml. But in Yawnbuster we don't need that.
    ''' So leave that function empty.
    ''' </summary>
    ''' <returns>bool</returns>
    ''' <remarks></remarks>
    Public Function CopyOldMyExampleFolder() As Boolean
        Return True
    End Function

#End Region


#Region "Update registry entry for trial version"


    ' Careful in changing the order of the functions in this region.
    ''' <summary>
    ''' Creates registry entries in the local machine
    ''' </summary>
    ''' <returns>True or False</returns>
    ''' <remarks></remarks>
    Public Function CreateRegistryEntryForTrialVersion() As Boolean
        Dim lsRegistryValueName As String = GetStringForBrilanix("Registry_Install_Protection_Key_Name")
        Dim lsProductInstallDate As String
        Dim lsInstallDateFromReg As String = "NOT FOUND"
        If IsNothing(lsRegistryValueName) Then
            lsRegistryValueName = "MFSetting1"
        End If

        Try
            lsProductInstallDate = AddInstallTime()

            'O.k, this code needs additional explantion. We are trying to findout the installed date and compare it with the current date.
            'If the installed date is greater than 15, the AuthorKey value in the Registry should not be changed.
            Dim lsNow As DateTime = DateTime.Now
            Dim ldtProductInstallDate As Date = CDate(lsProductInstallDate)
            Dim lobjTimeSpan As TimeSpan = lsNow.Subtract(ldtProductInstallDate)
            Dim liMinutes As Integer = lobjTimeSpan.Minutes
            Register.LogException("RPathManager.CreateRegistryEntryForTrialVersion, AFTADDINSTTM:", "StatementID: 105", False)

            Dim lobjRegistryKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE", True)
            Register.LogException("RPathManager.CreateRegistryEntryForTrialVersion, AFTADDINSTTM:", "StatementID: 106", False)

            'Check whether the retrieved key value is null or not null.
            If Not IsNothing(lobjRegistryKey) Then
                'Find out if the value title name is not present in the values of that Registry Key. Then since the key is not present,
                'we will create it if it is not present.
                If Array.IndexOf(lobjRegistryKey.GetValueNames, lsRegistryValueName) >= 0 Then
                    'In the next step, we find out the value of the string in the AuthorKey.
                    Dim lsRegistryCoreValue As String
                    lsRegistryCoreValue = Convert.ToString(lobjRegistryKey.GetValue(lsRegistryValueName))

                    Register.LogException("RPathManager.CreateRegistryEntryForTrialVersion, ACTS:", "v:" + lsRegistryCoreValue, False)
                    'We will test and compare that value with "2" and "1".
                    If lsRegistryCoreValue = "2" Then

                        'Modify the ACtual Value so as to make the version corporate one 
                        ModifyAuthorKey(lobjRegistryKey, lsRegistryValueName, "1", lobjTimeSpan)
                        Register.LogException("RPathManager.CreateRegistryEntryForTrialVersion, ACTU21:", "Y" + lsRegistryCoreValue + "." & lobjRegistryKey.GetValue(lsRegistryValueName), False)

                    ElseIf lsRegistryCoreValue = "1" Then
                        ModifyAuthorKey(lobjRegistryKey, lsRegistryValueName, "0", lobjTimeSpan)
                        Register.LogException("RPathManager.CreateRegistryEntryForTrialVersion, ACTU10:", "Y" + lsRegistryCoreValue + "." & lobjRegistryKey.GetValue(lsRegistryValueName), False)
                    Else
                        ModifyAuthorKey(lobjRegistryKey, lsRegistryValueName, "0", lobjTimeSpan)
                        Register.LogException("RPathManager.CreateRegistryEntryForTrialVersion, ACTU00:", "Y" + lsRegistryCoreValue + "." & lobjRegistryKey.GetValue(lsRegistryValueName), False)


                    End If

                Else
                    lobjRegistryKey.SetValue(lsRegistryValueName, "2", RegistryValueKind.String)
                    Register.LogException("RPathManager.CreateRegistryEntryForTrialVersion, ACTF:", "Y2." & lobjRegistryKey.GetValue(lsRegistryValueName), False)

                End If
            Else
                Register.LogException("RPathManager.CreateRegistryEntryForTrialVersion", "Unable to Find key 'Software' ", False)
            End If
            lobjRegistryKey.Close()
            Return True
        Catch objException As Exception
            Register.LogException("RPathManager.CreateRegistryEntryForTrialVersion, " & objException.Source, objException.Message, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' 1. Remove the Hashtable file
    ''' </summary>
    ''' <returns>Boolean value</returns>
    ''' <remarks></remarks>
    Public Function RemoveHashtableFile() As Boolean
        Return 1
    End Function

#End Region

    ''' <summary>
    ''' Checks whether the Pack supports is supporting uninstall or not.
    ''' </summary>
    ''' <param name="prmsPackName">Name of the Pack</param>
    ''' <returns>Boolean value</returns>
    ''' <remarks></remarks>
    Public Function IsPackOldVersion(ByVal prmsPackName As String) As Boolean
        Try

            Dim lblnIsPackOldVersion As Boolean
            Dim lobjPackKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Northwind Software\" & prmsPackName, False)

            Dim lobjPackVersionKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Northwind Software\" & prmsPackName & "\1.0", False)

            If Not (IsNothing(lobjPackKey)) Then
                If Not (IsNothing(lobjPackVersionKey)) Then
                    lblnIsPackOldVersion = True 'Version 1.0 is old version
                Else
                    lblnIsPackOldVersion = False
                End If
            Else
                lblnIsPackOldVersion = False
            End If

            Return lblnIsPackOldVersion
        Catch objException As Exception
            Register.LogException("RPathManager.IsPackOldVersion, " & objException.Source, objException.Message, False)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Removes the PackInsallerConfig XMLFile on installation of other packs
    ''' </summary>
    ''' <returns>Boolean value</returns>
    ''' <remarks></remarks>
    Public Function RemovePackInsallerConfigXMLFileOnInstallation() As Boolean

        Dim lsProductName As String = ResourceHandler.ApplicationName
        Dim lsPackName As String = ResourceHandler.YBEssentialPackName

        Dim lsPackPath As String = String.Empty
        Dim lsConfigFilePath As String
        Dim lsPackMetaFile As String

        Dim lobjAttrNode As XmlAttribute
        Dim lobjNewPackNode, lobjNode, lobjPacksNode As XmlNode
        Dim lobjPackInstallerConfigXMLDoc As New XmlDocument
        Dim lobjPackMetaDataXMLDoc As New XmlDocument

        Try
            lsPackMetaFile = GetPackMetaDataFilePath()
            lsConfigFilePath = GetBelrivoPath() + "\PackInstaller.config"
            lsPackPath = GetBelrivoPath() + lsProductName + "\Activities\" + lsPackName

            If File.Exists(lsConfigFilePath) Then
                If File.Exists(lsPackMetaFile) Then
                    If Not (IsNothing(lobjPackMetaDataXMLDoc)) Then
                        If Not (IsNothing(lobjPackInstallerConfigXMLDoc)) Then

                            lobjPackMetaDataXMLDoc.Load(lsPackMetaFile)
                            lobjPackInstallerConfigXMLDoc.Load(lsConfigFilePath)

                            'Get root node from xml document
                            lobjNode = lobjPackInstallerConfigXMLDoc.DocumentElement.SelectSingleNode("//PackInstaller")
                            'Add node
                            If Not (checkIfPackPresent(lobjPackMetaDataXMLDoc, lsPackName)) Then
                                If Not (IsNothing(lobjNode)) Then
                                    Console.WriteLine(lobjNode.Attributes("Name").Value & lobjNode.Attributes("Description").Value)
                                Else
                                    Console.WriteLine("Node Missing")
                                End If

                                lobjPacksNode = lobjPackMetaDataXMLDoc.DocumentElement.SelectSingleNode("//Packs")
                                lobjNewPackNode = lobjPackMetaDataXMLDoc.CreateNode(XmlNodeType.Element, "Pack", "")
                                lobjAttrNode = lobjNewPackNode.OwnerDocument.CreateAttribute("Name")
                                lobjAttrNode.Value = lobjNode.Attributes("Name").Value
                                lobjNewPackNode.Attributes.Append(lobjAttrNode)

                                lobjAttrNode = lobjNewPackNode.OwnerDocument.CreateAttribute("Path")
                                lobjAttrNode.Value = lsPackPath
                                lobjNewPackNode.Attributes.Append(lobjAttrNode)

                                lobjAttrNode = lobjNewPackNode.OwnerDocument.CreateAttribute("Description")
                                lobjAttrNode.Value = lobjNode.Attributes("Description").Value
                                lobjNewPackNode.Attributes.Append(lobjAttrNode)

                                'Append new node at correct position
                                lobjPacksNode.AppendChild(lobjNewPackNode)

                                'Save root node
                                lobjPackMetaDataXMLDoc.Save(lsPackMetaFile)
                                lobjPackInstallerConfigXMLDoc.Save(lsConfigFilePath)
                            End If
                        End If
                    End If
                End If
                If File.Exists(lsConfigFilePath) Then
                    File.Delete(lsConfigFilePath)
                End If
            End If
            Return True

        Catch objException As Exception
            Register.LogException("RPathManager.RemovePackInsallerConfigXMLFileOnInstallation, " & objException.Source, objException.Message, False)
            Return False
        Finally
            lobjPackMetaDataXMLDoc = Nothing
            lsConfigFilePath = Nothing
        End Try

    End Function

    ''' <summary>
    ''' This function checks if the given pack is exists in Registry
    ''' </summary>
    ''' <param name="prmsPackName">Pack Name</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function IsPackExistsInRegistry(ByVal prmsPackName As String) As Boolean
        Try
            Dim lobjRegistryKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Northwind Software\" & prmsPackName, False)
            If IsPackOldVersion(prmsPackName) Then Return False
            If Not (IsNothing(lobjRegistryKey)) Then
                Return True
            Else
                Return False
            End If
        Catch objException As Exception
            Register.LogException("RPathManager.IsPackExistsInRegistry, " & objException.Source, objException.Message, False)
            Exit Function
        End Try
    End Function

    'changed as per ver.1.1.
    Public Function FillAssemblyInfoXMLFile() As Boolean
        Dim lsVersion As String
        Dim lsLicenseType As String
        Dim lsGeneratorIP As String
        Dim lsPackDescription As String
        Dim lsPackname As String
        Dim lsEssentialPackName As String
        Dim lsInstallerName As String
        Dim lobjXmlDoc As New XmlDocument
        Try
            'Update the file
            lsInstallerName = Environment.GetCommandLineArgs()(2)

            If StrComp(lsInstallerName.ToLower, GetStringForBrilanix("Software_Core_Pack_Name"), CompareMethod.Text) = 0 Then 'Check the Installer name is Micro core pack
                lsPackname = GetStringForBrilanix("Software_Core_Pack_Name")
                lsVersion = GetStringForBrilanix("Software_Version_Number")
                lsPackDescription = GetStringForBrilanix("Software_Core_Pack_Description")
                lsEssentialPackName = GetStringForBrilanix("Software_Core_Pack_Name")
            End If

            lsLicenseType = GetLicenseType()
            lsGeneratorIP = GetIPAddress()

            Dim lobjNode As XmlNode
            lobjXmlDoc.Load(gsBelrivoAllUsersPath & "\AssemblyInfo.xml")
            'Get root node from xml document
            lobjNode = lobjXmlDoc.DocumentElement.SelectSingleNode("//AssemblyInfo")
            'Add node
            lobjNode.FirstChild.Attributes("name").Value = lsPackname
            lobjNode.FirstChild.Attributes("version").Value = lsVersion
            lobjNode.FirstChild.Attributes("EssentialPackName").Value = lsEssentialPackName
            lobjNode.FirstChild.Attributes("Type").Value = lsLicenseType
            lobjNode.FirstChild.Attributes("YBServerIP").Value = lsGeneratorIP
            lobjNode.FirstChild.InnerText = lsPackDescription
            'Save root node
            lobjXmlDoc.Save(gsBelrivoAllUsersPath & "\AssemblyInfo.xml")

            Return True

        Catch objException As Exception
            Register.LogException("RPathManager.FillAssemblyInfoXMLFile, " & objException.Source, objException.Message, False)
            Return False
        Finally
            lobjXmlDoc = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Checks and updates the PackInfo.xml file
    ''' </summary>
    ''' <returns>Boolean value</returns>
    ''' <remarks></remarks>
    Public Function CheckAndUpdatePackInfoXmlFile() As Boolean
        Dim lsInstallerName As String
        Dim lsProdName As String

        Try
            'Update the file
            lsInstallerName = Environment.GetCommandLineArgs()(2)
            lsInstallerName = lsInstallerName.Replace("_", " ")

            If StrComp(lsInstallerName.ToLower, ResourceHandler.GetString("Software_Core_Pack_Name"), CompareMethod.Text) <> 0 Then
                'First, get the name of the pack to a variable.
                lsProdName = Environment.GetCommandLineArgs()(3)
                gsApplicationStartupPath = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\Contoso Interactive\" & lsProdName & "\"
            End If

            'Check PACKINFO.xml exists in Packs folder in all users folder
            If File.Exists(gsBelrivoAllUsersPath & "\Packs\" & ResourceHandler.GetString("PACK_INFO_XML_FILE")) Then
                'Check the pack name entry present
                If Not IsPackEntryPresent(lsInstallerName) Then
                    File.Copy(gsApplicationStartupPath & ResourceHandler.GetString("PACK_INFO_XML_FILE"), gsBelrivoAllUsersPath & "\Packs\" & ResourceHandler.GetString("PACK_INFO_XML_FILE"), True)
                    Return True
                End If

            Else
                File.Copy(gsApplicationStartupPath & ResourceHandler.GetString("PACK_INFO_XML_FILE"), gsBelrivoAllUsersPath & "\Packs\" & ResourceHandler.GetString("PACK_INFO_XML_FILE"), True)
                Return True
            End If
            Return True
        Catch objException As Exception
            Register.LogException("RPathManager.CheckAndUpdatePackInfoXmlFile, " & objException.Source, objException.Message, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Gets the license type from the file Corporate.txt
    ''' </summary>
    ''' <returns>String value</returns>
    ''' <remarks></remarks>
    Public Function GetLicenseType() As String
        Try
            If File.Exists(gsApplicationStartupPath & "\Corporate.txt") Then
                Return "Corporate"
            Else
                Return "Regular"
            End If

        Catch objException As Exception
            Register.LogException("RPathManager.GetLicenseType, " & objException.Source, objException.Message, False)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Fecth the IPaadress from IPAddress.txt file
    ''' </summary>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Function GetIPAddress() As String

        Dim lsIPFilePath As String = "c:\IPAddress.txt"
        Dim lReader As StreamReader
        Dim lsReadInfo As String
        Dim lsIPAddress As String
        Try

            If File.Exists(lsIPFilePath) Then
                lReader = File.OpenText(lsIPFilePath)
                lsReadInfo = lReader.ReadLine
                If Not (lsReadInfo Is Nothing) Then
                    lsIPAddress = lsReadInfo
                Else
                    lsIPAddress = ""
                End If

            Else
                lsIPAddress = ""
            End If
            Return lsIPAddress
        Catch objException As Exception
            Register.LogException("RPathManager.GetIPAddress, " & objException.Source, objException.Message, False)
            Return ""
        Finally
            If Not lReader Is Nothing Then
                lReader.Close()
                lReader = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    '''TO REMOVE READ ONNLY ACCESS FROM THE FOLDER AND SUBFOLDER
    ''' </summary>
    ''' <param name="Dir"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RemoveReadOnlyOfFiles(ByVal Dir As String) As Boolean


        Dim DirInfo As New IO.DirectoryInfo(Dir)
        Dim fileinfos As IO.FileInfo() = DirInfo.GetFiles("*.*")
        Dim direcinfos As IO.DirectoryInfo() = DirInfo.GetDirectories("*.*")
        Try

            For Each fileinfo As IO.FileInfo In fileinfos
                Try
                    If (fileinfo.Attributes And IO.FileAttributes.ReadOnly) Then
                        fileinfo.Attributes = fileinfo.Attributes And Not IO.FileAttributes.ReadOnly
                    End If
                Catch ex As Exception
                    Register.LogException("RPathManager.RemoveReadOnlyOfFiles, " & ex.Source, ex.Message, False)
                End Try

            Next

            For Each subdir As IO.DirectoryInfo In direcinfos
                Try
                    RemoveReadOnlyOfFiles(subdir.FullName)
                Catch ex As Exception
                    Register.LogException("RPathManager.RemoveReadOnlyOfFiles, " & ex.Source, ex.Message, False)
                End Try

            Next

            Return True
        Catch ex As Exception
            Register.LogException("RPathManager.RemoveReadOnlyOfFiles, " & ex.Source, ex.Message, False)
            Return False
        End Try

    End Function

#Region "Private Functions"

    ''' <summary>
    ''' Add value Installer key path
    ''' </summary>
    ''' <returns>Installer date</returns>
    ''' <remarks></remarks>
    Private Function AddInstallTime() As String
        Dim lsInstallData As String = String.Empty
        Dim lobjTime As DateTime

        Dim lsBelrivoRegKey As String = String.Empty
        Try
            lsBelrivoRegKey = GetString("BELRIVO_REG_KEY") & "\" & ResourceHandler.ApplicationName
            Dim lRegistryKey As Microsoft.Win32.RegistryKey
            lRegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(lsBelrivoRegKey, True)
            Dim lsInstallKey As String = "InstallTime"

            lobjTime = DateTime.Now
            Register.LogException("RPathManager.CreateRegistryEntryForTrialVersion, ADDINSTTM:", "StatementID: 101", False)
            If Not (IsNothing(lRegistryKey)) Then
                lsInstallData = CStr(lRegistryKey.GetValue(lsInstallKey))
                If IsNothing(lRegistryKey.GetValue(lsInstallKey)) Then
                    lRegistryKey.SetValue(lsInstallKey, lobjTime)
                    lsInstallData = CStr(lRegistryKey.GetValue(lsInstallKey))
                    Register.LogException("RPathManager.CreateRegistryEntryForTrialVersion, ADDINSTTM:", "StatementID: 102", False)
                Else
                    If (lRegistryKey.GetValue(lsInstallKey).Equals(lobjTime.ToString()) = False) Then
                        lRegistryKey.SetValue(lsInstallKey, lobjTime)
                        Register.LogException("RPathManager.CreateRegistryEntryForTrialVersion, ADDINSTTM:", "StatementID: 103", False)
                    End If
                End If
                lRegistryKey.Close()
            End If
            Return lsInstallData
        Catch objException As Exception
            Register.LogException("RPathManager.CreateRegistryEntryForTrialVersion, " & objException.Source, objException.Message, False)
            Register.LogException("RPathManager.CreateRegistryEntryForTrialVersion, ADDINSTTM_EXC:", "StatementID: 104", False)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Modify the Author Key value based on the registration trial days (less than 15 or more than 15 days
    ''' </summary>
    ''' <param name="prmsRegistryKey">Registry Value</param>
    ''' <param name="prmsRegistryValueName">Registry Name</param>
    ''' <param name="prmsRegistryValueData">Registry Data</param>
    ''' <param name="prmsTimeSpan">Registry Time Span</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Private Function ModifyAuthorKey(ByRef prmsRegistryKey As Microsoft.Win32.RegistryKey, ByRef prmsRegistryValueName As String,
        ByRef prmsRegistryValueData As String, ByRef prmsTimeSpan As TimeSpan) As Boolean
        Try
            'If the days difference is 0 (Zero) then check the minutes difference value.
            If prmsTimeSpan.Days = 0 Then
                'If minutes difference value is not between 0 and 15 then, update the author key value.
                If prmsTimeSpan.Minutes < 0 Or prmsTimeSpan.Minutes > 15 Then
                    prmsRegistryKey.SetValue(prmsRegistryValueName, prmsRegistryValueData,
                        RegistryValueKind.String)
                End If
                'If the days difference value is not 0 (Zero) then update the author key value.
            Else
                prmsRegistryKey.SetValue(prmsRegistryValueName, prmsRegistryValueData,
                        RegistryValueKind.String)
            End If
        Catch objException As Exception
            Register.LogException("RPathManager.ModifyAuthorKey, " & objException.Source, objException.Message, False)
        End Try
    End Function

    Public Function CreateFlashPlayerTrustFile() As Boolean
        Dim loFStream As System.IO.FileStream = Nothing
        Dim lsFPTPath As String
        Dim loSWriter As IO.StreamWriter = Nothing
        Dim lsfilePath As String = Nothing
        Dim lsFPTfolder As String = Nothing
        Dim lsSystemPath As String = Nothing
        Dim lsTrust As String = "Macromed\Flash\FlashPlayerTrust\"
        Try


            lsSystemPath = Environment.GetFolderPath(Environment.SpecialFolder.System)
            lsFPTfolder = System.IO.Path.Combine(lsSystemPath, lsTrust)
            lsfilePath = System.IO.Path.Combine(lsFPTfolder, "YawnBuster.txt")

            If Not System.IO.File.Exists(lsfilePath) Then
                If Not System.IO.Directory.Exists(lsFPTfolder) Then
                    System.IO.Directory.CreateDirectory(lsFPTfolder)
                End If
                loFStream = New System.IO.FileStream(lsfilePath, System.IO.FileMode.Create, System.IO.FileAccess.ReadWrite)
                loSWriter = New System.IO.StreamWriter(loFStream)
                loSWriter.WriteLine(gsBelrivoAllUsersPath)
            End If
        Catch ex As Exception
            Register.LogException("RPathManager.CreateFlashPlayerTrustFile, " & ex.Source, ex.Message, False)
            Return False
        Finally
            If Not IsNothing(loSWriter) Then
                loSWriter.Close()
                loSWriter.Dispose()
                loSWriter = Nothing
                loFStream = Nothing
            End If
        End Try

        Return True
    End Function


#End Region

#End Region

End Class
