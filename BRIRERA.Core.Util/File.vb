Imports System.IO
Imports System.Text

''' -----------------------------------------------------------------------------
''' <summary>
''' This class provides some helper methods for working with files.
''' </summary>
''' <remarks>
''' WriteBinary: This method will write binary data to a file
''' ReadBinary: This method will read in the contents of a file as binary
''' Write: This method will write text data to a file
''' Read: This method will read in the contents of a file
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class File
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' This will write binary data to a file
    ''' </summary>
    ''' <param name="baData">binary array containing data to be written</param>
    ''' <param name="sFilePath">the full path to being written</param>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------
    Public Function WriteBinary(ByVal sFilePath As String, ByRef baData As Byte()) As Boolean

        ' FileMode.Create truncates an existing file or creates a new one, so any earlier
        ' content is replaced.
        Dim stream As New FileStream(sFilePath, FileMode.Create)
        Try
            stream.Write(baData, 0, baData.Length)
        Finally
            stream.Close()
        End Try
        Return True

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' This will read in the contents of a file as binary.
    ''' </summary>
    ''' <param name="badata">The content of the file as byte array</param>
    ''' <param name="sFilePath">The full path to the file</param>
    ''' <returns>The number of bytes read in</returns>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------
    Public Function ReadBinary(ByVal sFilePath As String, ByRef badata() As Byte) As Long
        ' The array is sized from FileInfo rather than from the stream. A 10-byte file gives
        ' ReDim badata(9), which is ten elements. An empty file gives a zero-length array and
        ' returns 0. Lengths over Integer.MaxValue overflow CInt.
        Dim lNumberOfBytesRead As Long
        'Create a file stream to read the file
        Dim stream As New FileStream(sFilePath, FileMode.Open, FileAccess.Read)
        Try
            'Create a fileinfo object to get the size of the file
            Dim fileinfo As New FileInfo(sFilePath)

            'Resize the Array
            ReDim badata(CInt(fileinfo.Length - 1))

            'Read the file data
            lNumberOfBytesRead = stream.Read(badata, 0, CInt(fileinfo.Length))
        Finally
            'CLose the stream
            stream.Close()
        End Try

        'Return the number of bytes read
        Return lNumberOfBytesRead
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' This will write text data to a file
    ''' </summary>
    ''' <param name="sData">A string containing the text to be written</param>
    ''' <param name="sFilePath">The path to the file</param>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------
    Public Function Write(ByVal sFilePath As String, ByVal sData As String) As Boolean

        Dim baData() As Byte
        Dim stream As New FileStream(sFilePath, FileMode.Create)
        ' GetBytes writes no byte order mark, so when Read loads this file it takes the no-BOM
        ' path and decodes as UTF-8.
        Dim encoder As Encoding = Encoding.UTF8
        baData = encoder.GetBytes(sData)
        Try
            stream.Write(baData, 0, baData.Length)
        Finally
            stream.Close()
        End Try
        Return True

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' This will read in the contents of a file
    ''' </summary>
    ''' <param name="sFilePath">String containing the full path and file name</param>
    ''' <returns>The data from the file is returned as string</returns>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------
    Public Function Read(ByVal sFilePath As String) As String
        ' This is sized the same way as ReadBinary. An empty file gives a zero-length array,
        ' which leads to the fallback below.
        Dim baData() As Byte
        'Create a file stream to read the file
        Dim stream As New FileStream(sFilePath, FileMode.Open, FileAccess.Read)
        Try
            'Create a fileinfo object to get the size of the file
            Dim fileinfo As New FileInfo(sFilePath)
            'Resize the Array
            ReDim baData(CInt(fileinfo.Length - 1))
            'Read the file data
            stream.Read(baData, 0, CInt(fileinfo.Length))
        Finally
            'CLose the stream
            stream.Close()
        End Try

        'Get the encoding
        Dim EncodingType As Encoding = GetEncodingType(baData)
        ' GetEncodingType returns Nothing for fewer than two bytes, including an empty file.
        ' The byte order mark, as long as the encoding's preamble, is not part of the text.
        If EncodingType Is Nothing Then EncodingType = Encoding.ASCII
        'Convert the data to a string
        Return EncodingType.GetString(baData, EncodingType.GetPreamble.Length, baData.Length - EncodingType.GetPreamble.Length)

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' This trys to deterimine the encoding type of a binary string based on
    ''' the Byte Order Mark flags. If those aren't present it assumes UTF-8 without a mark
    ''' </summary>
    ''' <param name="badata">data to be analyzed as byte array</param>
    ''' <returns>the determined encoding</returns>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------
    Public Function GetEncodingType(ByRef badata() As Byte) As Encoding
        'The first 2, 3 or 4 bytes of binary files contain information
        'about the encoding of the file. The following table defines these
        'byte order markings.
        '
        '00 00 FE FF    UTF-32, big-endian
        'FF FE 00 00    UTF-32, little-endian
        'FE FF          UTF-16, big-endian
        'FF FE          UTF-16, little-endian
        'EF BB BF       UTF-8
        '
        'WHat this will mean if the byte array starts with the E, BB, BF 
        'then the file is UTF8 If we see FF FE the file is Unicode. If
        'we see FE, FF then the file is BigEndianUnicode, if we don't see
        'the any of these then we assume that the file is in UTF-8, which
        'reads ASCII text the same

        If badata.Length < 2 Then
            ' Fewer than two bytes returns Nothing rather than ASCII, so callers must handle
            ' Nothing.
            Exit Function
        End If

        ' The UTF-32 little-endian mark is tested before the UTF-16 one it begins with. The
        ' UTF-32 big-endian mark is not tested.
        If (badata(0) = &HFE And badata(1) = &HFF) Then
            Return Encoding.BigEndianUnicode
        ElseIf ((badata.Length >= 4) AndAlso (badata(0) = &HFF And badata(1) = &HFE And badata(2) = 0 And badata(3) = 0)) Then
            Return Encoding.UTF32
        ElseIf (badata(0) = &HFF And badata(1) = &HFE) Then
            Return Encoding.Unicode
        ElseIf ((badata.Length >= 3) AndAlso (badata(0) = &HEF And badata(1) = &HBB And badata(2) = &HBF)) Then
            ' AndAlso checks the length before badata(2) is read. For example, the two bytes
            ' EF BB fall through to UTF-8 without a mark.
            Return Encoding.UTF8
        Else
            ' Without a recognised mark the text is taken as UTF-8 with no mark to skip, as Write
            ' stores it.
            Return New UTF8Encoding(False)
        End If


    End Function
End Class
