Imports System.IO
Imports System.Text
Imports Microsoft.Win32
Imports BRIRERA.Core.Util

Public Class UtilTests
    Public Sub New()
        Host.Start()
    End Sub

    <Fact>
    Public Sub RegistryValuesAreWrittenAndRead()
        ' The key is created first, so the writes below have a place to go.
        Registry.LocalMachine.CreateSubKey("SOFTWARE\BRIRERATest").Close()
        BRIRERARegistryConfig.Write("SOFTWARE\BRIRERATest", "Name", "value", eRegType.eString)
        BRIRERARegistryConfig.Write("SOFTWARE\BRIRERATest", "Count", "007", eRegType.eDWord)
        BRIRERARegistryConfig.Write("SOFTWARE\BRIRERATest", "On", True, eRegType.eBoolean)
        Assert.Equal("value", BRIRERARegistryConfig.Read("SOFTWARE\BRIRERATest", "Name"))
        ' DWord values come back as numbers in string form, so "007" is stored and read as "7".
        Assert.Equal("7", BRIRERARegistryConfig.Read("SOFTWARE\BRIRERATest", "Count", eRegType.eDWord))
        ' A Boolean written as True reads back as the string "True".
        Assert.Equal("True", BRIRERARegistryConfig.Read("SOFTWARE\BRIRERATest", "On", eRegType.eBoolean))
    End Sub

    <Fact>
    Public Sub FilesAreWrittenAndReadWithTheirEncoding()
        Dim oFile As New BRIRERA.Core.Util.File
        Dim sPath As String = Path.GetTempFileName()
        oFile.Write(sPath, "plain text")
        Assert.Equal("plain text", oFile.Read(sPath))
        oFile.Write(sPath, "café ünï")
        ' Read detects the encoding, so non-ASCII text survives the round trip.
        Assert.Equal("café ünï", oFile.Read(sPath))

        Dim baData() As Byte = {1, 2, 3, 250}
        oFile.WriteBinary(sPath, baData)
        Dim baRead() As Byte
        ' ReadBinary returns the byte count and fills baRead by reference.
        Assert.Equal(4L, oFile.ReadBinary(sPath, baRead))
        Assert.Equal(baData, baRead)

        IO.File.WriteAllText(sPath, "wide", Encoding.Unicode)
        ' Text written as UTF-16 with a byte order mark is detected and read back correctly.
        Assert.Equal("wide", oFile.Read(sPath))
        IO.File.WriteAllBytes(sPath, New Byte() {})
        ' An empty file reads as an empty string.
        Assert.Equal("", oFile.Read(sPath))

        ' Detection goes by byte order mark: FE FF gives big-endian UTF-16 and EF BB BF gives
        ' UTF-8.
        Assert.Same(Encoding.BigEndianUnicode, oFile.GetEncodingType(New Byte() {&HFE, &HFF}))
        Assert.Same(Encoding.UTF8, oFile.GetEncodingType(New Byte() {&HEF, &HBB, &HBF}))
        ' The two bytes EF BB also give UTF-8, checked by WebName because the instance may differ.
        ' A file with no mark gives Nothing.
        Assert.Equal("utf-8", oFile.GetEncodingType(New Byte() {&HEF, &HBB}).WebName)
        Assert.Null(oFile.GetEncodingType(New Byte() {65}))
    End Sub

    <Fact>
    Public Sub StringHelpersTrimEscapeAndExpand()
        Assert.Equal("x", Utils.TrimStr("--x--", "-"))
        Assert.Equal("x--", Utils.LTrimStr("--x--", "-"))
        Assert.Equal("--x", Utils.RTrimStr("--x--", "-"))
        ' A multi-character trim string is removed as a whole, as many times as it repeats: "ab"
        ' twice.
        Assert.Equal("x", Utils.LTrimStr("ababx", "ab"))
        Assert.Equal("x", Utils.RTrimStr("xabab", "ab"))
        Assert.Equal("a&lt;b &amp; c", Utils.EscapeXmlString("a<b & c"))
        ' Relative paths resolve against the base folder with ".." collapsed, so conf/../a.xml
        ' becomes base/a.xml, while absolute paths stay unchanged.
        Assert.Equal(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "a.xml"), Utils.ExpandRelativePath(Path.Combine("conf", "..", "a.xml")))
        Assert.Equal("/abs/a.xml", Utils.ExpandRelativePath("/abs/a.xml"))
        Assert.Equal(Environment.MachineName, Utils.GetThisComputerName())
    End Sub

    <Fact>
    Public Sub TimerAccumulatesUntilReset()
        Dim oTimer As New Timer
        oTimer.StartTimer()
        Threading.Thread.Sleep(30)
        ' StopTimer returns elapsed milliseconds, and 25 rather than 30 leaves room for coarse
        ' clock resolution.
        Assert.True(oTimer.StopTimer() >= 25)
        Assert.Equal(oTimer.ElapsedTime.ToString, oTimer.Duration)
        oTimer.ResetTimer()
        Assert.Equal(0.0, oTimer.ElapsedTime)
        ' NowAsString takes the form year-month-day:hours:minutes:seconds with seven fraction
        ' digits.
        Assert.Matches("^\d{4}-\d\d-\d\d:\d\d:\d\d:\d\d\.\d{7}$", Timer.NowAsString)
    End Sub
End Class
