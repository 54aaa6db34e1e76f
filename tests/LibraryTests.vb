' Checks the nMtp library against a plain folder tree and checks JACIC_CheckHash against a file
' with a known digest. Each nMtp test rebuilds a device folder "Camera" under a temp root and
' points NMTP_ROOT at it; the tests expect device paths such as "Camera\DCIM\a.jpg" to resolve to
' the matching files below that root. They cover listing, copying, deleting, timestamps, folder
' copy reporting and the open-file dialog. The hash test expects 0 for an intact file, 1 for an
' altered one and -1 for a file that cannot be read.
Imports System.IO
Imports System.Security.Cryptography

Public Class LibraryTests

    ''' <summary>NMTP_ROOT の下に機器 Camera を作る</summary>
    Private Shared Function MakeDevice() As String
        Dim root = Path.Combine(Path.GetTempPath(), "nmtp-test")
        ' Deleting the whole tree first gives every test the same two files, whatever an earlier
        ' test copied there.
        If Directory.Exists(root) Then Directory.Delete(root, True)
        Directory.CreateDirectory(Path.Combine(root, "Camera", "DCIM"))
        File.WriteAllText(Path.Combine(root, "Camera", "DCIM", "a.jpg"), "A")
        File.WriteAllText(Path.Combine(root, "Camera", "DCIM", "b.txt"), "B")
        ' The variable is set for the whole process, so it stays in effect for later tests.
        Environment.SetEnvironmentVariable("NMTP_ROOT", root)
        Return root
    End Function

    <Fact>
    Sub NMtp_ListsCopiesAndDeletesFilesOnADevice()
        Dim root = MakeDevice()
        Assert.Contains("Camera", nMtp.Directory.GetDevices())
        ' Only a.jpg matches "*.jpg"; the result keeps the device-relative folder joined to the
        ' file name.
        Assert.Equal({Path.Combine("Camera\DCIM", "a.jpg")}, nMtp.Directory.GetFiles("Camera\DCIM", "*.jpg"))
        Dim copy = Path.Combine(root, "copy.jpg")
        nMtp.File.Copy("Camera\DCIM\a.jpg", copy, True)
        Assert.Equal("A", File.ReadAllText(copy))
        ' Copying onto an existing file with overwrite False must throw IOException, and a source
        ' that does not exist must throw FileNotFoundException.
        Assert.Throws(Of IOException)(Sub() nMtp.File.Copy("Camera\DCIM\a.jpg", copy, False))
        Assert.Throws(Of FileNotFoundException)(Sub() nMtp.File.Copy("Camera\DCIM\none.jpg", copy))
        nMtp.File.Delete("Camera\DCIM\b.txt")
        Assert.False(nMtp.File.Exists("Camera\DCIM\b.txt"))
        ' The folder survives because a.jpg is still in it after b.txt is deleted.
        Assert.True(nMtp.Directory.Exists("Camera\DCIM"))
    End Sub

    <Fact>
    Sub NMtp_TimesAndSubfolders_AreThoseOfTheFileSystem()
        Dim root = MakeDevice()
        ' A fixed UTC time lets each getter be compared exactly, in UTC and converted to local
        ' time.
        Dim time As New DateTime(2026, 1, 2, 3, 4, 5, DateTimeKind.Utc)
        File.SetLastWriteTimeUtc(Path.Combine(root, "Camera", "DCIM", "a.jpg"), time)
        Directory.SetLastWriteTimeUtc(Path.Combine(root, "Camera"), time)
        Assert.Equal(time, nMtp.File.GetLastWriteTimeUtc("Camera\DCIM\a.jpg"))
        Assert.Equal(time.ToLocalTime, nMtp.File.GetLastWriteTime("Camera\DCIM\a.jpg"))
        Assert.Equal(time, nMtp.Directory.GetLastWriteTimeUtc("Camera"))
        Assert.Equal(time.ToLocalTime, nMtp.Directory.GetLastWriteTime("Camera"))
        Assert.Equal(time, New nMtp.FileInfo("Camera\DCIM\a.jpg").LastWriteTimeUtc)
        Assert.Equal(time, New nMtp.DirectoryInfo("Camera\DCIM").GetFiles("*.jpg")(0).LastWriteTimeUtc)
        ' 普通のフォルダの "." と ".." はサブフォルダではない
        Assert.Equal({"Camera"}, New nMtp.DirectoryInfo(root).GetDirectories().Select(Function(d) d.Name).ToArray())
        ' Directory.GetDirectories returns full paths, while DirectoryInfo.GetDirectories above is
        ' compared by name.
        Assert.Equal({Path.Combine(root, "Camera")}, nMtp.Directory.GetDirectories(root))
    End Sub

    <Fact>
    Sub NMtp_FolderCopy_ReportsEachFile()
        Dim root = MakeDevice()
        Dim dir As New nMtp.Directory
        dir.CopyFirst("Camera\DCIM", Path.Combine(root, "out"), 0)
        ' Both files in DCIM are counted, whatever their extension.
        Assert.Equal(2, dir.CopyCount)
        Dim src = "", dst = "", result = 0, code = 0
        Dim names As New List(Of String)
        ' CopyNext fills src, dst, result and code by reference for each file and returns False
        ' when none remain; every file here must report result 1, and src holds just the file
        ' name.
        While dir.CopyNext(src, dst, result, code)
            names.Add(src)
            Assert.Equal(1, result)
        End While
        dir.CopyClose()
        ' Sorted first, because the order in which files are reported is not asserted.
        Assert.Equal({"a.jpg", "b.txt"}, names.OrderBy(Function(n) n).ToArray())
        Assert.True(File.Exists(Path.Combine(root, "out", "b.txt")))
    End Sub

    <Fact>
    Sub NMtp_OpenFileDialog_ReturnsTheChosenPath()
        MakeDevice()
        Dim dlg As New nMtp.OpenFileDialog With {.InitialDirectory = "Camera\DCIM", .Filter = "画像|*.jpg|すべて|*.*"}
        ' With no user input the dialog is expected to return OK and pick a.jpg, the only file
        ' matching the first filter; with no match it must return Cancel.
        Assert.Equal(DialogResult.OK, dlg.ShowDialog())
        Assert.Equal("Camera\DCIM\a.jpg", dlg.FileName)
        Dim none As New nMtp.OpenFileDialog With {.InitialDirectory = "Camera\DCIM", .Filter = "動画|*.mp4"}
        Assert.Equal(DialogResult.Cancel, none.ShowDialog())
    End Sub

    <Fact>
    Sub JACIC_CheckHash_TellsIntactAlteredAndError()
        Dim file = Path.Combine(Path.GetTempPath(), "jacic.txt")
        Dim body = "調査データ" & vbLf & "2行目" & vbLf
        ' The expected digest is the lowercase hex SHA-256 of the UTF-8 body, written as the
        ' file's last line.
        Dim digest = String.Concat(SHA256.Create().ComputeHash(Text.Encoding.UTF8.GetBytes(body)).Select(Function(b) b.ToString("x2")))
        IO.File.WriteAllText(file, body & digest & vbLf)
        Assert.Equal(0, JACIC_CheckHash.JACIC_CheckHashValue(file))
        ' Replacing "2" changes the body ("2行目" becomes "3行目") but keeps the old digest, so the
        ' check must report 1.
        IO.File.WriteAllText(file, body.Replace("2", "3") & digest & vbLf)
        Assert.Equal(1, JACIC_CheckHash.JACIC_CheckHashValue(file))
        Assert.Equal(-1, JACIC_CheckHash.JACIC_CheckHashValue(file & ".none"))
    End Sub

End Class
