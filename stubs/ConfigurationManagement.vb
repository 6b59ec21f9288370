' Stand-in for Microsoft.ApplicationBlocks.ConfigurationManagement (not served by any registry):
' only the members this project calls. Read takes a section from the application's .config and
' hands its first child element to the handler that <configSections> names for it.
Imports System.Xml

Namespace Microsoft.ApplicationBlocks.ConfigurationManagement

    Public Interface IConfigurationSectionHandler
        Function Create(ByVal parent As Object, ByVal configContext As Object, ByVal section As XmlNode) As Object
    End Interface

    Public Interface IConfigurationSectionHandlerWriter
        Inherits IConfigurationSectionHandler
        Function Serialize(ByVal value As Object) As XmlNode
    End Interface

    Public NotInheritable Class ConfigurationManager
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Nothing when the .config has no such section or no handler declared for it.
        ''' </summary>
        Public Shared Function Read(ByVal sectionName As String) As Object
            Dim sFile As String = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile
            If sFile Is Nothing OrElse Not System.IO.File.Exists(sFile) Then Return Nothing

            Dim oDoc As New XmlDocument
            oDoc.XmlResolver = Nothing
            oDoc.Load(sFile)
            Dim oDeclaration As XmlElement = Nothing
            For Each oNode As XmlNode In oDoc.SelectNodes("/configuration/configSections//section")
                If CType(oNode, XmlElement).GetAttribute("name") = sectionName Then oDeclaration = CType(oNode, XmlElement)
            Next
            Dim oSection As XmlElement = Nothing
            For Each oNode As XmlNode In oDoc.DocumentElement.ChildNodes
                If oNode.NodeType = XmlNodeType.Element AndAlso oNode.Name = sectionName Then oSection = CType(oNode, XmlElement)
            Next
            If oDeclaration Is Nothing OrElse oSection Is Nothing Then Return Nothing

            Dim oHandler As IConfigurationSectionHandler = CType(Activator.CreateInstance(Type.GetType(oDeclaration.GetAttribute("type"), True)), IConfigurationSectionHandler)
            For Each oNode As XmlNode In oSection.ChildNodes
                If oNode.NodeType = XmlNodeType.Element Then Return oHandler.Create(Nothing, Nothing, oNode)
            Next
            Return Nothing
        End Function
    End Class

End Namespace
