''' <summary>
''' Reads and writes settings from and to the configuration file
''' </summary>

Public Class AppConfigFileSettings

    ''' <summary>
    ''' Updates a specific setting in the current configuration file.
    ''' </summary>
    ''' <param name="KeyName">Key identifying the specific setting to be updated</param>
    ''' <param name="KeyValue">String representation of the value to which the key should be updated</param>
    Public Shared Sub UpdateAppSettings(ByVal KeyName As String, ByVal KeyValue As String)
        Dim fileUpdated As Boolean = False 'flag for record of update

        ' Load the configuration file into an XMLDocument object.

        Dim xmlDoc As New System.Xml.XmlDocument()
        ' Keeps Load from fetching external DTDs or entities.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)

        Dim child As System.Xml.XmlNode
        Dim grandChild As System.Xml.XmlNode

        For Each child In xmlDoc.DocumentElement
            If (child.Name = "appSettings") Then
                For Each grandChild In child.ChildNodes
                    ' Matches by position, not attribute name: the first attribute is taken as the
                    ' key and the second gets the new value. Every matching entry is updated, not
                    ' just the first.
                    If ((grandChild.Attributes IsNot Nothing) AndAlso (grandChild.Attributes.Count > 1) AndAlso (grandChild.Attributes(0).Value = KeyName)) Then
                        grandChild.Attributes(1).Value = KeyValue
                        fileUpdated = True
                    End If
                Next
            End If
        Next

        If fileUpdated Then
            xmlDoc.Save(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
        Else
            ' When no entry matches, the file is not saved.
            Throw New InformationException(String.Format("Key - [{0}] does not exist in the app.config file.", KeyName))
        End If
    End Sub
End Class
