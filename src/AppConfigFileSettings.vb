' Changes the value of one existing key in the appSettings section of the running application's
' configuration file and writes the file back. It loads the whole XML document, scans the children
' of each appSettings element and updates every match. If no key matches, it throws
' InformationException and leaves the file unsaved.
Imports System.Xml

Public Class AppConfigFileSettings
    Public Shared Sub UpdateAppSettings(ByVal KeyName As String, ByVal KeyValue As String)

        Dim KeyExist As Boolean = False

        Dim xmlConfigFile As New XmlDocument
        xmlConfigFile.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)

        Dim xmlAppSetting As XmlNode
        Dim xmlNode As XmlNode

        For Each xmlAppSetting In xmlConfigFile.DocumentElement
            If xmlAppSetting.Name = "appSettings" Then

                For Each xmlNode In xmlAppSetting.ChildNodes
                    ' Nodes without attributes, such as comments, are skipped, as are elements
                    ' with fewer than two attributes. Matching is by position: the first attribute
                    ' is the key and the second is the value, whatever their names. The comparison
                    ' is case-sensitive, and duplicates are all updated.
                    If xmlNode.Attributes IsNot Nothing AndAlso xmlNode.Attributes.Count > 1 Then
                        If xmlNode.Attributes(0).Value = KeyName Then
                            xmlNode.Attributes(1).Value = KeyValue
                            KeyExist = True
                        End If
                    End If
                Next
            End If
        Next

        ' The file is written only when at least one key matched.
        If KeyExist Then
            xmlConfigFile.Save(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
        Else
            Throw New InformationException(String.Format("Key - [{0}] does not exist in the app.config file.", KeyName))
        End If

    End Sub

End Class
