Imports System.IO.Compression

Public Class ExtractionEngineTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder under the system temp path, named with a hyphen-free
    ''' GUID, so tests do not share files.
    ''' </summary>
    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), "unzip-tests-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(root)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(root, True)
    End Sub

    ''' <summary>
    ''' Writes one text entry per pair into a new archive under root, creating missing parent
    ''' folders first; a key with a slash becomes an entry inside a subfolder.
    ''' </summary>
    Private Function MakeZip(relativePath As String, entries As Dictionary(Of String, String)) As String
        Dim zipPath = Path.Combine(root, relativePath)
        Directory.CreateDirectory(Path.GetDirectoryName(zipPath))
        Using archive = ZipFile.Open(zipPath, ZipArchiveMode.Create)
            For Each pair In entries
                Using writer As New StreamWriter(archive.CreateEntry(pair.Key).Open())
                    writer.Write(pair.Value)
                End Using
            Next
        End Using
        Return zipPath
    End Function

    <Fact>
    Public Async Function ExtractsEachZipWhereItLiesAndDeletesIt() As Task
        Dim topZip = MakeZip("top.zip", New Dictionary(Of String, String) From {{"a.txt", "new a"}, {"sub/b.txt", "b"}})
        Dim nestedZip = MakeZip(Path.Combine("n1", "n2", "c.zip"), New Dictionary(Of String, String) From {{"c.txt", "c"}})
        ' An existing a.txt beside top.zip checks that extraction overwrites it rather than
        ' skipping or failing.
        File.WriteAllText(Path.Combine(root, "a.txt"), "old a")
        ' The scan total and the freed space are both expected to equal the summed byte size of
        ' the two archives, since both get deleted.
        Dim totalSize = New FileInfo(topZip).Length + New FileInfo(nestedZip).Length

        Dim engine As New ExtractionEngine()
        Dim progress As New List(Of String)
        Dim completed As Object() = Nothing
        AddHandler engine.ProgressChanged, Sub(current, total, fileName, startTime) progress.Add($"{current}/{total} {fileName}")
        AddHandler engine.ExtractionCompleted, Sub(ok, err, total, freed, elapsed) completed = {ok, err, total, freed}

        ' The scan must count the archive two folders deep as well as the top one.
        Assert.Equal((2, totalSize), Await engine.ScanZipsAsync(root))
        Await engine.StartExtractionAsync(root)

        Assert.Equal("new a", File.ReadAllText(Path.Combine(root, "a.txt")))
        Assert.Equal("b", File.ReadAllText(Path.Combine(root, "sub", "b.txt")))
        Assert.Equal("c", File.ReadAllText(Path.Combine(root, "n1", "n2", "c.txt")))
        Assert.False(File.Exists(topZip))
        Assert.False(File.Exists(nestedZip))
        Assert.Equal(2, progress.Count)
        ' Only the counter prefix is checked, so this test does not fix the order in which the two
        ' archives are processed.
        Assert.StartsWith("1/2 ", progress(0))
        Assert.StartsWith("2/2 ", progress(1))
        Assert.Equal(New Object() {2, 0, 2, totalSize}, completed)
    End Function

    <Fact>
    Public Async Function CorruptZipCountsAsErrorAndStays() As Task
        Dim goodZip = MakeZip("good.zip", New Dictionary(Of String, String) From {{"g.txt", "g"}})
        Dim badZip = Path.Combine(root, "bad.zip")
        ' Plain text under a .zip name is found by the scan but cannot be opened as an archive.
        File.WriteAllText(badZip, "not a zip archive")
        Dim goodSize = New FileInfo(goodZip).Length

        Dim engine As New ExtractionEngine()
        Dim completed As Object() = Nothing
        AddHandler engine.ExtractionCompleted, Sub(ok, err, total, freed, elapsed) completed = {ok, err, total, freed}
        Await engine.StartExtractionAsync(root)

        ' One success, one error, two in total, and freed space counts only the good archive,
        ' because the corrupt one is kept.
        Assert.Equal(New Object() {1, 1, 2, goodSize}, completed)
        Assert.True(File.Exists(badZip))
        Assert.False(File.Exists(goodZip))
    End Function

    <Fact>
    Public Async Function FolderWithoutZipsScansAsNothing() As Task
        File.WriteAllText(Path.Combine(root, "readme.txt"), "no archives here")
        Assert.Equal((0, 0L), Await New ExtractionEngine().ScanZipsAsync(root))
    End Function

    <Fact>
    Public Sub FormatsSizesAndDurations()
        ' 512 is below 1024 and stays in bytes; 2048 is exactly 2 KB with no decimals; 1572864 is
        ' 1.5 × 1024² with one decimal; 2147483648 is 2 × 1024³ with two, in the current culture's
        ' number format.
        Assert.Equal("512 B", ExtractionEngine.FormatFileSize(512))
        Assert.Equal("2 KB", ExtractionEngine.FormatFileSize(2048))
        Assert.Equal((1.5).ToString("N1") & " MB", ExtractionEngine.FormatFileSize(1572864))
        Assert.Equal((2.0).ToString("N2") & " GB", ExtractionEngine.FormatFileSize(2147483648L))
        ' 125 seconds is 2 minutes 5 seconds as mm:ss; 3725 is 1 h 2 min 5 s and adds an hours
        ' field; a negative duration shows as zero.
        Assert.Equal("02:05", ExtractionEngine.FormatDuration(125))
        Assert.Equal("01:02:05", ExtractionEngine.FormatDuration(3725))
        Assert.Equal("00:00", ExtractionEngine.FormatDuration(-5))
    End Sub
End Class
