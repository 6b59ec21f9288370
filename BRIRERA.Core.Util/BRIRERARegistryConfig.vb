Imports Microsoft.Win32
Imports System

''' <summary>
''' Every call opens the subkey again under HKEY_LOCAL_MACHINE. If the subkey is missing,
''' OpenSubKey returns Nothing and the call on the key then throws NullReferenceException.
''' </summary>
Public Class BRIRERARegistryConfig
    'Reads a string value from registry key with section;
    Public Shared Function Read(ByVal Path As String, ByVal Entry As String) As String
        Return Read("", Path, Entry)
    End Function
    ''' <summary>
    ''' The result is always text. For eDWord, "007" comes back as "7". For eBoolean, 0 gives
    ''' "False" and any other number gives "True". A missing value reaches CInt as "" and throws
    ''' InvalidCastException. An EntryType outside the enum returns Nothing.
    ''' </summary>
    Public Shared Function Read(ByVal Path As String, ByVal Entry As String, ByVal EntryType As eRegType) As String
        Dim sData As String
        Dim iData As Integer
        Dim Result As String
        Select Case EntryType
            Case eRegType.eDWord
                iData = CInt(Read("", Path, Entry))
                Result = CStr(iData)
            Case eRegType.eString, eRegType.eStringExpand
                sData = Read("", Path, Entry)
                Result = sData
            Case eRegType.eBoolean
                iData = CInt(Read("", Path, Entry))
                If iData = 0 Then Result = CStr(False) Else Result = CStr(True)
        End Select
        Return Result
    End Function

    Public Shared Function Read(ByVal Section As String, ByVal Path As String, ByVal Entry As String) As String
        ' The key is opened read-only and closed again. A missing value gives GetValue Nothing, and
        ' CStr turns that into "".
        Using oKey As RegistryKey = Registry.LocalMachine.OpenSubKey(Path, False)
            Return CStr(oKey.GetValue(Entry))
        End Using
    End Function

    'Writes a string value to a registry key with section;
    Public Shared Sub Write(ByVal Path As String, ByVal Entry As String, ByVal Value As Object, ByVal EntryType As eRegType)
        Write("", Path, Entry, Value, EntryType)
    End Sub

    ''' <summary>
    ''' This needs write access to HKEY_LOCAL_MACHINE. eDWord and eBoolean are stored as DWORDs
    ''' (Booleans as 0 or 1), and eStringExpand is stored as a plain string like eString.
    ''' </summary>
    Public Shared Sub Write(ByVal Section As String, ByVal Path As String, ByVal Entry As String, ByVal Value As Object, ByVal EntryType As eRegType)
        Dim iData As Integer
        Dim sData As String
        ' The writable key is closed again once the value is set.
        Using oKey As RegistryKey = Registry.LocalMachine.OpenSubKey(Path, True)
            Select Case EntryType
                Case eRegType.eDWord
                    iData = CInt(Value)
                    oKey.SetValue(Entry, iData)
                Case eRegType.eString, eRegType.eStringExpand
                    sData = CStr(Value)
                    oKey.SetValue(Entry, sData)
                Case eRegType.eBoolean
                    If Value = False Then iData = 0 Else iData = 1
                    oKey.SetValue(Entry, iData)
            End Select
        End Using
    End Sub
End Class

Public Enum eRegType
    eString = 1
    eDWord = 2
    eStringExpand = 3
    eBoolean = 4
End Enum
