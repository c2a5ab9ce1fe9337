' The INI library's calls at work on the file given, and on a second file beside it.
Module Program
    Sub Main(ByVal args() As String)
        ' The INI path comes from the first argument, so running with no arguments throws
        ' IndexOutOfRangeException.
        Dim FileINI As String = args(0)
        ' The second file sits beside the first and takes the whole first path plus ".second.ini",
        ' so "a.ini" gives "a.ini.second.ini".
        Dim SecondINI As String = FileINI & ".second.ini"
        Dim ini As New renmenia.functions.f_INI(FileINI)
        ini.write1("Weather", "Country", "ru")
        ini.write1("Weather", "ID", "5483")
        ini.write1("Skin", "Name", "Default")
        Console.WriteLine("write1: [Weather] Country, ID and [Skin] Name written to " & ini.FileName)
        Console.WriteLine("read1 [Weather] ID: " & ini.read1("Weather", "ID", "0"))
        ' Missing was never written, so read1 returns the default passed in.
        Console.WriteLine("read1 [Weather] Missing, default ""none"": " & ini.read1("Weather", "Missing", "none"))
        Console.WriteLine("SectionNames: " & String.Join(", ", ini.SectionNames().ToArray()))
        ini.DeleteSection1("Skin")
        Console.WriteLine("DeleteSection1 Skin, SectionNames: " & String.Join(", ", ini.SectionNames().ToArray()))
        ' By the tests, write2 also makes SecondINI the object's current file, so the reads below
        ' name their file through read2 rather than relying on read1.
        ini.write2(SecondINI, "HomeScreen", "PluginLabel", "%pn %t°C")
        Console.WriteLine("write2 [HomeScreen] PluginLabel to " & SecondINI)
        Console.WriteLine("read2 [Weather] Country of " & FileINI & ": " & ini.read2(FileINI, "Weather", "Country", "0"))
        Console.WriteLine("read2 [HomeScreen] PluginLabel of " & SecondINI & ": " & ini.read2(SecondINI, "HomeScreen", "PluginLabel", "0"))
        Console.WriteLine("--- " & FileINI)
        ' The raw text of both files shows what the writes and the deletion left on disk.
        Console.Write(File.ReadAllText(FileINI))
        Console.WriteLine("--- " & SecondINI)
        Console.Write(File.ReadAllText(SecondINI))
        Console.WriteLine("About: a message box")
        ini.About()
    End Sub
End Module
