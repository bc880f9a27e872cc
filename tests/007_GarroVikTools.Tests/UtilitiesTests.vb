Imports System.ComponentModel
Imports System.Text

Public Class UtilitiesTests

    ''' <summary>
    ''' The nine ASCII digits are the usual input for CRC check values; every checksum assertion
    ''' below runs over these bytes.
    ''' </summary>
    Private Shared ReadOnly CheckBytes As Byte() = Encoding.ASCII.GetBytes("123456789")

    ''' <summary>
    ''' A GUID in N form (32 hex digits, no hyphens) gives each call its own file in the temp
    ''' folder, so tests do not share a file; each test deletes its file itself.
    ''' </summary>
    Private Shared Function TempFile(ext As String) As String
        Return Path.Combine(Path.GetTempPath(), "garrovik_" & Guid.NewGuid().ToString("N") & ext)
    End Function

    <Fact>
    Public Sub CsvWritesAndReadsWithTheChosenDelimiter()
        Dim strFile = TempFile(".csv")
        Dim oCSV As New clsCSVReaderWriter(strFile, ";")
        oCSV.addToCache("Name", "Value", "")
        ' The third field is stored with its own quotes around x;y. Reading it back yields x;y, so
        ' the quotes protect the delimiter and are dropped on read; the integer 1 comes back as
        ' the string 1, and the header's empty field as an empty string.
        oCSV.addToCache("a", 1, """x;y""")
        Assert.True(oCSV.flush())
        Dim lstRows = New clsCSVReaderWriter(strFile, ";").readFile()
        Assert.Equal(2, lstRows.Count)
        Assert.Equal({"Name", "Value", ""}, lstRows(0))
        Assert.Equal({"a", "1", "x;y"}, lstRows(1))
        File.Delete(strFile)
    End Sub

    <Fact>
    Public Sub CsvAppendsEachLineOnceAcrossWritesAndFlushes()
        Dim strFile = TempFile(".csv")
        ' With Append set, lines given to write and lines cached and then flushed each end up in
        ' the file exactly once, in call order, so a flush writes only what was cached since the
        ' previous one.
        Dim oCSV As New clsCSVReaderWriter(strFile) With {.Append = True}
        oCSV.write("a")
        oCSV.write("b")
        oCSV.addToCache("c")
        Assert.True(oCSV.NeedsFlush)
        oCSV.flush()
        oCSV.addToCache("d")
        oCSV.flush()
        Assert.False(oCSV.NeedsFlush)
        Assert.Equal({"a", "b", "c", "d"}, File.ReadAllLines(strFile))
        File.Delete(strFile)
    End Sub

    <Fact>
    Public Sub CsvWithoutAppendReplacesTheFileOnceAndKeepsEachLineSaved()
        Dim strFile = TempFile(".csv")
        ' The old line must go: without Append only the first write replaces the file, and every
        ' later write or flush adds to it, which yields a, b, c, d.
        File.WriteAllText(strFile, "old" & vbCrLf)
        Dim oCSV As New clsCSVReaderWriter(strFile)
        oCSV.write("a")
        oCSV.write("b")
        oCSV.addToCache("c")
        oCSV.flush()
        oCSV.addToCache("d")
        oCSV.flush()
        Assert.Equal({"a", "b", "c", "d"}, File.ReadAllLines(strFile))
        File.Delete(strFile)
    End Sub

    <Fact>
    Public Sub Crc16VariantsGiveTheirCheckValues()
        Assert.Equal(&H29B1, clsCRC.calcChksumCRC16(CheckBytes))
        ' Both static CCITT routines give 0x29B1 over the nine bytes; the instance method over the
        ' same text gives 0x31C3, which matches the zero-start variant below.
        Assert.Equal(&H29B1, clsCRC.calculateCRC16CCITT1021(CheckBytes, CheckBytes.Length))
        Assert.Equal(&H31C3, New clsCRC().calculateCRC16("123456789"))
        ' The digits are padded with one zero byte on each side (11 bytes). The expected value
        ' equals the plain 9-byte checksum, so the call covers indices 1 up to but not including
        ' 10 and neither padding byte.
        Dim image = {CByte(0)}.Concat(CheckBytes).Concat({CByte(0)}).ToArray()
        Assert.Equal(&H29B1, clsCRC.calcCrc16(image, 1, 10))

        Assert.Equal(&H29B1US, New clcCRC16Implementations(clcCRC16Implementations.InitialCrcValue.NonZeroFFFF, clcCRC16Implementations.Crc16Mode.CCITT1021).ComputeChecksum(CheckBytes))
        Assert.Equal(&H31C3US, New clcCRC16Implementations(clcCRC16Implementations.InitialCrcValue.Zeros, clcCRC16Implementations.Crc16Mode.CCITT1021).ComputeChecksum(CheckBytes))
        Assert.Equal(&HE5CCUS, New clcCRC16Implementations(clcCRC16Implementations.InitialCrcValue.NonZero1D0F, clcCRC16Implementations.Crc16Mode.CCITT1021).ComputeChecksum(CheckBytes))
        Assert.Equal(&HAEE7US, New clcCRC16Implementations(clcCRC16Implementations.InitialCrcValue.NonZeroFFFF, clcCRC16Implementations.Crc16Mode.StandardMODBUS8005).ComputeChecksum(CheckBytes))
        Assert.Equal(&H5502US, New clcCRC16Implementations(clcCRC16Implementations.InitialCrcValue.NonZeroFFFF, clcCRC16Implementations.Crc16Mode.Poly1189).ComputeChecksum(CheckBytes))
        ' The byte form puts the high byte first: 0x29B1 becomes 0x29, 0xB1.
        Assert.Equal({CByte(&H29), CByte(&HB1)}, New clcCRC16Implementations(clcCRC16Implementations.InitialCrcValue.NonZeroFFFF, clcCRC16Implementations.Crc16Mode.CCITT1021).ComputeChecksumBytes(CheckBytes))

        Assert.Equal(&H2189US, New clsCRC16KermitArc(clsCRC16KermitArc.Crc16Mode.Kermit).ComputeChecksum(CheckBytes))
        Assert.Equal(&HBB3DUS, New clsCRC16KermitArc(clsCRC16KermitArc.Crc16Mode.CRC16Arc).ComputeChecksum(CheckBytes))
        Assert.Equal(&HE5CCUS, New CRC16CCITT_0xE5CC().ComputeChecksum(CheckBytes))
    End Sub

    <Fact>
    Public Sub Crc16E5CCTakesEmptyAndLargeData()
        ' With no bytes the result is 0x1D0F, the same value the NonZero1D0F start option names.
        Assert.Equal(&H1D0FUS, New CRC16CCITT_0xE5CC().ComputeChecksum(New Byte() {}))
        ' 70000 bytes run past 65535, the largest 16-bit count, with values cycling from 0 to 250;
        ' the dedicated class must agree with the general implementation over all of them.
        Dim bytes = Enumerable.Range(0, 70000).Select(Function(i) CByte(i Mod 251)).ToArray()
        Assert.Equal(New clcCRC16Implementations(clcCRC16Implementations.InitialCrcValue.NonZero1D0F, clcCRC16Implementations.Crc16Mode.CCITT1021).ComputeChecksum(bytes),
                     New CRC16CCITT_0xE5CC().ComputeChecksum(bytes))
    End Sub

    <Fact>
    Public Sub MruShowsTheNewestPathFirstWithoutDuplicates()
        Dim oMenu As New Windows.Forms.ToolStripMenuItem("Recent")
        Dim oMRU As New clsMRU(oMenu)
        Assert.False(oMenu.Enabled)
        oMRU.addMRUFilePath("/data/a.lpf")
        oMRU.addMRUFilePath("/data/b.lpf")
        ' Adding a again moves it to the top instead of listing it twice, which leaves a first, b
        ' second and two entries.
        oMRU.addMRUFilePath("/data/a.lpf")
        Assert.True(oMenu.Enabled)
        Assert.Equal("/data/a.lpf", oMRU.MRUPath1)
        Assert.Equal("/data/b.lpf", oMRU.MRUPath2)
        Assert.Equal(2, oMRU.MruListArray.Count)
        Assert.Equal("&1. /data/a.lpf", oMenu.DropDownItems(0).Text)
        Dim strClicked As String = Nothing
        AddHandler oMRU.eventMRUClick, Sub(p) strClicked = p
        ' Clicking the second entry raises eventMRUClick with that entry's path.
        oMenu.DropDownItems(1).PerformClick()
        Assert.Equal("/data/b.lpf", strClicked)
    End Sub

    <Fact>
    Public Sub MruRemovingTheLastPathLeavesNoEntryShown()
        Dim oMenu As New Windows.Forms.ToolStripMenuItem("Recent")
        Dim oMRU As New clsMRU(oMenu)
        oMRU.addMRUFilePath("/data/a.lpf")
        ' Removing the only path hides its menu item rather than deleting it, and the menu is
        ' disabled again.
        oMRU.removeMRUFilePath("/data/a.lpf")
        Assert.False(oMenu.DropDownItems(0).Available)
        Assert.False(oMenu.Enabled)
    End Sub

    <Fact>
    Public Sub DateTimeParserReadsDateAndTimeAndKeywords()
        ' The date is read day first, so 05.03.2024 is March 5; Item3 returns it as month/day/year
        ' and Item4 returns the time as hours:minutes.
        Dim r = DateTimeParser.ParseCustomDateTime("05.03.2024 14:30")
        Assert.True(r.Item1)
        Assert.Equal(New DateTime(2024, 3, 5, 14, 30, 0), r.Item2)
        Assert.Equal("03/05/2024", r.Item3)
        Assert.Equal("14:30", r.Item4)
        ' Keywords resolve against today: tomorrow 8pm is midnight today plus one day and 20
        ' hours. The text next week is not understood, so Item1 reports failure.
        Dim t = DateTimeParser.ParseCustomDateTime("tomorrow 8pm")
        Assert.True(t.Item1)
        Assert.Equal(DateTime.Today.AddDays(1).AddHours(20), t.Item2)
        Assert.False(DateTimeParser.ParseCustomDateTime("next week").Item1)
    End Sub

    <Fact>
    Public Sub DateTimeParserReadsASpacedAmPmMarker()
        Assert.Equal(New DateTime(2024, 3, 5, 20, 30, 0), DateTimeParser.ParseCustomDateTime("05.03.2024 8:30 PM").Item2)
        ' A marker set off by a space is read too: 8:30 PM is 20:30, and today's date is used when
        ' no date is given.
        Assert.Equal(DateTime.Today.AddHours(20).AddMinutes(30), DateTimeParser.ParseCustomDateTime("8:30 PM").Item2)
    End Sub

    <Fact>
    Public Sub ConvertTurnsBytesIntoHexAndNumbers()
        ' Hex digits are read in either case; the output uses capitals, and the address form puts
        ' a colon between bytes.
        Dim bytes = clsConvert.convertHexStringToBytes("0aFF12")
        Assert.Equal({CByte(&HA), CByte(&HFF), CByte(&H12)}, bytes)
        Assert.Equal("0AFF12", clsConvert.convertBytesToHexString(bytes))
        Assert.Equal("0A:FF:12", clsConvert.convertBytesToAddressHexString(bytes))
        ' Passing True reads the two bytes from index 1 with the first as the high byte (0xFF12);
        ' without it the first byte is the low one (0x12FF).
        Assert.Equal(&HFF12US, clsConvert.convertByteArray2UInt16(bytes, 1, 2, True))
        Assert.Equal(&H12FFUS, clsConvert.convertByteArray2UInt16(bytes, 1, 2))
        ' Three bytes from index 0 are read low byte first, so 0x0A, 0xFF, 0x12 give 0x12FF0A,
        ' with the missing top byte taken as zero.
        Assert.Equal(&H12FF0A, clsConvert.convertByteArray2Int32(bytes, 0, 3))
    End Sub

    <Fact>
    Public Sub ConvertWrapsThirtyTwoAndSixtyFourBitValuesExactly()
        ' The conversions keep the bit pattern: 3000000000 minus 2^32 (4294967296) is -1294967296,
        ' ULong.MaxValue becomes -1, 2^63+1 becomes Long.MinValue + 1, and -1 maps back to
        ' ULong.MaxValue.
        Dim u32 As UInteger = 3000000000UI
        Assert.Equal(-1294967296, clsConvert.convertUInt32ToInt32(u32))
        Assert.Equal(-1L, clsConvert.convertUInt64ToInt64(ULong.MaxValue))
        Assert.Equal(Long.MinValue + 1, clsConvert.convertUInt64ToInt64(9223372036854775809UL))
        Assert.Equal(ULong.MaxValue, clsConvert.convertInt64ToUInt64(-1))
        Assert.Equal(9223372036854775807UL, clsConvert.convertInt64ToUInt64(Long.MaxValue))
    End Sub

    <Fact>
    Public Sub HtmlConverterEscapesTheAmpersand()
        ' The converter is reached by reflection through its GetInstance property. Every ampersand
        ' is escaped, even one that already starts &lt;, which becomes &amp;lt;, while the bare <
        ' becomes &lt;.
        Dim t = GetType(clsConvert).Assembly.GetType("GarroVik.Tools.Utilities.clsHTMLCharacterConverter")
        Dim conv = t.GetProperty("GetInstance").GetValue(Nothing)
        Assert.Equal("a?x=1&amp;y=&amp;lt;&lt;", t.GetMethod("cleanupString").Invoke(conv, {"a?x=1&y=&lt;<"}))
    End Sub

    <Fact>
    Public Sub SysInfoTellsWindows10OrHigherByTheMajorVersion()
        Assert.Equal(Environment.OSVersion.Version.Major >= 10, clsSysInfo.isStartedOnWindows10OrHigher())
    End Sub

    Public Class Item
        Public Property Name As String
        Public Property Size As Integer
    End Class

    <Fact>
    Public Sub SearchFilterCollectionFiltersAndSortsItsList()
        Dim lst As IList = New List(Of Item) From {
            New Item With {.Name = "motor A", .Size = 3}, New Item With {.Name = "handset", .Size = 1},
            New Item With {.Name = "motor B", .Size = 2}}
        Dim oView As New clsSearchFilterCollection(lst)
        ' Includes keeps the two names that contain motor; the ascending Size sort then puts motor
        ' B (2) before motor A (3).
        oView.applyFilter("Name", "motor", clsSearchFilterCollection.FilterOperandEnum.Includes)
        oView.applySort("Size", ListSortDirection.Ascending)
        Assert.Equal(2, oView.Count)
        Assert.Equal("motor B", CType(oView(0), Item).Name)
        Assert.Equal("motor A", CType(oView(1), Item).Name)
        ' Once the filter is removed all three items return and the sort still holds, so handset
        ' (size 1) comes first.
        oView.RemoveFilter()
        Assert.Equal(3, oView.Count)
        Assert.Equal("handset", CType(oView(0), Item).Name)
    End Sub

    <Fact>
    Public Sub SegmentDisplayDecodesAndPostProcessesHandsetText()
        ' Each byte decodes to one character: 0x6D to 5, 0x00 to a blank and 0x66 to 4.
        Dim strText = String.Concat({&H6D, 0, 0, &H66}.Select(Function(b) clsSegmentDisplay.DecodeDigit(CByte(b))))
        Assert.Equal("5  4", strText)
        ' Post-processing rewrites the decoded text, turning 5  4 into S  4; the three-byte
        ' sequence on the next line comes out as OFF.
        Assert.Equal("S  4", clsSegmentDisplay.PostProcessHandsetDisplay(strText))
        Assert.Equal("OFF", clsSegmentDisplay.PostProcessHandsetDisplay(String.Concat({&H3F, &H71, &H71}.Select(Function(b) clsSegmentDisplay.DecodeDigit(CByte(b))))))
        Assert.Equal("?", clsSegmentDisplay.DecodeDigit(&H1))
        ' A byte with no known pattern decodes to ?, and the text ?? is post-processed to an empty
        ' string.
        Assert.Equal("", clsSegmentDisplay.PostProcessHandsetDisplay("??"))
    End Sub

    <Fact>
    Public Sub FilePathNamesAFileInsideAZip()
        ' An empty plain path together with a container and an inner name denotes a file inside
        ' the zip, and it prints as container (inner).
        Dim oInZip As New SFilePath("", "c:\data\set.zip", "param.xml")
        Assert.True(oInZip.HasContainerFilePath)
        Assert.False(oInZip.HasFilePath)
        Assert.Equal("c:\data\set.zip (param.xml)", oInZip.ToString())
        Dim oPlain As New SFilePath("c:\data\param.xml")
        Assert.True(oPlain.HasFilePath)
        Assert.False(oPlain.HasContainerFilePath)
        ' A lone container path, with its extension in capitals, prints as an empty string.
        Assert.Equal("", New SFilePath("c:\data\set.ZIP").ToString())
    End Sub

    <Fact>
    Public Sub ByteEnumClassLooksUpItsMembers()
        Dim oGood = clsByteEnumImplementationExample2.Good
        Assert.Equal(CByte(4), oGood.Key)
        Assert.Equal(CByte(3), oGood.GetByName("Medium2").Key)
        Assert.Equal("Awesome2", oGood.GetByKey(5).Name)
        Assert.True(oGood.IsKeyDefined(1))
        Assert.False(oGood.IsNameDefined("Medium"))
    End Sub

    <Fact>
    Public Sub ClonerCopiesAnObjectIntoADerivedType()
        Dim oSource As New clsTestObject("name", 42)
        Dim oClone = CType(clsCloner.Clone(oSource, GetType(clsTestObjectSub)), clsTestObjectSub)
        Assert.Equal("name", oClone.testString)
        Assert.Equal(42, oClone.testInteger)
        ' A derived object cannot be cloned into its base type. xUnit's Assert.Throws matches the
        ' exact type, so the call must throw System.Exception itself.
        Assert.Throws(Of Exception)(Function() clsCloner.Clone(New clsTestObjectSub, GetType(clsTestObject)))
    End Sub

    <Fact>
    Public Sub MethodInvokerCreatesAClassFromAnAssemblyFileAndCallsItByName()
        Dim oInstance As Object = Nothing
        ' The return codes are 0 on success, -10 when the type is not in the assembly file and -20
        ' when no method has the given name; the property setter is reached by its accessor name.
        Assert.Equal(0, clsMethodInvoker.GetInvokeClassByFileNameOrPath(False, GetType(clsTestObject).Assembly.Location, "GarroVik.Tools.Utilities.clsTestObject", oInstance))
        Dim oResult As Object = Nothing
        Assert.Equal(0, clsMethodInvoker.InvokeMethod(oInstance, "set_testInteger", New Object() {7}, oResult))
        Assert.Equal(7, CType(oInstance, clsTestObject).testInteger)
        Assert.Equal(-20, clsMethodInvoker.InvokeMethod(oInstance, "noSuchMethod", Nothing, oResult))
        Assert.Equal(-10, clsMethodInvoker.GetInvokeClassByFileNameOrPath(False, GetType(clsTestObject).Assembly.Location, "GarroVik.Tools.NoSuchClass", oInstance))
    End Sub

    <Fact>
    Public Sub RunningStatisticsFollowTheValues()
        Dim oStats As New clsRunningStatistics
        ' Worked case: the sum is 40 and the mean 5, and the squared deviations add up to
        ' 9+1+1+1+0+0+4+16 = 32. The variance is 32/7, dividing by n-1; dividing by n would give
        ' 4.
        For Each d In {2.0, 4.0, 4.0, 4.0, 5.0, 5.0, 7.0, 9.0}
            oStats.update(d)
        Next
        Assert.Equal(8, oStats.Count)
        Assert.Equal(5.0, oStats.Mean, 10)
        Assert.Equal(40.0, oStats.Sum, 10)
        Assert.Equal(32.0 / 7.0, oStats.Variance, 10)
    End Sub

    <Fact>
    Public Sub SingleInstanceMutexIsHeldUntilReleased()
        ' setMutex holds a named mutex, and opening a mutex of the same name reports it as already
        ' existing until releaseMutex is called.
        Assert.True(clsSingleInstanceMutex.setMutex(clsSingleInstanceMutex.enMutexType.LOCAL))
        Dim bCreated As Boolean
        Using oOther As New Threading.Mutex(False, clsSingleInstanceMutex.MutexName, bCreated)
        End Using
        Assert.False(bCreated)
        ' The release lets the other mutex test take the name again; xUnit runs the tests of one
        ' class one after another, so the two do not overlap.
        clsSingleInstanceMutex.releaseMutex()
    End Sub

    <Fact>
    Public Sub SingleInstanceMutexCanBeTakenAgainAfterRelease()
        Assert.True(clsSingleInstanceMutex.setMutex(clsSingleInstanceMutex.enMutexType.LOCAL))
        clsSingleInstanceMutex.releaseMutex()
        Assert.True(clsSingleInstanceMutex.setMutex(clsSingleInstanceMutex.enMutexType.LOCAL))
        clsSingleInstanceMutex.releaseMutex()
    End Sub

    <Fact>
    Public Sub SettingsAreReadFromAndWrittenToAConfigFile()
        Dim strFile = TempFile(".config")
        File.WriteAllText(strFile,
"<?xml version=""1.0"" encoding=""utf-8""?>
<configuration>
  <configSections>
    <sectionGroup name=""applicationSettings"" type=""System.Configuration.ApplicationSettingsGroup, System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089"">
      <section name=""Test.My.MySettings"" type=""System.Configuration.ClientSettingsSection, System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089"" />
    </sectionGroup>
  </configSections>
  <applicationSettings>
    <Test.My.MySettings>
      <setting name=""Level"" serializeAs=""String""><value>3</value></setting>
      <setting name=""Flag"" serializeAs=""String""><value>True</value></setting>
      <setting name=""Port"" serializeAs=""String""><value>COM1</value></setting>
    </Test.My.MySettings>
  </applicationSettings>
</configuration>")
        ' Each call reads the given file and looks up the group, the section and then the named
        ' setting, whose value is converted to the requested type. A missing setting yields the
        ' default passed last, here 7.
        Assert.Equal(3, clsSettings.getConfigInteger(strFile, "applicationSettings", "Test.My.MySettings", "Level", 0))
        Assert.True(clsSettings.getConfigBoolean(strFile, "applicationSettings", "Test.My.MySettings", "Flag", False))
        Assert.Equal(7, clsSettings.getConfigInteger(strFile, "applicationSettings", "Test.My.MySettings", "Missing", 7))
        Assert.True(clsSettings.setConfigString(strFile, "applicationSettings", "Test.My.MySettings", "Port", "COM4"))
        ' The write goes to the file, so the later read of Port returns COM4.
        Assert.Equal("COM4", clsSettings.getConfigString(strFile, "applicationSettings", "Test.My.MySettings", "Port", ""))
        File.Delete(strFile)
    End Sub

    <Fact>
    Public Sub UnparsableDateLeavesTheThreadCultureAsItWas()
        Dim oOld = System.Threading.Thread.CurrentThread.CurrentCulture
        ' A fixed culture is set so the result does not depend on the machine. The unparsable text
        ' must throw FormatException and leave the thread culture unchanged, and Finally restores
        ' the original culture for later tests.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Try
            Assert.Throws(Of FormatException)(Function() clsConvert.convertDateTimeToCulture("no date", "de-DE", "en-US"))
            Assert.Equal("en-US", System.Threading.Thread.CurrentThread.CurrentCulture.Name)
        Finally
            System.Threading.Thread.CurrentThread.CurrentCulture = oOld
        End Try
    End Sub

End Class
