Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports Xunit

' Each test runs the built tconvert.exe in a fresh temporary folder, as a user would.
Public Class JobTests

    ''' <summary>
    ''' xUnit makes a new class instance for each test, so each test gets its own random folder
    ''' under the temp path.
    ''' </summary>
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    Private Function Run(arguments As String) As String
        ' Runs the tconvert.exe that sits beside the test assembly, with the folder as working
        ' directory, so bare names like "a.tif" resolve there; only standard output is captured.
        Dim info As New ProcessStartInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "tconvert.exe"), arguments) With {
            .WorkingDirectory = folder, .UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(info)
            ' Reading all output before WaitForExit keeps a full output pipe from stalling the
            ' child.
            Dim text As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return text
        End Using
    End Function

    <Fact>
    Public Sub NoArgumentPrintsUsage()
        Assert.StartsWith("Usage: tconvert.exe somefile.tif", Run(""))
    End Sub

    <Fact>
    Public Sub OneFileIsWrittenAsGifBesideIt()
        Dim tif As New Bitmap(30, 20)
        tif.Save(Path.Combine(folder, "a.tif"), ImageFormat.Tiff)
        tif.Save(Path.Combine(folder, "my scan.tif"), ImageFormat.Tiff)
        Assert.Contains("Converted to a.tif.gif", Run("a.tif"))
        Using gif As New Bitmap(Path.Combine(folder, "a.tif.gif"))
            Assert.Equal(ImageFormat.Gif.Guid, gif.RawFormat.Guid)
            Assert.Equal(New Size(30, 20), gif.Size)
        End Using
        ' The name is passed unquoted, so the program receives two arguments, "my" and "scan.tif",
        ' yet the GIF must still appear under the full name.
        Run("my scan.tif")
        Assert.True(File.Exists(Path.Combine(folder, "my scan.tif.gif")))
    End Sub

    <Fact>
    Public Sub UnreadableFilePrintsReasonThenUsage()
        Dim text As String = Run("missing.tif")
        Assert.StartsWith(">>> ", text)
        ' The reason comes first, so "Usage: " must start after the four characters of ">>> ".
        Assert.True(text.IndexOf("Usage: ") > 4)
        Assert.Empty(Directory.GetFiles(folder, "*.gif"))
    End Sub

    <Fact>
    Public Sub AllConvertsEachTifAndGoesOnPastAFailure()
        Dim tif As New Bitmap(30, 20)
        tif.Save(Path.Combine(folder, "a.tif"), ImageFormat.Tiff)
        tif.Save(Path.Combine(folder, "c.tif"), ImageFormat.Tiff)
        ' b.tif has the right extension but fails to load, and note.txt must be skipped because it
        ' is not a .tif file.
        File.WriteAllText(Path.Combine(folder, "b.tif"), "not an image")
        File.WriteAllText(Path.Combine(folder, "note.txt"), "not a tif")
        Assert.Contains(">>> ", Run("-all"))
        ' Sorting makes the check independent of GetFiles order, so exactly a.tif.gif and
        ' c.tif.gif must exist.
        Assert.Equal({"a.tif.gif", "c.tif.gif"}, Directory.GetFiles(folder, "*.gif").Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
    End Sub

End Class
