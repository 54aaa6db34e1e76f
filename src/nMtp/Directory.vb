' Exposes directory-style operations over paths served by the native nMtpUtil library, shaped like
' System.IO.Directory: device listing, path validation, enumeration, create and delete, existence
' and timestamp queries, and folder copying. Public path entry points first run
' CheckInvalidPathName, then call one native function and turn a False or invalid-handle result
' into a .NET exception built from the Win32 last-error code. The enumerations open a find handle,
' consume the first record before any next call, and close the handle after the loop. Folder
' copying has a shared one-shot form and an instance form whose CopyFirst, CopyNext, CopyCount and
' CopyClose share the _handle field and must be called in that order.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions

Namespace nMtp
    Public Class Directory

#Region "Method"
#Region "Constant"
        ' Flag ----------------------------------------------------------------------
        Public Const CopyFailExists As Integer = 1
        Public Const CopyNewer As Integer = 16
        Public Const CopySubFolder As Integer = 256
        Public Const CopyAll As Integer = 4096
        Public Const CopyAllNoResult As Integer = 8192
        'Error Code
        Private Const ERROR_FILE_NOT_FOUND As Integer = 2
        Private Const ERROR_PATH_NOT_FOUND As Integer = 3
        Private Const ERROR_ACCESS_DENIED As Integer = 5
        Private Const ERROR_FILE_EXISTS As Integer = 80
        Private Const ERROR_CANNOT_MAKE As Integer = 82
        '
        Private Const INVALID_HANDLE_VALUE As Integer = -1
        Private Const MAX_OBJECT_ID As Integer = 14
        Private Const MAX_PATH As Integer = 260
        'Local
        Private Const MAX_DIR_PATH As Integer = 248
        '
        Private Const FILE_ATTRIBUTE_DIRECTORY As UInteger = 16
        ''' <summary>
        ''' Selectors passed to the private GetTime to pick which of the three timestamps to
        ''' convert.
        ''' </summary>
        Private Const timeCreation As Integer = 0
        Private Const timeLastWrite As Integer = 1
        Private Const timeLastAccess As Integer = 2
#End Region

#Region "DLL_Import"
        'File ----------------------------------------------------------------------
        Protected Declare Unicode Function NMtpCopyFile Lib "Plugins\x86\nMtpUtil.DLL" Alias "NMtpCopyFile" (src As String, dst As String, fail_exists As Integer) As Boolean
        Protected Declare Unicode Function NMtpMoveFile Lib "Plugins\x86\nMtpUtil.DLL" Alias "NMtpMoveFile" (src As String, dst As String) As Boolean
        Protected Declare Unicode Function NMtpDeleteFile Lib "Plugins\x86\nMtpUtil.DLL" Alias "NMtpDeleteFile" (path_name As String) As Boolean
        'Directory -----------------------------------------------------------------
        Protected Declare Unicode Function NMtpCreateFolder Lib "Plugins\x86\nMtpUtil.DLL" Alias "NMtpCreateFolder" (path_name As String) As Boolean
        Protected Declare Unicode Function NMtpDeleteFolder Lib "Plugins\x86\nMtpUtil.DLL" Alias "NMtpDeleteFolder" (path_name As String) As Boolean
        Protected Declare Unicode Function NMtpRemoveFolder Lib "Plugins\x86\nMtpUtil.DLL" Alias "NMtpRemoveFolder" (path_name As String) As Boolean
        'Find ----------------------------------------------------------------------
        Protected Declare Unicode Function NMtpFindFirstFile Lib "Plugins\x86\nMtpUtil.DLL" Alias "NMtpFindFirstFile" (file_name As String, ByRef find_data As WIN32_FIND_DATA) As IntPtr
        Protected Declare Unicode Function NMtpFindNextFile Lib "Plugins\x86\nMtpUtil.DLL" Alias "NMtpFindNextFile" (handle As IntPtr, ByRef find_data As WIN32_FIND_DATA) As Boolean
        Protected Declare Function NMtpFindClose Lib "Plugins\x86\nMtpUtil.DLL" Alias "NMtpFindClose" (handle As IntPtr) As Boolean
        Protected Declare Function NMtpFindDeviceFirst Lib "Plugins\x86\nMtpUtil.DLL" Alias "NMtpFindDeviceFirst" () As IntPtr
        Protected Declare Unicode Function NMtpFindDeviceNext Lib "Plugins\x86\nMtpUtil.DLL" Alias "NMtpFindDeviceNext" (handle As IntPtr, name As StringBuilder, length As Integer) As Boolean
        Protected Declare Function NMtpFindDeviceClose Lib "Plugins\x86\nMtpUtil.DLL" Alias "NMtpFindDeviceClose" (handle As IntPtr) As Boolean
        'GetStatus ----------------------------------------------------------------------
        Protected Declare Unicode Function NMtpGetStatus Lib "Plugins\x86\nMtpUtil.DLL" Alias "NMtpGetStatus" (path_name As String, ByRef find_data As WIN32_FIND_DATA) As Boolean
        'Folder ----------------------------------------------------------------------
        Protected Declare Unicode Function NMtpCopyFolderFirst Lib "Plugins\x86\nMtpUtil.DLL" Alias "NMtpCopyFolderFirst" (src As String, dst As String, flag As Integer) As IntPtr
        Protected Declare Function NMtpCopyFolderCount Lib "Plugins\x86\nMtpUtil.DLL" Alias "NMtpCopyFolderCount" (handle As IntPtr) As Integer
        Protected Declare Unicode Function NMtpCopyFolderNext Lib "Plugins\x86\nMtpUtil.DLL" Alias "NMtpCopyFolderNext" (handle As IntPtr, src_name As StringBuilder, src_length As Integer, dst_name As StringBuilder, dst_length As Integer, ByRef result As Integer, ByRef error_code As Integer) As Boolean
        Protected Declare Function NMtpCopyFolderClose Lib "Plugins\x86\nMtpUtil.DLL" Alias "NMtpCopyFolderClose" (handle As IntPtr) As Integer
#End Region

#Region "パブリック関数"
        ''' <summary>
        ''' Builds the device list by walking the native device enumeration until NMtpFindDeviceNext
        ''' returns False, reusing one 260-character buffer for each name. If the first call yields
        ''' the invalid-handle value, the result is an empty array and nothing is closed.
        ''' </summary>
        Public Shared Function GetDevices() As String()
            Dim handle As IntPtr
            Dim name As New StringBuilder(MAX_PATH)
            Dim list As New List(Of String)
            '
            handle = NMtpFindDeviceFirst()
            If handle <> INVALID_HANDLE_VALUE Then
                While NMtpFindDeviceNext(handle, name, MAX_PATH)
                    ' A name equal to the fixed literal is skipped. So is a name containing an
                    ' uppercase drive letter followed by a colon anywhere in it, such as 'Local
                    ' Disk (C:)'. The pattern is not anchored, so any device name holding such a
                    ' pair is dropped as well.
                    If name.ToString = "ボリューム" _
                        Or Regex.IsMatch(name.ToString, "(A|B|C|D|E|F|G|H|I|J|K|L|M|N|O|P|Q|R|S|T|U|V|W|X|Y|Z):") Then
                        'ローカルの除外
                    Else
                        list.Add(name.ToString)
                    End If
                End While
                ' The device handle is closed only on the path where it was opened successfully.
                NMtpFindDeviceClose(handle)
            End If
            Return list.ToArray
        End Function
        '
        Public Shared Sub CheckInvalidPathName(path_name As String, wildcard As Boolean)
            Dim temp_name As String
            Dim check As String
            '
            'Null
            If path_name Is Nothing Then
                Throw New ArgumentNullException
            End If
            '長さチェック
            If path_name.Length >= MAX_DIR_PATH Then
                Throw New PathTooLongException
            End If
            ' Length is checked on the untrimmed string, while emptiness is judged on the trimmed
            ' copy. The later checks still use the untrimmed path_name.
            Dim trimName As String = path_name.Trim
            If trimName = String.Empty Then
                Throw New ArgumentNullException
            End If
            'Invalid Chars ----------------------------------------------------------------

            '共通不正文字
            check = ""
            If path_name.IndexOfAny(check.ToCharArray) >= 0 Then
                Throw New ArgumentException
            End If
            ' GetDirectoryName can return Nothing (for example for a root), so the directory-part
            ' check is guarded.
            temp_name = System.IO.Path.GetDirectoryName(path_name)
            'Directory Name Check
            check = "*?"
            If Not temp_name Is Nothing Then
                If temp_name.IndexOfAny(check.ToCharArray) >= 0 Then
                    Throw New ArgumentException
                End If
            End If
            temp_name = System.IO.Path.GetFileName(path_name)
            If Not temp_name Is Nothing Then
                ' check still holds '*?' here. The non-wildcard branch extends it to '*?:\', while
                ' the wildcard branch replaces it with ':\' only.
                If wildcard Then
                    check = ":\"
                Else
                    check = check + ":\"
                End If
                If temp_name.IndexOfAny(check.ToCharArray) >= 0 Then
                    Throw New ArgumentException
                End If
            End If
        End Sub
#Region "Get"
        ''' <summary>
        ''' Shorthand for every subdirectory: the pattern '*' matches all names.
        ''' </summary>
        Public Shared Function GetDirectories(path_name As String) As String()
            Return GetDirectories(path_name, "*")
        End Function
        '
        Public Shared Function GetDirectories(path_name As String, searchPattern As String) As String()
            CheckInvalidPathName(path_name, False)
            Dim handle As IntPtr
            Dim find_data As New WIN32_FIND_DATA
            Dim list As New List(Of String)
            '
            handle = NMtpFindFirstFile(System.IO.Path.Combine(path_name, searchPattern), find_data)
            If handle <> INVALID_HANDLE_VALUE Then
                ' Do…Loop While processes the record filled by NMtpFindFirstFile before asking for
                ' the next one, so the first match is not lost. The same find_data structure is
                ' overwritten on each iteration.
                Do
                    ' Keeps entries with the directory bit set and drops the '.' and '..' entries.
                    If (find_data.dwFileAttributes And FILE_ATTRIBUTE_DIRECTORY) = FILE_ATTRIBUTE_DIRECTORY _
                        And find_data.cFileName <> "." And find_data.cFileName <> ".." Then
                        list.Add(System.IO.Path.Combine(path_name, find_data.cFileName))
                    End If
                Loop While NMtpFindNextFile(handle, find_data)
                NMtpFindClose(handle)
            End If
            Return list.ToArray
        End Function
        ''' <summary>
        ''' Shorthand for every file: the pattern '*' matches all names.
        ''' </summary>
        Public Shared Function GetFiles(path_name As String) As String()
            Return GetFiles(path_name, "*")
        End Function
        ''' <summary>
        ''' Same enumeration as GetDirectories, but keeps only entries whose directory bit is clear.
        ''' </summary>
        Public Shared Function GetFiles(path_name As String, searchPattern As String) As String()
            CheckInvalidPathName(path_name, False)
            Dim handle As IntPtr
            Dim find_data As New WIN32_FIND_DATA
            Dim list As New List(Of String)
            '
            handle = NMtpFindFirstFile(System.IO.Path.Combine(path_name, searchPattern), find_data)
            If handle <> INVALID_HANDLE_VALUE Then
                Do
                    If (find_data.dwFileAttributes And FILE_ATTRIBUTE_DIRECTORY) = 0 Then
                        list.Add(System.IO.Path.Combine(path_name, find_data.cFileName))
                    End If
                Loop While NMtpFindNextFile(handle, find_data)
                NMtpFindClose(handle)
            End If
            Return list.ToArray
        End Function
        ''' <summary>
        ''' Shorthand for every entry under path_name.
        ''' </summary>
        Public Shared Function GetFileSystemEntries(path_name As String) As String()
            Return GetFileSystemEntries(path_name, "*")
        End Function
        ''' <summary>
        ''' Same enumeration with no attribute filter. Every returned entry, files and folders alike
        ''' and including any '.' or '..' the native search reports, is combined with path_name.
        ''' </summary>
        Public Shared Function GetFileSystemEntries(path_name As String, searchPattern As String) As String()
            CheckInvalidPathName(path_name, False)
            Dim handle As IntPtr
            Dim find_data As New WIN32_FIND_DATA
            Dim list As New List(Of String)
            '
            handle = NMtpFindFirstFile(System.IO.Path.Combine(path_name, searchPattern), find_data)
            If handle <> INVALID_HANDLE_VALUE Then
                Do
                    list.Add(System.IO.Path.Combine(path_name, find_data.cFileName))
                Loop While NMtpFindNextFile(handle, find_data)
                NMtpFindClose(handle)
            End If
            Return list.ToArray
        End Function
#End Region
#Region "Create/Remove/Move/Copy"
        'ルートディレクトリを含まない
        Public Shared Sub CreateDirectory(path_name As String)
            Dim last_error As Integer
            Dim error_message As String
            '
            CheckInvalidPathName(path_name, False)
            '
            If NMtpCreateFolder(path_name) = False Then
                last_error = Marshal.GetLastWin32Error
                error_message = New Win32Exception(last_error).Message
                If last_error = ERROR_PATH_NOT_FOUND Then
                    Throw New DirectoryNotFoundException(error_message)
                Else
                    Throw New IOException(error_message)
                End If
            End If
        End Sub
        '
        Public Shared Sub Delete(path_name As String)
            Dim last_error As Integer
            Dim error_message As String
            '
            CheckInvalidPathName(path_name, False)
            '
            If NMtpRemoveFolder(path_name) = False Then
                last_error = Marshal.GetLastWin32Error
                error_message = New Win32Exception(last_error).Message
                If last_error = ERROR_PATH_NOT_FOUND Then
                    Throw New DirectoryNotFoundException(error_message)
                Else
                    Throw New IOException(error_message)
                End If
            End If
        End Sub
        ''' <summary>
        ''' recursive True routes to NMtpDeleteFolder and False to NMtpRemoveFolder; both branches
        ''' share the error-to-exception mapping.
        ''' </summary>
        Public Shared Sub Delete(path_name As String, recursive As Boolean)
            Dim last_error As Integer
            Dim error_message As String
            '
            CheckInvalidPathName(path_name, False)
            '
            If recursive Then
                If NMtpDeleteFolder(path_name) = False Then
                    last_error = Marshal.GetLastWin32Error
                    error_message = New Win32Exception(last_error).Message
                    If last_error = ERROR_PATH_NOT_FOUND Then
                        Throw New DirectoryNotFoundException(error_message)
                    Else
                        Throw New IOException(error_message)
                    End If
                End If
            Else
                If NMtpRemoveFolder(path_name) = False Then
                    last_error = Marshal.GetLastWin32Error
                    error_message = New Win32Exception(last_error).Message
                    If last_error = ERROR_PATH_NOT_FOUND Then
                        Throw New DirectoryNotFoundException(error_message)
                    Else
                        Throw New IOException(error_message)
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Returns True only when the native status query succeeds and reports the directory bit; a
        ''' missing path or a file yields False instead of an exception. Invalid input still throws,
        ''' since CheckInvalidPathName runs first.
        ''' </summary>
        Public Shared Function Exists(path_name As String) As Boolean
            CheckInvalidPathName(path_name, False)
            Dim find_data As New WIN32_FIND_DATA
            If NMtpGetStatus(path_name, find_data) Then
                If (find_data.dwFileAttributes And FILE_ATTRIBUTE_DIRECTORY) = FILE_ATTRIBUTE_DIRECTORY Then
                    'Notice:Dot(.) Contains Directory
                    Return True
                End If
            End If
            Return False
        End Function
        ''' <summary>
        ''' Shared worker for the six timestamp getters. It queries the entry's status and requires
        ''' the directory bit. It then joins the chosen FILETIME halves into one 64-bit count of
        ''' 100-nanosecond intervals; high 1 and low 5 give 4294967301, which FromFileTimeUtc turns
        ''' into a UTC DateTime. local_flag then converts the result with ToLocalTime.
        ''' </summary>
        Private Shared Function GetTime(path_name As String, time_type As Integer, local_flag As Boolean) As DateTime
            Dim last_error As Integer
            Dim error_message As String
            Dim find_data As New WIN32_FIND_DATA
            Dim result As New DateTime
            '
            CheckInvalidPathName(path_name, False)
            If NMtpGetStatus(path_name, find_data) Then
                If (find_data.dwFileAttributes And FILE_ATTRIBUTE_DIRECTORY) = FILE_ATTRIBUTE_DIRECTORY Then
                    If time_type = timeLastWrite Then
                        ' The high word is widened to Long before the shift. A 32-bit shift count
                        ' of 32 is masked to 0, so without the widening the high bits would be
                        ' lost.
                        result = DateTime.FromFileTimeUtc((CType(find_data.ftLastWriteTime.dwHighDateTime, Long) << 32) + find_data.ftLastWriteTime.dwLowDateTime)
                    ElseIf time_type = timeCreation Then
                        result = DateTime.FromFileTimeUtc((CType(find_data.ftCreationTime.dwHighDateTime, Long) << 32) + find_data.ftCreationTime.dwLowDateTime)
                    ElseIf time_type = timeLastAccess Then
                        result = DateTime.FromFileTimeUtc((CType(find_data.ftLastAccessTime.dwHighDateTime, Long) << 32) + find_data.ftLastAccessTime.dwLowDateTime)
                    End If
                Else
                    ' A status that succeeds but names a file is reported as path not found, using
                    ' the message for code 3.
                    error_message = New Win32Exception(ERROR_PATH_NOT_FOUND).Message
                    Throw New DirectoryNotFoundException(error_message)
                End If
            Else
                ' Native failure: code 3 gives DirectoryNotFoundException, anything else
                ' IOException.
                last_error = Marshal.GetLastWin32Error
                error_message = New Win32Exception(last_error).Message
                If last_error = ERROR_PATH_NOT_FOUND Then
                    Throw New DirectoryNotFoundException(error_message)
                Else
                    Throw New IOException(error_message)
                End If
            End If
            If local_flag Then
                result = result.ToLocalTime()
            End If
            Return result
        End Function
        ''' <summary>
        ''' The non-Utc getters pass local_flag True; the Utc ones pass False and return the raw UTC
        ''' value.
        ''' </summary>
        Public Shared Function GetCreationTime(path_name As String) As DateTime
            Return GetTime(path_name, timeCreation, True)
        End Function
        '
        Public Shared Function GetCreationTimeUtc(path_name As String) As DateTime
            Return GetTime(path_name, timeCreation, False)
        End Function
        '
        Public Shared Function GetLastWriteTime(path_name As String) As DateTime
            Return GetTime(path_name, timeLastWrite, True)
        End Function
        '
        Public Shared Function GetLastWriteTimeUtc(path_name As String) As DateTime
            Return GetTime(path_name, timeLastWrite, False)
        End Function
        '
        Public Shared Function GetLastAccessTime(path_name As String) As DateTime
            Return GetTime(path_name, timeLastAccess, True)
        End Function
        '
        Public Shared Function GetLastAccessTimeUtc(path_name As String) As DateTime
            Return GetTime(path_name, timeLastAccess, False)
        End Function
#End Region
        ''' <summary>
        ''' Copies with flag 0, i.e. none of the option bits.
        ''' </summary>
        Public Shared Function Copy(sourceFolderName As String, destFolderName As String) As Boolean
            Return Copy(sourceFolderName, destFolderName, 0)
        End Function
        ''' <summary>
        ''' One-shot folder copy. CopyAllNoResult is always ORed in (flag 272 becomes 8464), and the
        ''' result is True whenever the native call returns anything but the invalid value. The
        ''' source name part may contain '*' or '?'; the destination may not. Per-file results and
        ''' error codes are not surfaced here; the instance CopyFirst/CopyNext form provides them.
        ''' </summary>
        Public Shared Function Copy(sourceFolderName As String, destFolderName As String, flag As Integer) As Boolean
            CheckInvalidPathName(sourceFolderName, True)
            CheckInvalidPathName(destFolderName, False)
            '
            If NMtpCopyFolderFirst(sourceFolderName, destFolderName, flag Or CopyAllNoResult) = INVALID_HANDLE_VALUE Then
                Return False
            Else
                Return True
            End If
        End Function
        ''' <summary>
        ''' Copy session handle shared by CopyFirst, CopyNext, CopyCount and CopyClose. IntPtr.Zero
        ''' means no open session, and the invalid-handle value is never left stored.
        ''' </summary>
        Dim _handle As IntPtr = IntPtr.Zero
        ''' <summary>
        ''' Opens an instance copy session with the caller's flag unchanged; CopyAllNoResult is not
        ''' added. On failure _handle is reset to Zero before throwing, so CopyNext and CopyCount
        ''' then see no session.
        ''' </summary>
        Public Sub CopyFirst(sourceFolderName As String, destFolderName As String, flag As Integer)
            Dim last_error As Integer
            Dim error_message As String
            '
            CheckInvalidPathName(sourceFolderName, True)
            CheckInvalidPathName(destFolderName, False)
            _handle = NMtpCopyFolderFirst(sourceFolderName, destFolderName, flag)
            If _handle = INVALID_HANDLE_VALUE Then
                _handle = IntPtr.Zero
                last_error = Marshal.GetLastWin32Error
                error_message = New Win32Exception(last_error).Message
                If last_error = ERROR_PATH_NOT_FOUND Then
                    Throw New DirectoryNotFoundException(error_message)
                Else
                    Throw New IOException(error_message)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Advances the session by one item, filling the source and destination names from
        ''' 260-character buffers along with the native per-item result and error_code. All four
        ''' outputs are cleared first, so on a False return (no session or no more items) they read
        ''' as empty strings and zero. error_code can be passed to GetCopyErrorString for display.
        ''' </summary>
        Public Function CopyNext(ByRef sourceFileName As String, ByRef destFileName As String,
                                 ByRef result As Integer, ByRef error_code As Integer) As Boolean
            Dim src_name As New StringBuilder(MAX_PATH)
            Dim dst_name As New StringBuilder(MAX_PATH)
            '
            sourceFileName = ""
            destFileName = ""
            result = 0
            error_code = 0
            If _handle <> IntPtr.Zero Then
                If NMtpCopyFolderNext(_handle, src_name, MAX_PATH, dst_name, MAX_PATH, result, error_code) Then
                    sourceFileName = src_name.ToString
                    destFileName = dst_name.ToString
                    Return True
                End If
            End If
            Return False
        End Function
        ''' <summary>
        ''' Closes the native session if one is open and clears _handle, so a second call does
        ''' nothing and CopyCount returns 0 afterwards.
        ''' </summary>
        Public Sub CopyClose()
            If _handle <> IntPtr.Zero Then
                NMtpCopyFolderClose(_handle)
                _handle = IntPtr.Zero
            End If
        End Sub
        '
        Public Shared Function GetCopyErrorString(error_code As Integer) As String
            If error_code = ERROR_PATH_NOT_FOUND Then
                Return "Path not found"
            ElseIf error_code = ERROR_FILE_NOT_FOUND Then
                Return "File not found"
            ElseIf error_code = ERROR_FILE_EXISTS Then
                Return "File Exists"
            Else
                Return error_code.ToString
            End If
        End Function
#End Region
#Region "プロパティ"
        '
        Public ReadOnly Property CopyCount() As Integer
            Get
                If _handle = IntPtr.Zero Then
                    Return 0
                Else
                    Return NMtpCopyFolderCount(_handle)
                End If
            End Get
        End Property

#End Region
#End Region
    End Class
End Namespace
