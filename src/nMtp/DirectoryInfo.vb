' Extends the cached file-system entry with folder creation, deletion, listing and copying, most
' of it through the native nMtpUtil library so that device folders and drive folders go through
' the same calls. A listing opens a native find handle, processes the first entry, loops with
' NMtpFindNextFile until it returns False and then closes the handle. Single-level listings hand
' the search pattern to the finder itself. The recursive helpers instead enumerate "*" at each
' level, descend into every subfolder other than "." and "..", and keep only names accepted by
' NMtpWildcardMatch. Copying runs either in one call or stepwise: CopyFirst opens a handle kept in
' _handle, each CopyNext copies one file and records its names and result, and CopyClose releases
' the handle.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Namespace nMtp
<Serializable, ComVisibleAttribute(True)> Public Class DirectoryInfo
    Inherits FileSystemInfo

    ''' <summary>
    ''' Bit flags that can be combined with Or and are passed to NMtpCopyFolderFirst as its flag
    ''' argument; every Copy overload adds CopyAllNoResult to whatever the caller gives.
    ''' </summary>
    Public Const CopyFailExists As Integer = &H1        '同名ファイルがある場合はエラー
    Public Const CopyNewer As Integer = &H10            '既存Fileより新しい場合にコピーする
    Public Const CopySubFolder As Integer = &H100       'Sub Folderもサーチ対象とする。
    Public Const CopyAll As Integer = &H1000            'すべて対象とする。無理なら上書き対象となりすべて対象とする。
    Public Const CopyAllNoResult As Integer = &H2000    'すべて対象とする。無理なら上書き対象となりすべて対象とする。Result戻しなし

    ''' <summary>
    ''' NMtpFindFirstFile and NMtpCopyFolderFirst signal failure by returning this value as a
    ''' handle.
    ''' </summary>
    Private Const INVALID_HANDLE_VALUE As Integer = -1
    Private Const MAX_DIR_PATH As Integer = 248
    ''' <summary>
    ''' Handle of the stepwise copy. IntPtr.Zero means none is open, and CopyNext, CopyCount and
    ''' CopyClose check for that before using it.
    ''' </summary>
    Private _handle As IntPtr = IntPtr.Zero
    ''' <summary>
    ''' Names, result and error of the latest CopyNext; all four are cleared at the start of each
    ''' call.
    ''' </summary>
    Private _source_file As String = ""
    Private _dest_file As String = ""
    Private _copy_result As Integer = 0
    Private _copy_error As Integer = 0
    '実際のエラーコードは、 Win32APIから
    Private Const ERROR_FILE_NOT_FOUND As Integer = &H2
    Private Const ERROR_PATH_NOT_FOUND As Integer = &H3
    Private Const ERROR_FILE_EXISTS As Integer = &H50

    <DllImportAttribute("Plugins\x86\nMtpUtil.DLL", EntryPoint:="NMtpFindFirstFile", CharSet:=CharSet.Unicode)>
    Protected Shared Function NMtpFindFirstFile(ByVal file_name As String, ByRef find_data As WIN32_FIND_DATA) As IntPtr
    End Function
    <DllImportAttribute("Plugins\x86\nMtpUtil.DLL", EntryPoint:="NMtpFindNextFile", CharSet:=CharSet.Unicode)>
    Protected Shared Function NMtpFindNextFile(ByVal handle As IntPtr, ByRef find_data As WIN32_FIND_DATA) As Boolean
    End Function
    <DllImportAttribute("Plugins\x86\nMtpUtil.DLL", EntryPoint:="NMtpFindClose")>
    Protected Shared Function NMtpFindClose(ByVal handle As IntPtr) As Boolean
    End Function
    ''' <summary>
    ''' SetLastError lets CopyFirst read the native failure code with Marshal.GetLastWin32Error
    ''' right after the call.
    ''' </summary>
    <DllImportAttribute("Plugins\x86\nMtpUtil.DLL", EntryPoint:="NMtpCopyFolderFirst", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Protected Shared Function NMtpCopyFolderFirst(ByVal src As String, ByVal dst As String, ByVal flag As Integer) As IntPtr
    End Function
    <DllImportAttribute("Plugins\x86\nMtpUtil.DLL", EntryPoint:="NMtpCopyFolderCount")>
    Protected Shared Function NMtpCopyFolderCount(ByVal handle As IntPtr) As Integer
    End Function
    ''' <summary>
    ''' Copies one file and writes its source and destination names into the caller's buffers within
    ''' the given lengths. It returns the per-file result and Win32 error through the ByRef
    ''' arguments.
    ''' </summary>
    <DllImportAttribute("Plugins\x86\nMtpUtil.DLL", EntryPoint:="NMtpCopyFolderNext", CharSet:=CharSet.Unicode)>
    Protected Shared Function NMtpCopyFolderNext(ByVal handle As IntPtr,
                                                 ByVal src_name As StringBuilder, ByVal src_length As Integer,
                                                 ByVal dst_name As StringBuilder, ByVal dst_length As Integer,
                                                 ByRef result As Integer, ByRef error_code As Integer) As Boolean
    End Function
    <DllImportAttribute("Plugins\x86\nMtpUtil.DLL", EntryPoint:="NMtpCopyFolderClose")>
    Protected Shared Function NMtpCopyFolderClose(ByVal handle As IntPtr) As Integer
    End Function
    'JIS有り
    <DllImportAttribute("Plugins\x86\nMtpUtil.DLL", EntryPoint:="NMtpWildcardMatch", CharSet:=CharSet.Unicode)>
    Protected Shared Function NMtpWildcardMatch(ByVal pattern As String, ByVal name As String) As Boolean
    End Function


    Public Sub New(ByVal path_name As String)
        MyBase.New(path_name)
    End Sub
    ''' <summary>
    ''' path_name is the parent folder and find_data the child entry, as produced by the listing
    ''' methods.
    ''' </summary>
    Public Sub New(ByVal path_name As String, find_data As WIN32_FIND_DATA)
        MyBase.New(path_name, find_data)
    End Sub
    ''' <summary>
    ''' フォルダーが作成される（path_name指定）
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Create()
        Directory.CreateDirectory(FullPath)
    End Sub
    ''' <summary>
    ''' サブディレクトリが作成される(上位に存在しないと作成しない）
    ''' </summary>
    ''' <param name="path_name"></param>
    ''' <remarks></remarks>
    Public Sub CreateSubdirectory(ByVal path_name As String)
        ' The name is joined to FullPath with Path.Combine, so a rooted path_name replaces
        ' FullPath entirely.
        Directory.CreateDirectory(Path.Combine(FullPath, path_name))
    End Sub
    ''' <summary>
    ''' フォルダーが削除される(空でないと削除されない)
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Delete()
        Directory.Delete(FullPath)
    End Sub
    ''' <summary>
    ''' フォルダーが削除される(False:空でないと削除されない, True:空でなくても削除される）
    ''' </summary>
    ''' <param name="recursive"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Delete(ByVal recursive As Boolean)
        Directory.Delete(FullPath, recursive)
    End Sub

    ''' <summary>
    ''' Depth-first walk that appends matching folders to list, each one ahead of its own
    ''' subfolders. Because every level is enumerated with "*", folders whose names fail the pattern
    ''' are still searched. Example: with pattern "A*" and folders root\A and root\B\A2, the result
    ''' is A then A2, and B is searched but not added.
    ''' </summary>
    Protected Sub GetDirectoryList(ByVal path_name As String, ByVal searchPattern As String, ByRef list As List(Of DirectoryInfo))
        Dim handle As IntPtr
        Dim find_data As New WIN32_FIND_DATA

        handle = NMtpFindFirstFile(Path.Combine(path_name, "*"), find_data)
        ' Any handle other than -1 is an open search that is closed after the loop.
        If (handle <> INVALID_HANDLE_VALUE) Then
            Do
                If (CheckDirectory(find_data.dwFileAttributes) = True) Then
                    Dim name As String = find_data.cFileName
                    If (IsDots(name) = False) Then
                        ' The pattern only decides whether this folder is added; the recursion
                        ' below happens in either case.
                        If (NMtpWildcardMatch(searchPattern, name) = True) Then list.Add(New DirectoryInfo(path_name, find_data))
                        GetDirectoryList(Path.Combine(path_name, name), searchPattern, list)
                    End If
                End If
            Loop While NMtpFindNextFile(handle, find_data)
            ' The handle is closed once the entries run out; when the search never opened there is
            ' nothing to close.
            NMtpFindClose(handle)
        End If

    End Sub
    ''' <summary>
    ''' フォルダー一覧を表示する
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function GetDirectories() As DirectoryInfo()
        Return GetDirectories("*")
    End Function
    ''' <summary>
    ''' フォルダー一覧を表示する
    ''' </summary>
    ''' <param name="searchPattern"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function GetDirectories(ByVal searchPattern As String) As DirectoryInfo()
        Dim handle As IntPtr
        Dim find_data As New WIN32_FIND_DATA
        Dim list As New List(Of DirectoryInfo)

        ' The pattern goes straight to the native finder, so only entries at this level are
        ' returned, and only the folders among them other than "." and ".." are kept.
        handle = NMtpFindFirstFile(Path.Combine(FullPath, searchPattern), find_data)
        If (handle <> INVALID_HANDLE_VALUE) Then
            Do
                If (CheckDirectory(find_data.dwFileAttributes) = True) AndAlso (IsDots(find_data.cFileName) = False) Then list.Add(New DirectoryInfo(FullPath, find_data))
            Loop While NMtpFindNextFile(handle, find_data)
            NMtpFindClose(handle)
        End If

        Return list.ToArray
    End Function
    ''' <summary>
    ''' フォルダー一覧を表示する
    ''' </summary>
    ''' <param name="searchPattern"></param>
    ''' <param name="searchOptionType">サブフォルダー含むフラグ</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function GetDirectories(ByVal searchPattern As String, searchOptionType As IO.SearchOption) As DirectoryInfo()
        ' Only AllDirectories recurses; any other option gives the single-level result.
        If (searchOptionType = IO.SearchOption.AllDirectories) Then
            Dim list As New List(Of DirectoryInfo)
            GetDirectoryList(FullPath, searchPattern, list)
            Return list.ToArray
        End If

        Return GetDirectories(searchPattern)
    End Function

    ''' <summary>
    ''' Same walk as GetDirectoryList, but for files. Every subfolder other than "." and ".." is
    ''' entered regardless of the pattern, and only non-folder entries whose names match are added.
    ''' </summary>
    Protected Sub GetFileList(ByVal path_name As String, ByVal searchPattern As String, ByRef list As List(Of FileInfo))
        Dim handle As IntPtr
        Dim find_data As New WIN32_FIND_DATA

        handle = NMtpFindFirstFile(Path.Combine(path_name, "*"), find_data)
        If (handle <> INVALID_HANDLE_VALUE) Then
            Do
                Dim name As String = find_data.cFileName
                If (CheckDirectory(find_data.dwFileAttributes) = True) Then
                    If (IsDots(name) = False) Then GetFileList(Path.Combine(path_name, name), searchPattern, list)
                Else
                    If (NMtpWildcardMatch(searchPattern, name) = True) Then list.Add(New FileInfo(path_name, find_data))
                End If
            Loop While NMtpFindNextFile(handle, find_data)
            NMtpFindClose(handle)
        End If
    End Sub
    Public Overloads Function GetFiles() As FileInfo()
        Return GetFiles("*")
    End Function

    Public Overloads Function GetFiles(ByVal searchPattern As String) As FileInfo()
        Dim handle As IntPtr
        Dim find_data As New WIN32_FIND_DATA
        Dim list As New List(Of FileInfo)

        ' Single level, with the pattern handed to the finder and folder entries dropped.
        handle = NMtpFindFirstFile(Path.Combine(FullPath, searchPattern), find_data)
        If (handle <> INVALID_HANDLE_VALUE) Then
            Do
                If (CheckDirectory(find_data.dwFileAttributes) = False) Then list.Add(New FileInfo(FullPath, find_data))
            Loop While NMtpFindNextFile(handle, find_data)
            NMtpFindClose(handle)
        End If

        Return list.ToArray
    End Function

    Public Overloads Function GetFiles(ByVal searchPattern As String, searchOptionType As IO.SearchOption) As FileInfo()
        If (searchOptionType = IO.SearchOption.AllDirectories) Then
            Dim list As New List(Of FileInfo)
            GetFileList(FullPath, searchPattern, list)
            Return list.ToArray
        End If

        Return GetFiles(searchPattern)
    End Function

    ''' <summary>
    ''' Adds matching folders and matching files to one list as plain FileSystemInfo objects, each
    ''' folder ahead of its contents, and descends into every subfolder whatever its name.
    ''' </summary>
    Protected Sub GetFileSystemList(ByVal path_name As String, ByVal searchPattern As String, ByRef list As List(Of FileSystemInfo))
        Dim handle As IntPtr
        Dim find_data As New WIN32_FIND_DATA

        handle = NMtpFindFirstFile(Path.Combine(path_name, "*"), find_data)
        If (handle <> INVALID_HANDLE_VALUE) Then
            Do
                Dim name As String = find_data.cFileName
                If (CheckDirectory(find_data.dwFileAttributes) = True) Then
                    If (IsDots(name) = False) Then
                        If (NMtpWildcardMatch(searchPattern, name) = True) Then list.Add(New FileSystemInfo(path_name, find_data))
                        GetFileSystemList(Path.Combine(path_name, name), searchPattern, list)
                    End If
                Else
                    If (NMtpWildcardMatch(searchPattern, name) = True) Then list.Add(New FileSystemInfo(path_name, find_data))
                End If
            Loop While NMtpFindNextFile(handle, find_data)
            NMtpFindClose(handle)
        End If
    End Sub
    Public Overloads Function GetFileSystemInfos() As FileSystemInfo()
        Return GetFileSystemInfos("*")
    End Function

    Public Overloads Function GetFileSystemInfos(ByVal searchPattern As String) As FileSystemInfo()
        Dim handle As IntPtr
        Dim find_data As New WIN32_FIND_DATA
        Dim list As New List(Of FileSystemInfo)

        handle = NMtpFindFirstFile(Path.Combine(FullPath, searchPattern), find_data)
        If (handle <> INVALID_HANDLE_VALUE) Then
            Do
                ' Unlike the other listings, each entry is built from its full path rather than
                ' from the find data, so its attributes, times and size are fetched by GetStatus
                ' when first used. Folder entries are skipped.
                If (CheckDirectory(find_data.dwFileAttributes) = False) Then list.Add(New FileSystemInfo(Path.Combine(FullPath, find_data.cFileName)))
            Loop While NMtpFindNextFile(handle, find_data)
            NMtpFindClose(handle)
        End If

        Return list.ToArray
    End Function
    Public Overloads Function GetFileSystemInfos(ByVal searchPattern As String, searchOptionType As IO.SearchOption) As FileSystemInfo()
        ' Only AllDirectories returns folders as well as files.
        If (searchOptionType = IO.SearchOption.AllDirectories) Then
            Dim list As New List(Of FileSystemInfo)
            GetFileSystemList(FullPath, searchPattern, list)
            Return list.ToArray
        End If

        ' Any other option returns GetFiles, whose FileInfo array is accepted as a FileSystemInfo
        ' array through array covariance.
        Return GetFiles(searchPattern)
    End Function
    ''' <summary>
    ''' 同じpathには、新しい場所にコピーされる
    ''' </summary>
    ''' <param name="destFolderName"></param>
    ''' <returns>成功True</returns>
    ''' <remarks></remarks>
    Public Overloads Function Copy(ByVal destFolderName As String) As Boolean
        ' Starts a native copy of the whole folder and reports only whether it started. The handle
        ' is not stored in _handle, so CopyNext, CopyCount and CopyClose do not act on it.
        Return If(NMtpCopyFolderFirst(FullPath, destFolderName, DirectoryInfo.CopyAllNoResult) = INVALID_HANDLE_VALUE, False, True)
    End Function
    ''' <summary>
    ''' 同じpathには、新しい場所にコピーされる
    ''' </summary>
    ''' <param name="destFolderName">新しい場所</param>
    ''' <param name="flag">コピーフラグ</param>
    ''' <returns>成功True</returns>
    ''' <remarks></remarks>
    Public Overloads Function Copy(ByVal destFolderName As String, ByVal flag As Integer) As Boolean
        ' The caller's flags are kept and CopyAllNoResult is added; for example CopyNewer Or
        ' CopySubFolder (&H110) is sent as &H2110.
        Return If(NMtpCopyFolderFirst(FullPath, destFolderName, flag Or DirectoryInfo.CopyAllNoResult) = INVALID_HANDLE_VALUE, False, True)
    End Function
    ''' <summary>
    ''' 同じpathには、新しい場所にコピーされる
    ''' </summary>
    ''' <param name="destFolderName">新しい場所</param>
    ''' <param name="flag">コピーフラグ</param>
    ''' <param name="copyPattern">コピー条件</param>
    ''' <returns>成功True</returns>
    ''' <remarks></remarks>
    Public Overloads Function Copy(ByVal destFolderName As String, ByVal flag As Integer, copyPattern As String) As Boolean
        ' copyPattern is appended to the source path, so a pattern such as *.txt reaches the
        ' native copy as FullPath\*.txt.
        Dim handle As IntPtr = NMtpCopyFolderFirst(Path.Combine(FullPath, copyPattern), destFolderName, flag Or DirectoryInfo.CopyAllNoResult)
        Return If(handle = INVALID_HANDLE_VALUE, False, True)
    End Function
    ''' <summary>
    ''' コピーの開始
    ''' </summary>
    ''' <param name="destFolderName"></param>
    ''' <param name="flag"></param>
    ''' <remarks></remarks>
    Public Overloads Sub CopyFirst(ByVal destFolderName As String, ByVal flag As Integer)
        ' The destination is checked first, and the flag is passed unchanged, without the
        ' CopyAllNoResult that Copy adds.
        Directory.CheckInvalidPathName(destFolderName, False)
        _handle = NMtpCopyFolderFirst(FullPath, destFolderName, flag)
        ' On failure the handle is reset to Zero so the instance counts as idle. The native error
        ' then chooses the exception: 3 (path not found) gives DirectoryNotFoundException and any
        ' other code an IOException, each carrying the system message for that code.
        If (_handle = INVALID_HANDLE_VALUE) Then
            _handle = IntPtr.Zero
            Dim error_id As Integer = Marshal.GetLastWin32Error()
            Dim message As String = New Win32Exception(error_id).Message
            If (error_id = ERROR_PATH_NOT_FOUND) Then
                Throw New DirectoryNotFoundException(message)
            Else
                Throw New IOException(message)
            End If
        End If

    End Sub
    ''' <summary>
    ''' コピーの開始
    ''' </summary>
    ''' <param name="destFolderName"></param>
    ''' <param name="flag"></param>
    ''' <param name="copyPattern">コピー条件</param>
    ''' <remarks></remarks>
    Public Overloads Sub CopyFirst(ByVal destFolderName As String, ByVal flag As Integer, copyPattern As String)
        Directory.CheckInvalidPathName(destFolderName, False)
        ' Same as the overload above, except that the source given to the native copy is FullPath
        ' joined with copyPattern.
        _handle = NMtpCopyFolderFirst(Path.Combine(FullPath, copyPattern), destFolderName, flag)

        If (_handle = INVALID_HANDLE_VALUE) Then
            _handle = IntPtr.Zero
            Dim error_id As Integer = Marshal.GetLastWin32Error()
            Dim message As String = New Win32Exception(error_id).Message
            If (error_id = ERROR_PATH_NOT_FOUND) Then
                Throw New DirectoryNotFoundException(message)
            Else
                Throw New IOException(message)
            End If
        End If
    End Sub

    ''' <summary>
    ''' 1ファイルコピーする
    ''' </summary>
    ''' <returns>成功True</returns>
    ''' <remarks>CopyResult,CopyError,CopyErrorStringは順次更新されていきます</remarks>
    Public Function CopyNext() As Boolean
        ' Clearing first means a False return leaves empty names, a False CopyResult and a zero
        ' CopyError.
        _source_file = ""
        _dest_file = ""
        _copy_result = 0
        _copy_error = 0

        If (_handle <> IntPtr.Zero) Then
            ' Both buffers hold MAX_PATH (260) characters, and the same capacity is passed to the
            ' native call.
            Dim copy_name As New StringBuilder(MAX_PATH)
            Dim dest_name As New StringBuilder(MAX_PATH)
            ' Result and error are written straight into the fields through ByRef, while the names
            ' are copied out only when the native call returns True.
            If (NMtpCopyFolderNext(_handle, copy_name, MAX_PATH, dest_name, MAX_PATH, _copy_result, _copy_error) = True) Then
                _source_file = copy_name.ToString
                _dest_file = dest_name.ToString
                Return True
            End If
        End If
        ' False covers two cases: no copy is open, or the native call reports no further file.
        Return False
    End Function

    ''' <summary>
    ''' コピーを終了する
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CopyClose()
        ' Does nothing when no copy is open, so a second call has no effect.
        If (_handle <> IntPtr.Zero) Then
            NMtpCopyFolderClose(_handle)
            _handle = IntPtr.Zero
        End If
    End Sub

    ''' <summary>
    ''' 実行結果
    ''' </summary>
    ''' <value></value>
    ''' <returns>0:失敗</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CopyError As Integer
        Get
            ' Win32 code of the latest CopyNext, or 0 after the reset at its start.
            Return _copy_error
        End Get
    End Property
    ''' <summary>
    ''' コピー元のパス名
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CopySourceFile As String
        Get
            Return _source_file
        End Get
    End Property
    ''' <summary>
    ''' 戻り値
    ''' </summary>
    ''' <value>0で失敗</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CopyResult As Boolean
        Get
            ' Any nonzero native result counts as success.
            Return If(_copy_result = 0, False, True)
        End Get
    End Property

    ''' <summary>
    ''' コピー先のパス名
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CopyDestFile As String
        Get
            Return _dest_file
        End Get
    End Property
    ''' <summary>
    ''' Errorの内容
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CopyErrorString() As String
        Get
            ' Three known codes map to fixed text and any other code is shown as its number; for
            ' example 80 (&H50) gives "File Exists" and 5 gives "5".
            If (_copy_error = ERROR_PATH_NOT_FOUND) Then
                Return "Path not found"    '"パスが見つかりません" 
            ElseIf (_copy_error = ERROR_FILE_NOT_FOUND) Then
                Return "File not found"    '"ファイルが見つかりません" 
            ElseIf (_copy_error = ERROR_FILE_EXISTS) Then
                Return "File Exists"    '"ファイルが存在します" 
            Else
                Return _copy_error.ToString
            End If
        End Get
    End Property
    ''' <summary>
    ''' 現在の対象フォルダにあるファイル数を示す
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CopyCount() As Integer
        Get
            ' Returns 0 while no stepwise copy is open, instead of calling the native library with
            ' a zero handle.
            If (_handle = IntPtr.Zero) Then Return 0
            Return NMtpCopyFolderCount(_handle)
        End Get
    End Property
    ''' <summary>
    ''' 親フォルダーのパスを取得する
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Parent As String
        Get
            ' Returns a path string, not a DirectoryInfo; Path.GetDirectoryName gives Nothing for
            ' a root such as C:\.
            Return Path.GetDirectoryName(FullPath)
        End Get
    End Property
    ''' <summary>
    ''' ルートパス（フォルダ名を含まない）を取得する
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Root As String
        Get
            Return Path.GetPathRoot(FullPath)
        End Get
    End Property

End Class
End Namespace
