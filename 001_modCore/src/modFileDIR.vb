' Provides file and folder helpers and a small INI reader, most of which return results wrapped in
' clsError, built from an error flag, the caught exception if any, and either the data or a
' message. GetAllFileData reads a whole file as bytes or text, and ReadINI uses its text mode to
' parse sections and name=value lines into clsINISection and clsINISetting objects. GetINIData
' then looks values up in the list ReadINI returned, so the usual order is ReadINI, check
' HasError, then pass ReturnData on as the section list. DirectoryExists goes through Windows API
' calls for short names and attributes, while the path helpers work on backslash-separated
' strings.
Imports System.IO

Public Module modFileDIR

    Private Const MAX_PATH As Integer = 260

    'File Information
    Private Structure WIN32_FIND_DATA
        Public dwFileAttributes As Long
        Public ftCreationTime As FILETIME
        Public ftLastAccessTime As FILETIME
        Public ftLastWriteTime As FILETIME
        Public nFileSizeHigh As Long
        Public nFileSizeLow As Long
        Public dwReserved0 As Long
        Public dwReserved1 As Long
        Public Shared cFileName As String = New String(Chr(0), MAX_PATH)
        Public Shared cAlternate As String = New String(Chr(0), 14)
    End Structure

    Private Structure FILETIME
        Public dwLowDateTime As Long
        Public dwHighDateTime As Long
    End Structure

    ''' <summary>
    ''' Each value is a single bit, so one attribute value from GetFileAttributes can hold several
    ''' of them and is tested with And.
    ''' </summary>
    Public Enum FILE_ATTRIBUTE As Integer
        ATTRIBUTE_Alias = 64
        ATTRIBUTE_Archive = 32
        ATTRIBUTE_Directory = 16
        ATTRIBUTE_Hidden = 2
        ATTRIBUTE_Normal = 128
        ATTRIBUTE_ReadOnly = 1
        ATTRIBUTE_System = 4
        ATTRIBUTE_Temporary = 256
    End Enum

    Private Const FILE_ATTRIBUTE_DIRECTORY = &H10
    Private Const FILE_ATTRIBUTE_SYSTEM = &H4
    Private Const FILE_ATTRIBUTE_HIDDEN = &H2
    Private Const FILE_ATTRIBUTE_READONLY = &H1

    Private Const ERROR_NO_MORE_FILES = 18&

    'DIRECTORY SEARCH FUNCTIONS
    Private Declare Function GetShortPathName Lib "kernel32" _
        Alias "GetShortPathNameA" (ByVal lpszLongPath As String, _
        ByVal lpszShortPath As String, _
        ByVal lBuffer As Integer) As Integer

    Private Declare Function GetFileAttributes Lib "kernel32" _
            Alias "GetFileAttributesA" _
            (ByVal lpFileName As String) As Integer

    Public Structure FileType
        Dim Path As String 'this is filled by the caller
        Dim Name As String 'this is filled by the API
        Dim FileAttribute As FILE_ATTRIBUTE 'always check SUCCESS of SearchFiles before using this
    End Structure

    ''' <summary>
    ''' A path counts only if Windows can build its short name and its attributes include the
    ''' directory bit, so an existing file or a missing path gives False.
    ''' </summary>
    Public Function DirectoryExists(ByRef pstrPath As String) As Boolean

        Dim strTmp As String
        Dim longRes As FILE_ATTRIBUTE

        DirectoryExists = False
        strTmp = CreateShortPath(pstrPath)
        If strTmp <> "" Then
            longRes = GetFileAttributes(pstrPath)
            ' GetFileAttributes reports failure as -1.
            If (longRes <> -1) Then
                If (longRes And FILE_ATTRIBUTE.ATTRIBUTE_Directory) Then DirectoryExists = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Fills a MAX_PATH buffer of Chr(0) with the short form of the path. GetShortPathName returns
    ''' the number of characters written, and 0 on failure, which maps to "".
    ''' </summary>
    Private Function CreateShortPath(ByRef pstrFullPath As String) As String

        Dim strTmpShort As String
        Dim longLen As Integer

        strTmpShort = New String(Chr(0), MAX_PATH)
        longLen = GetShortPathName(pstrFullPath, strTmpShort, MAX_PATH)
        If longLen < 1 Then
            CreateShortPath = ""
        Else
            ' Keeps only the characters that were written and drops the Chr(0) padding.
            CreateShortPath = Mid$(strTmpShort, 1, longLen)
        End If

    End Function

    ''' <summary>
    ''' Reads the file as text with a StreamReader and returns a String, despite the name. Any
    ''' exception, such as a missing file, comes back as an error result with empty data.
    ''' </summary>
    Public Function GetAllBinaryData(ByVal pstrFilename As String) As clsError
        Try
            Dim lreader As IO.StreamReader
            lreader = New IO.StreamReader(pstrFilename)
            GetAllBinaryData = New clsError(False, Nothing, lreader.ReadToEnd)
            lreader.Close()
            lreader = Nothing
        Catch ex As Exception
            GetAllBinaryData = New clsError(True, ex, "")
        End Try
    End Function

    Public Function GetAllFileData(ByVal pstrFilename As String, Optional ByVal pbolAsByteArray As Boolean = True) As clsError
        Dim ms As New IO.MemoryStream
        ' FileShare.ReadWrite lets the file be read while another process has it open for writing.
        ' These objects are created before the Try, so a missing or unreadable file throws to the
        ' caller instead of returning an error result.
        Dim fs As New FileStream(pstrFilename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
        Dim sr As New IO.StreamReader(fs)
        Try
            'yes... i know I could probably leave out the MemoryStream object and do everything with myStream... but it works like this!
            If pbolAsByteArray Then
                ' Copies the raw bytes, so ReturnData is a Byte array in this branch and a String
                ' in the other one.
                sr.BaseStream.CopyTo(ms)
                GetAllFileData = New clsError(False, Nothing, ms.ToArray())
            Else
                GetAllFileData = New clsError(False, Nothing, sr.ReadToEnd)
            End If
        Catch ex As Exception
            GetAllFileData = New clsError(True, ex, "")
        End Try
        ' Closing the reader also closes the FileStream, and this runs after a caught error as
        ' well.
        sr.Close()
    End Function

    ''' <summary>
    ''' Cuts at the last dot anywhere in the string: "C:\a\file.txt" gives "C:\a\file", a path with
    ''' no dot comes back unchanged, and "C:\a.b\file" gives "C:\a" because the dot in the folder
    ''' name is the last one.
    ''' </summary>
    Public Function StripExtension(ByVal pstrPath As String) As String

        Dim sTmp As String
        Dim i As Integer

        sTmp = pstrPath

        For i = Len(pstrPath) To 1 Step -1
            If Mid$(pstrPath, i, 1) = "." Then
                sTmp = Left(pstrPath, i - 1)
                Exit For
            End If
        Next i

        StripExtension = sTmp

    End Function

    ''' <summary>
    ''' Returns everything up to and including the last backslash, or "" when the path has none.
    ''' </summary>
    Public Function GetContainingDirectory(ByVal pstrFilePath As String) As String
        Dim iLast As Integer
        Dim iNext As Integer
        iNext = 0
        iLast = -1
        Try
            Do
                ' For "C:\dir\f.txt" the matches are at 3 and 7, then 0 ends the loop, so the
                ' result is "C:\dir\".
                iNext = InStr(iNext + 1, pstrFilePath, "\")
                If iNext > 0 Then iLast = iNext
            Loop Until iNext = 0
            If iLast <> -1 And iLast > 0 Then
                GetContainingDirectory = Left(pstrFilePath, iLast)
            Else
                GetContainingDirectory = ""
            End If
        Catch ex As Exception
            GetContainingDirectory = ""
        End Try
    End Function

    ''' <summary>
    ''' Holds one INI section in file order. Settings returns the live list, so any change made to
    ''' it changes the section.
    ''' </summary>
    Class clsINISection
        Private cstrSectionName As String
        Private clstINISettings As New List(Of clsINISetting)
        Public Sub New(ByVal pstrSectionName As String)
            cstrSectionName = pstrSectionName
        End Sub
        Public ReadOnly Property SectionName() As String
            Get
                SectionName = cstrSectionName
            End Get
        End Property
        Public ReadOnly Property Settings() As List(Of clsINISetting)
            Get
                Settings = clstINISettings
            End Get
        End Property

        ''' <summary>
        ''' Friend, so that ReadINI can fill a section while code in other assemblies can only read
        ''' it.
        ''' </summary>
        Friend Sub AddSetting(ByVal pNewSetting As clsINISetting)
            clstINISettings.Add(pNewSetting)
        End Sub

    End Class
    ''' <summary>
    ''' Keeps the name and value exactly as they were split from the line, without trimming, so "x =
    ''' 1" gives the name "x " and the value " 1".
    ''' </summary>
    Class clsINISetting
        Private cstrSettingName As String
        Private cstrSettingValue As String
        Public Sub New(ByVal pstrSettingName As String, ByVal pstrSettingValue As String)
            cstrSettingName = pstrSettingName
            cstrSettingValue = pstrSettingValue
        End Sub
        Public ReadOnly Property SettingName() As String
            Get
                SettingName = cstrSettingName
            End Get
        End Property
        Public ReadOnly Property SettingValue() As String
            Get
                SettingValue = cstrSettingValue
            End Get
        End Property
    End Class

    Public Function ReadINI(ByVal pstrFileName As String) As clsError
        Dim lclsIniFile As clsError

        Dim iSectCount As Integer
        Dim iSetCount As Integer
        Dim strINI As String
        Dim sSections() As String
        Dim sLines() As String
        Dim sLine() As String


        Dim lclsINISections As New List(Of clsINISection)

        lclsIniFile = GetAllFileData(pstrFileName, False)

        If Not lclsIniFile.HasError Then
            strINI = CType(lclsIniFile.ReturnData, String)
            ' Text before the first "[" lands in element 0 and is skipped. A "[" anywhere else,
            ' even inside a value, starts a new section chunk.
            sSections = Split(strINI, "[")

            If UBound(sSections) > 0 Then
                For iSectCount = 1 To UBound(sSections)
                    ' Lines must end with CR LF. With LF-only endings the whole chunk is one line
                    ' that does not end in "]", so the read fails with the header error.
                    sLines = Split(sSections(iSectCount), vbCrLf)
                    ' Example: "[Main]" CR LF "Path=C:\x" CR LF splits into "Main]", "Path=C:\x"
                    ' and "", which gives section Main with Path = C:\x; the empty last line is
                    ' skipped.
                    If Right(sLines(0), 1) = "]" Then
                        'we have valid section header
                        lclsINISections.Add(New clsINISection(Left(sLines(0), Len(sLines(0)) - 1)))
                        For iSetCount = 1 To UBound(sLines)
                            ' Blank lines are skipped, but a comment line or any other text
                            ' without "=" fails the whole read.
                            If sLines(iSetCount) <> "" Then
                                sLine = Split(sLines(iSetCount), "=")
                                ' Only lines with exactly one "=" are stored. A value containing
                                ' "=" splits into more parts and ends the read with an error.
                                If UBound(sLine) = 1 Then
                                    lclsINISections(lclsINISections.Count - 1).AddSetting(New clsINISetting(sLine(0), sLine(1)))
                                Else
                                    'ERROR
                                    Return New clsError(True, Nothing, "INI line does not contain '='")
                                End If
                            End If
                        Next iSetCount
                    Else
                        'error
                        Return New clsError(True, Nothing, "INI File corrupt.  Section header missing ]")
                    End If
                Next iSectCount
                ' Sections with the same name are all kept, in file order.
                ReadINI = New clsError(False, Nothing, lclsINISections)
            Else
                'error
                ReadINI = New clsError(True, Nothing, "INI File corrupt.  No sections found.")
            End If
        Else
            'error
            ReadINI = New clsError(True, lclsIniFile.Exception, "Unable to read INI file.")
        End If
    End Function

    ''' <summary>
    ''' Scans the sections in order and, inside each one named pstrSectionName, the settings in
    ''' order; the first match returns its value, so among duplicates the earliest wins. A missing
    ''' name gives an error result that names both keys, and Nothing in place of a list gives a
    ''' separate error.
    ''' </summary>
    Public Function GetINIData(ByVal pclsINISections As List(Of clsINISection), ByVal pstrSectionName As String, ByVal pstrSettingName As String) As clsError
        Dim iSectCount As Integer
        Dim iSetCount As Integer
        Dim lenINISections As Integer
        Dim lenINISetings As Integer

        If pclsINISections Is Nothing = False Then
            ' For an empty list this is -1, so the loop does not run and the not-found error
            ' follows.
            lenINISections = pclsINISections.Count - 1
            For iSectCount = 0 To lenINISections
                If pclsINISections(iSectCount).SectionName = pstrSectionName Then
                    'we have found the correct Section
                    lenINISetings = pclsINISections(iSectCount).Settings.Count - 1
                    For iSetCount = 0 To lenINISetings
                        If pclsINISections(iSectCount).Settings(iSetCount).SettingName = pstrSettingName Then
                            'we have found the appropriate setting.
                            GetINIData = New clsError(False, Nothing, pclsINISections(iSectCount).Settings(iSetCount).SettingValue)
                            Exit Function
                        End If
                    Next iSetCount
                End If
            Next iSectCount
            'not found.
            GetINIData = New clsError(True, Nothing, "Section '" & pstrSectionName & "', Setting '" & pstrSettingName & "' Not Found.")
        Else
            'no setting data
            GetINIData = New clsError(True, Nothing, "No INI file data exists")
        End If
    End Function

End Module
