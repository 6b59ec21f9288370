Imports System.Xml
Imports System.IO
Imports System.Text
Imports System.Reflection

Public Module Utils

    ''' <summary>
    ''' The left side is trimmed first, then the right.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function TrimStr(ByRef sOverallStringToSearch As String, ByRef sPartialStringToTrimOut As String) As String

        'Purpose : This function trims out any leading or trailing occurrences of sPartialStringToTrimOut from the string
        'AIPs    : (1) sOverallStringToSearch (string to trim)
        TrimStr = LTrimStr(sOverallStringToSearch, sPartialStringToTrimOut)
        TrimStr = RTrimStr(TrimStr, sPartialStringToTrimOut)

    End Function

    ''' <summary>
    ''' Each pass removes one trailing occurrence of sPartialStringToTrimOut. For example, "x--"
    ''' with "-" gives "x", and "xabab" with "ab" gives "x". An empty sPartialStringToTrimOut
    ''' counts as one character, so the whole string is removed.
    ''' </summary>
    Public Function RTrimStr(ByRef sOverallStringToSearch As String, ByRef sPartialStringToTrimOut As String) As String

        'Purpose : Trim all occurrences of sPartialStringToTrimOut found on the right - hand side of the string

        Dim iSearchCounter As Integer
        Dim iTrimLength As Integer = Math.Max(1, Len(sPartialStringToTrimOut))
        ' Nothing and "" both have length 0 and return "".
        If Len(sOverallStringToSearch) = 0 Then
            RTrimStr = ""
        Else

            RTrimStr = sOverallStringToSearch
            Do
                ' The search starts where a trailing occurrence would begin.
                iSearchCounter = InStr(Math.Max(1, Len(RTrimStr) - iTrimLength + 1), RTrimStr, sPartialStringToTrimOut)
                If iSearchCounter > 0 And iSearchCounter = Len(RTrimStr) - iTrimLength + 1 Then
                    RTrimStr = Microsoft.VisualBasic.Left(RTrimStr, Len(RTrimStr) - iTrimLength)
                End If

            Loop Until iSearchCounter <> Len(RTrimStr) + 1 OrElse Len(RTrimStr) = 0
        End If


    End Function

    ''' <summary>
    ''' Each pass drops one leading occurrence of sPartialStringToTrimOut. For example, "--x" with
    ''' "-" gives "x", and "ababx" with "ab" gives "x".
    ''' </summary>
    Public Function LTrimStr(ByRef sOverallStringToSearch As String, ByRef sPartialStringToTrimOut As String) As String

        'Purpose : Trim all occurrences of sPartialStringToTrimOut found on the left - hand side of the string
        Dim iSearchCounter As Integer
        If Len(sOverallStringToSearch) = 0 Then
            LTrimStr = ""
        Else
            LTrimStr = sOverallStringToSearch
            Do
                ' An empty search string gives 1 on every pass, so the whole string is
                ' removed.
                iSearchCounter = InStr(1, LTrimStr, sPartialStringToTrimOut)
                If iSearchCounter = 1 Then
                    LTrimStr = Microsoft.VisualBasic.Right(LTrimStr, Len(LTrimStr) - Math.Max(1, Len(sPartialStringToTrimOut)))
                End If
            Loop Until iSearchCounter <> 1
        End If


    End Function

    ''' <summary>
    ''' Retrieve the system's Machine Name from the environment
    ''' </summary>
    ''' <returns>Computer Machine name that were executing on</returns>
    ''' <remarks>Machine name is considered unique so it's useful to use it through the BRIRERA as a unique identifier and for logging</remarks>
    Public Function GetThisComputerName() As String
        'Retrieve the system's Machine Name from the environment
        Return Environment.MachineName
    End Function

    ''' <summary>
    ''' Escapes a string for proper placement in XML. This takes care of special characters, such as &lt; &gt; &amp; etc.
    ''' </summary>
    ''' <param name="sXMLraw">The string that is to be escaped.</param>
    ''' <returns>The string, fully escaped and ready to be put in XML.</returns>
    Public Function EscapeXmlString(ByRef sXMLraw As Object) As String
        'Create a Memory Stream to work with the Xml
        Dim ms As New MemoryStream
        'Create the XmlTextWriter and have it write to the memory stream
        Dim writer As New XmlTextWriter(ms, New UTF8Encoding())
        'Use the WriteString method that deals with escaping the XML data
        writer.WriteString(CType(sXMLraw, String))
        ' Close flushes the writer into ms, which must happen before ToArray. New
        ' UTF8Encoding() has no byte order mark, so for example "a<b & c" comes back as just
        ' "a&lt;b &amp; c".
        writer.Close()
        'Convert the memorystream to string using UTF8 encoding
        Return System.Text.Encoding.UTF8.GetString(ms.ToArray())
    End Function

    ''' <summary>
    ''' Given a relative path, prepend the BRIRERA Root Path. The way this should work is that you can provide 
    ''' the dictionary with a path that is relative to the BRIRERA ROOT PATH and the returned absolute path 
    ''' is simply the combination of the BRIRERA Root Path in your dictionary.
    ''' </summary>
    ''' <param name="sPath">The path that you wish to make relative. </param>
    ''' <param name="sRootPath">Not used; the default BRIRERA Root Path from the globals is always used</param>
    ''' <returns>The absolute path based on the supplied path and the BRIRERA Root Path.</returns>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ExpandRelativePath(ByRef sPath As String, Optional ByRef sRootPath As String = "") As String

        ' Empty and rooted paths are returned unchanged. Path.Combine throws
        ' ArgumentNullException if m_sBRIRERARootPath has not been set.
        If Not ((sPath = "") OrElse Path.IsPathRooted(sPath)) Then
            ' sPath is ByRef, so the caller's variable is overwritten too. For example, a root
            ' of C:\BRIRERA and "conf\..\a.xml" give C:\BRIRERA\a.xml.
            sPath = Path.GetFullPath(Path.Combine(BRIRERAGlobalVariables.m_sBRIRERARootPath, sPath))
        End If

        Return sPath
    End Function

End Module
