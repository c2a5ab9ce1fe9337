''' <summary>
''' Checks f_INI against real files on disk. Each test instance makes its own temp folder named with
''' a fresh GUID, and Dispose deletes it with everything inside. xUnit builds a new instance for
''' every Fact, so no test sees another's file. Most tests write raw INI text first and then assert
''' what read1, SectionNames or the file text show, reading through a fresh f_INI to check what
''' reached the disk.
''' </summary>
Public Class f_INITests
    Implements IDisposable

    ''' <summary>
    ''' The "N" format drops the hyphens, and a fresh GUID gives each instance its own folder.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "f_INITests-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Field initializers run in declaration order before the constructor body, so Folder is
    ''' already set here and is created before any test runs.
    ''' </summary>
    Private ReadOnly FileINI As String = Path.Combine(Folder, "test.ini")

    Public Sub New()
        Directory.CreateDirectory(Folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub

    <Fact>
    Public Sub WriteIsReadBackAfterTheFileIsOpenedAnew()
        ' A section without keys takes a write too.
        File.WriteAllText(FileINI, "[Skin]" & vbCrLf)
        Dim ini As New renmenia.functions.f_INI(FileINI)
        ini.write1("Weather", "ID", "5483")
        ini.write1("Skin", "Name", "Default")
        ' Writing the same key again replaces its value, which is why the read below expects 27612
        ' and not 5483.
        ini.write1("Weather", "ID", "27612")
        Assert.Equal("27612", New renmenia.functions.f_INI(FileINI).read1("Weather", "ID", "0"))
        Assert.Equal("Default", New renmenia.functions.f_INI(FileINI).read1("Skin", "Name", "0"))
    End Sub

    <Fact>
    Public Sub MissingSectionOrKeyGivesTheDefault()
        File.WriteAllText(FileINI, "[Weather]" & vbCrLf & "ID=5483" & vbCrLf)
        Dim ini As New renmenia.functions.f_INI(FileINI)
        Assert.Equal("0", ini.read1("Skin", "Name", "0"))
        Assert.Equal("none", ini.read1("Weather", "Country", "none"))
    End Sub

    <Fact>
    Public Sub SectionNamesListsTheSectionsInFileOrder()
        File.WriteAllText(FileINI, "[Weather]" & vbCrLf & "ID=1" & vbCrLf & "[Skin]" & vbCrLf & "Name=a" & vbCrLf)
        Assert.Equal(New Object() {"Weather", "Skin"}, New renmenia.functions.f_INI(FileINI).SectionNames().ToArray())
    End Sub

    <Fact>
    Public Sub DeletedSectionLeavesTheFileAndMissingOneLeavesItAsItWas()
        Dim Text As String = "; settings" & vbCrLf & "[Weather]" & vbCrLf & "ID=1" & vbCrLf & "[Skin]" & vbCrLf & "Name=a" & vbCrLf
        File.WriteAllText(FileINI, Text)
        Dim ini As New renmenia.functions.f_INI(FileINI)
        ' A missing name must leave the text exactly as it was, comment line included.
        ini.DeleteSection1("Missing")
        Assert.Equal(Text, File.ReadAllText(FileINI))
        ini.DeleteSection1("Weather")
        ' Removing Weather also drops the leading comment line, and the expected lines end with a
        ' blank one after Name=a.
        Assert.Equal(New String() {"[Skin]", "Name=a", ""}, File.ReadAllLines(FileINI))
    End Sub

    <Fact>
    Public Sub Read2AndWrite2MoveToTheOtherFile()
        Dim SecondINI As String = Path.Combine(Folder, "second.ini")
        Dim ini As New renmenia.functions.f_INI(FileINI)
        ini.write1("Weather", "ID", "1")
        ini.write2(SecondINI, "Skin", "Name", "a")
        ' write2 makes the second file the object's current one.
        Assert.Equal(SecondINI, ini.FileName)
        Assert.Equal("0", ini.read1("Weather", "ID", "0"))
        ' read2 switches the object back to FileINI, so read1 on the next line misses Skin, which
        ' was written only to the second file.
        Assert.Equal("1", ini.read2(FileINI, "Weather", "ID", "0"))
        Assert.Equal("0", ini.read1("Skin", "Name", "0"))
        Assert.Equal("a", ini.read2(SecondINI, "Skin", "Name", "0"))
        Assert.Equal(New Object() {"Skin"}, New renmenia.functions.f_INI(SecondINI).SectionNames().ToArray())
    End Sub

    <Fact>
    Public Sub ReadingRules()
        ' Lines are joined by CRLF with no newline after the last, so Extra=x ends the file.
        File.WriteAllText(FileINI, String.Join(vbCrLf, New String() {
            "Global=1", "; comment", "", "[Weather]", "  ; indented comment  ", "ID=1", "ID=2", "  Country = ru  ", "Label=a=b", "",
            "[Skin]", "Name=a", "[Weather]", "ID=3", "Extra=x"}))
        Dim ini As New renmenia.functions.f_INI(FileINI)
        ' Keys before the first section, comments and blank lines are skipped; line, key and value are trimmed.
        Assert.Equal(New Object() {"Weather", "Skin"}, ini.SectionNames().ToArray())
        Assert.Equal("ru", ini.read1("Weather", "Country", "0"))
        ' A key met twice keeps its first value.
        Assert.Equal("1", ini.read1("Weather", "ID", "0"))
        ' Only the first "=" splits the line.
        Assert.Equal("a=b", ini.read1("Weather", "Label", "0"))
        ' The keys under a section met twice are skipped.
        Assert.Equal("0", ini.read1("Weather", "Extra", "0"))
    End Sub
End Class
