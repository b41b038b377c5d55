Imports IniFileIo

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' xUnit builds a new instance for each test, so each test gets its own temporary file, deleted
''' again by Dispose.
''' </summary>
Public Class IniFileIoTests
    Implements IDisposable

    Private ReadOnly m_path As String = IO.Path.GetTempFileName()

    ''' <summary>
    ''' Writes raw text with no Ini file details section, so OpenFile is called without a product
    ''' and only needs the file to exist.
    ''' </summary>
    Private Function WriteIni(ByVal i_text As String) As ClIniFileIo
        IO.File.WriteAllText(m_path, i_text)
        Dim ini As New ClIniFileIo
        Assert.True(ini.OpenFile(m_path))
        Return ini
    End Function

    <Fact>
    Public Sub WrittenFileReadsBack()
        Dim ini As New ClIniFileIo
        Assert.True(ini.CreateFile(m_path, "product A", "1.0.0"))
        ini.AddChapter("values")
        ini.AddKeyString("name", "Lamp One")
        ini.AddKeyInt("count", 42)
        ini.AddKeyString("ratio", "3,25")
        ini.AddKeyString("enabled", " True ")
        ini.AddKeyString("mask", "1F")
        ini.FinishCreateFile()

        Assert.True(ini.OpenFile(m_path, "product A", "1.0.0"))
        ' The section given in upper case still matches, while the value keeps its mixed case.
        Assert.Equal("Lamp One", ini.GetKeyString("VALUES", "name"))
        Assert.Equal(42, ini.GetKeyInt("values", "count"))
        Assert.Equal(3.25, ini.GetKeyNumeric("values", "ratio"), 9)
        Assert.True(ini.GetKeyBool("values", "enabled"))
        Assert.Equal(31, ini.GetHexValue("values", "mask"))
        Assert.True(ini.SectionExists("values", True))
        Assert.False(ini.SectionExists("other", False))
    End Sub

    <Fact>
    Public Sub OpenFileChecksProductAndVersion()
        Dim ini As New ClIniFileIo
        ini.CreateFile(m_path, "product A", "2.0")
        ini.FinishCreateFile()
        Assert.False(ini.OpenFile(m_path, "product B", "2.0"))
        Assert.True(ini.OpenFile(m_path, "product A", "2.0"))
        Assert.False(ini.OpenFile(m_path, "product A", "1.0.0"))
        ' With no version given, only the product is compared.
        Assert.True(ini.OpenFile(m_path, "product A"))
        Assert.False(ini.OpenFile(m_path & ".missing"))
    End Sub

    <Fact>
    Public Sub WritingNeedsAnOpenFileAndOnlyOneAtATime()
        Dim ini As New ClIniFileIo
        Assert.False(ini.AddChapter("early"))
        Assert.True(ini.CreateFile(m_path, "p", "1"))
        ' The second CreateFile is refused while the first writer is still open.
        Assert.False(ini.CreateFile(m_path & ".2", "p", "1"))
        ini.FinishCreateFile()
        ' After FinishCreateFile the writer is closed, so adding keys is refused again.
        Assert.False(ini.AddKeyString("late", "1"))
    End Sub

    <Fact>
    Public Sub TypedReadersRefuseMalformedValues()
        Dim ini = WriteIni("[v]" & vbLf & "neg=-2" & vbLf & "two_marks=1,2,3" & vbLf & "half=2.5" & vbLf & _
                           "lower=1f" & vbLf & "word=yes" & vbLf & "empty=" & vbLf)
        Assert.Equal(0.0, ini.GetKeyNumeric("v", "neg"))
        Assert.Equal(0.0, ini.GetKeyNumeric("v", "two_marks"))
        Assert.Equal(2, ini.GetKeyInt("v", "half"))
        Assert.Equal(0, ini.GetHexValue("v", "lower"))
        Assert.False(ini.GetKeyBool("v", "word"))
        Assert.Null(ini.GetKeyString("v", "empty"))
        Assert.Equal(0, ini.GetKeyInt("v", "missing"))
    End Sub

    <Fact>
    Public Sub KeyIsSearchedOnlyInItsOwnSection()
        ' The first line holds a [ with no ] after it, so it is not read as a header; [c] is the
        ' last line and so has no keys.
        Dim ini = WriteIni("title=[draft" & vbLf & "[a]" & vbLf & "x=1" & vbLf & "[b]" & vbLf & "y=2" & vbLf & "[c]" & vbLf)
        Assert.Equal("1", ini.GetKeyString("a", "x"))
        Assert.True(ini.SectionExists("c", False))
        ' The search for y stops at the [b] header, so a key of the next section is not found.
        Assert.Null(ini.GetKeyString("a", "y"))
        Assert.Equal("2", ini.GetKeyString("b", "y"))
        Assert.Null(ini.GetKeyString("c", "y"))
    End Sub

    <Fact>
    Public Sub SectionExistsCanIgnoreEmptySections()
        ' The blank line under [empty] is skipped and the [full] header ends it with no content,
        ' and [last] ends the file, so both count as absent when empty sections are ignored.
        Dim ini = WriteIni("[empty]" & vbLf & vbLf & "[full]" & vbLf & "k=v" & vbLf & "[last]" & vbLf)
        Assert.True(ini.SectionExists("empty", False))
        Assert.False(ini.SectionExists("empty", True))
        Assert.True(ini.SectionExists("full", True))
        Assert.False(ini.SectionExists("last", True))
    End Sub

    ''' <summary>
    ''' Removes the temporary file after each test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        IO.File.Delete(m_path)
    End Sub
End Class
