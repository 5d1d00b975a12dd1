Imports modCore.modFileDIR

''' <summary>
''' Files, paths and INI files.
''' </summary>
Public Class clsFileDIRTests

    <Fact>
    Public Sub FilesAndPaths()
        Dim strFolder As String = clsExecuteTests.NewFolder()
        Dim strFile As String = IO.Path.Combine(strFolder, "data.bin")
        ' The bytes are 'A', a NUL, 'B' and a line feed; the NUL and the line feed check that
        ' reads keep every byte and do no line handling.
        IO.File.WriteAllBytes(strFile, {65, 0, 66, 10})
        Assert.True(DirectoryExists(strFolder))
        ' DirectoryExists must be False for a file and for a missing path, not merely True for a
        ' folder.
        Assert.False(DirectoryExists(strFile))
        Assert.False(DirectoryExists(strFile & ".gone"))
        Assert.Equal(New Byte() {65, 0, 66, 10}, GetAllFileData(strFile).ReturnData)
        ' With False as the second argument, the same four bytes come back as a string of one
        ' character per byte.
        Assert.Equal("A" & Chr(0) & "B" & vbLf, GetAllFileData(strFile, False).ReturnData)
        ' The file is closed again: a reader that shares nothing can open it
        IO.File.Open(strFile, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None).Close()
        Assert.Equal("A" & Chr(0) & "B" & vbLf, GetAllBinaryData(strFile).ReturnData)
        ' A missing file gives a result with HasError set and the FileNotFoundException kept,
        ' rather than a thrown exception.
        Dim objMissing As clsError = GetAllBinaryData(strFile & ".gone")
        Assert.True(objMissing.HasError)
        Assert.IsType(Of IO.FileNotFoundException)(objMissing.Exception)
        ' StripExtension cuts at the last dot of the whole path, not of the file name: "file" has
        ' no dot, so the cut falls at ".2" in the folder name and leaves "C:\v1".
        Assert.Equal("C:\v1.2\file", StripExtension("C:\v1.2\file.txt"))
        Assert.Equal("C:\v1", StripExtension("C:\v1.2\file"))
        ' The trailing backslash is kept, and only backslashes count as separators: a path with
        ' forward slashes gives an empty string.
        Assert.Equal("C:\a\", GetContainingDirectory("C:\a\b.txt"))
        Assert.Equal("", GetContainingDirectory("a/b.txt"))
    End Sub

    ''' <summary>
    ''' Writes the text to test.ini in a new folder and parses it with ReadINI, so each case reads
    ''' its own file.
    ''' </summary>
    Protected Shared Function ReadText(ByVal pstrINI As String) As clsError
        Dim strFile As String = IO.Path.Combine(clsExecuteTests.NewFolder(), "test.ini")
        IO.File.WriteAllText(strFile, pstrINI)
        Return ReadINI(strFile)
    End Function

    <Fact>
    Public Sub ReadINIAndGetINIData()
        ' A comment line before the first section and a blank line between sections must both be
        ' skipped, and the same key in two sections must stay apart.
        Dim objINI As clsError = ReadText("; top" & vbCrLf & "[Main]" & vbCrLf & "Name=Ken" & vbCrLf & vbCrLf & "[Other]" & vbCrLf & "Name=Ryu" & vbCrLf)
        Assert.False(objINI.HasError)
        Dim lstSections As List(Of clsINISection) = objINI.ReturnData
        Assert.Equal({"Main", "Other"}, lstSections.Select(Function(s) s.SectionName))
        Assert.Equal("Ryu", GetINIData(lstSections, "Other", "Name").ReturnData)
        Dim objMissing As clsError = GetINIData(lstSections, "Main", "Level")
        Assert.True(objMissing.HasError)
        Assert.Equal("Section 'Main', Setting 'Level' Not Found.", objMissing.ReturnData)
        ' Nothing in place of the section list gives this message as ReturnData rather than an
        ' exception.
        Assert.Equal("No INI file data exists", GetINIData(Nothing, "Main", "Name").ReturnData)
    End Sub

    <Fact>
    Public Sub ReadINIErrors()
        ' Each case pairs an INI text with the exact message ReturnData must hold: a setting
        ' before any section, a header without "]", and a line with more than one "=".
        For Each strCase As String() In {
            New String() {"Name=Ken", "INI File corrupt.  No sections found."},
            New String() {"[Main" & vbCrLf & "Name=Ken", "INI File corrupt.  Section header missing ]"},
            New String() {"[Main]" & vbCrLf & "Name=Ken=Ryu", "INI line does not contain '='"}}
            Dim objINI As clsError = ReadText(strCase(0))
            Assert.True(objINI.HasError)
            Assert.Equal(strCase(1), objINI.ReturnData)
        Next
    End Sub
End Class
