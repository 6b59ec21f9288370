' Holds the log-retrieval request that XmlSerializer reads and writes in its own namespace,
' keeping every field as plain text with no parsing or checks on timestamps or counts.
Option Strict Off
Option Explicit On

Imports System.xml.serialization
Namespace CIMRetrieveLogsRQ

<XmlTypeAttribute(Namespace:="urn:garvanex-com-au:BRIRERA:Management:CIMRetrieveLogsRQ:Version:1-0-0"), _
 XmlRootAttribute(Namespace:="urn:garvanex-com-au:BRIRERA:Management:CIMRetrieveLogsRQ:Version:1-0-0", IsNullable:=False)> _
Public Class CIMRetrieveLogsRQ
	Public MessageID As String
	Public StartTimestamp As String
	Public EndTimestamp As String
	Public MaxEntriesBeforeUsingAttachments As String
	Public LogMaskFilter As String
	''' <summary>
	''' Each array entry is written as its own Host element directly under the root, with no wrapper
	''' element.
	''' </summary>
	<XmlElementAttribute("Host")> _
	Public Host() As String
End Class
End Namespace
