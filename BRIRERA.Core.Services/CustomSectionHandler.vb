' Converts the configuration section between XML and CustomConfigurationData with one
' XmlSerializer per handler: Create deserializes the section's outer XML, and Serialize turns an
' object back into a node for writing.
Option Strict On
Option Explicit On

Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.IO
Imports Microsoft.ApplicationBlocks.ConfigurationManagement

<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CustomSectionHandler
    Implements IConfigurationSectionHandlerWriter

    Private xs As XmlSerializer = New XmlSerializer(GetType(CustomConfigurationData))

    Function Create(ByVal parent As Object, ByVal configContext As Object, ByVal configSection As XmlNode) As Object Implements Microsoft.ApplicationBlocks.ConfigurationManagement.IConfigurationSectionHandler.Create
        ' parent and configContext are ignored, so no inherited section values are merged in.
        Return xs.Deserialize(New StringReader(configSection.OuterXml))
    End Function

    Function Serialize(ByVal value As Object) As System.Xml.XmlNode Implements Microsoft.ApplicationBlocks.ConfigurationManagement.IConfigurationSectionHandlerWriter.Serialize

        Try
            Dim sw As New StringWriter(System.Globalization.CultureInfo.CurrentUICulture)
            xs.Serialize(sw, value)

            Dim d As New XmlDocument
            d.LoadXml(sw.ToString)

            ' The serializer writes an XML declaration first, so node 0 is that declaration and
            ' node 1 is the CustomConfigurationData root element.
            Return d.ChildNodes(1)

        Catch ex As Exception
            Throw New System.Configuration.ConfigurationErrorsException("The section handler can't be serialized", ex)
        End Try

    End Function


End Class
