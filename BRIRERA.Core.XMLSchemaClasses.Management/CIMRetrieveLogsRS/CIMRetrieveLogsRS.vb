' Holds the log-retrieval response: the request's filter fields echoed back, plus per-host
' results. Each Host carries its host names and a LogEntryCol of LogEntry items, which
' XmlSerializer fills through the collection's Add method and reads back through its indexer.
Option Strict Off
Option Explicit On

Imports System.xml.serialization

Namespace CIMRetrieveLogsRS

<XmlTypeAttribute(Namespace:="urn:garvanex-com-au:BRIRERA:Management:CIMRetrieveLogsRS:Version:1-0-0"), _
 XmlRootAttribute(Namespace:="urn:garvanex-com-au:BRIRERA:Management:CIMRetrieveLogsRS:Version:1-0-0", IsNullable:=False)> _
Public Class CIMRetrieveLogsRS
	Public MessageID As String
	Public StartTimestamp As String
	Public EndTimestamp As String
	Public MaxEntriesBeforeUsingAttachments As String
	Public LogMaskFilter As String
	<XmlElementAttribute("Host")> _
	Public Host() As Host
End Class

<XmlTypeAttribute(Namespace:="urn:garvanex-com-au:BRIRERA:Management:CIMRetrieveLogsRS:Version:1-0-0"), _
 XmlRootAttribute(Namespace:="urn:garvanex-com-au:BRIRERA:Management:CIMRetrieveLogsRS:Version:1-0-0", IsNullable:=False)> _
Public Class Host
	<XmlElementAttribute("HostName")> _
	Public HostName() As String
	''' <summary>
	''' Log is created with its Host, so it is not Nothing unless set so. It is written as a Log
	''' element wrapping one LogEntry element per item.
	''' </summary>
	<XmlArrayItemAttribute(IsNullable:=False)> _
	Public Log As LogEntryCol = New LogEntryCol
End Class

Public Class LogEntryCol
	Inherits CollectionBase

	Public Sub Add(ByVal item As LogEntry)
		List.Add(item)
	End Sub

	' Remove member by index location
	Public Sub Remove(ByVal index As Integer)
		' An out-of-range index is ignored without an error. With Count 3, both 3 and -1 do
		' nothing.
		If index > Count - 1 Or index < 0 Then
		Else
			List.RemoveAt(index)
		End If
	End Sub

	' Allows members to be inserted 
	Public Sub Insert(ByVal index As Integer, ByVal item As LogEntry)
		' Index equal to Count is allowed and appends. With Count 3, index 3 adds at the end while
		' 4 is ignored.
		If index > Count Or index < 0 Then
		Else
			List.Insert(index, item)
		End If
	End Sub

	Default Public Property Item(ByVal index As Integer) As LogEntry
		Get
			Return CType(List.Item(index), LogEntry)
		End Get
		Set(ByVal Value As LogEntry)
			List.Item(index) = Value
		End Set
	End Property
End Class

<XmlTypeAttribute(Namespace:="urn:garvanex-com-au:BRIRERA:Management:CIMRetrieveLogsRS:Version:1-0-0"), _
 XmlRootAttribute(Namespace:="urn:garvanex-com-au:BRIRERA:Management:CIMRetrieveLogsRS:Version:1-0-0", IsNullable:=False)> _
Public Class LogEntry
	Public HostName As String
	Public PID As String
	Public TID As String
	Public ActivityID As String
	Public LogText As String
	''' <summary>
	''' These four fields become attributes of the LogEntry element; the others become child
	''' elements.
	''' </summary>
	<XmlAttributeAttribute()> _
	Public ID As String
	<XmlAttributeAttribute()> _
	Public [DateTime] As String
	<XmlAttributeAttribute()> _
	Public Status As String
	<XmlAttributeAttribute()> _
	Public Summary As String
End Class
End Namespace
