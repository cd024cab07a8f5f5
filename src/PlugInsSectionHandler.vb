' Reads the TypicalWinFormsApp/PlugIns section of the config file into the DataSet that
' Form1.SetupMenu takes: each MenuTools element becomes a row of table MenuTools.
Public Class PlugInsSectionHandler
    Implements System.Configuration.IConfigurationSectionHandler

    Public Function Create(ByVal parent As Object, ByVal configContext As Object, ByVal section As System.Xml.XmlNode) As Object Implements System.Configuration.IConfigurationSectionHandler.Create
        Dim ds As New DataSet()
        ds.ReadXml(New System.Xml.XmlNodeReader(section))
        Return ds
    End Function

End Class
