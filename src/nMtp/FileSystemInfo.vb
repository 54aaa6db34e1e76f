' Wraps one file or folder on either an ordinary drive or a portable media device and caches its
' attributes, three timestamps and size in protected fields. The cache is filled in one of two
' ways: at once from a WIN32_FIND_DATA record handed over by a directory enumeration, or lazily by
' GetStatus, which asks the native nMtpUtil library about FullPath the first time a property needs
' it. _read_flag records whether the cache is filled, and Refresh clears it to force another
' native read. Setters write through System.IO only for paths the native library does not
' recognise as device paths, and otherwise change nothing. DirectoryInfo and FileInfo derive from
' this class and reuse its cache and helpers.
Imports System
Imports System.IO
Imports System.Runtime.InteropServices
Namespace nMtp
    <Serializable, ComVisibleAttribute(True)>
    Public Class FileSystemInfo
        Inherits System.IO.FileSystemInfo
        ''' <summary>
        ''' True once the cached fields hold data from find data or from a successful native read;
        ''' GetStatus does nothing while it is True.
        ''' </summary>
        Protected _read_flag As Boolean = False
        ''' <summary>
        ''' -1 sets every flag bit, Directory included, so until a status read succeeds IsDirectory
        ''' and Exists treat the entry as a folder.
        ''' </summary>
        Protected _attributes As System.IO.FileAttributes = -1
        Protected _creation_time As DateTime
        Protected _last_access_time As DateTime
        Protected _last_write_time As DateTime
        Protected _length As Long = 0
        ''' <summary>
        ''' Character capacity used by DirectoryInfo.CopyNext for the name buffers it hands to the
        ''' native copy routine.
        ''' </summary>
        Protected MAX_PATH As Integer = 260
        ''' <summary>
        ''' Same bit as FileAttributes.Directory; CheckDirectory tests raw find-data attributes
        ''' against it.
        ''' </summary>
        Protected Const FILE_ATTRIBUTE_DIRECTORY As UInt32 = &H10

        ''' <summary>
        ''' Returns True for paths the native library handles as device paths; the constructor uses
        ''' it to skip Path.GetFullPath, and IsMtpDevice uses it to block every setter.
        ''' </summary>
        <DllImportAttribute("Plugins\x86\nMtpUtil.DLL", EntryPoint:="NMtpCheckDevicePathName", CharSet:=CharSet.Unicode)>
        Protected Shared Function NMtpCheckDevicePathName(ByVal path_name As String) As Boolean
        End Function
        ''' <summary>
        ''' Fills a WIN32_FIND_DATA for one path; GetStatus is its only caller here.
        ''' </summary>
        <DllImportAttribute("Plugins\x86\nMtpUtil.DLL", EntryPoint:="NMtpGetStatus", CharSet:=CharSet.Unicode, SetLastError:=True)>
        Protected Shared Function NMtpGetStatus(ByVal path_name As String, ByRef find_data As WIN32_FIND_DATA) As Boolean
        End Function

        ''' <summary>
        ''' Leaves both paths empty and the status unread.
        ''' </summary>
        Public Sub New()
            OriginalPath = "" : FullPath = "" : _read_flag = False
        End Sub
        ''' <summary>
        ''' Validates the path, keeps it as OriginalPath and sets FullPath, but reads no status; the
        ''' first property that needs attributes, times or size triggers GetStatus.
        ''' </summary>
        Public Sub New(ByVal path_name As String)
            Directory.CheckInvalidPathName(path_name, False)
            OriginalPath = path_name

            ' Only paths the native library does not claim are expanded to absolute form, and
            ' device paths are stored exactly as given. Example: "a.txt" with current folder C:\w
            ' becomes C:\w\a.txt.
            If (NMtpCheckDevicePathName(path_name) = False) Then
                FullPath = Path.GetFullPath(path_name)
            Else
                FullPath = path_name
            End If

            _read_flag = False
        End Sub
        ''' <summary>
        ''' Builds an entry from an enumeration result: path_name is the parent folder and find_data
        ''' describes the child. Every cached field is set here, so no native status call is made
        ''' until Refresh.
        ''' </summary>
        Public Sub New(ByVal path_name As String, ByVal find_data As WIN32_FIND_DATA)
            Directory.CheckInvalidPathName(path_name, False)

            _attributes = find_data.dwFileAttributes
            ' Each FILETIME arrives as two 32-bit halves joined as high << 32 plus low; for
            ' example high 1 and low 5 give 4294967301 ticks of 100 ns, which FromFileTimeUtc counts
            ' from the FILETIME epoch.
            _creation_time = DateTime.FromFileTimeUtc((CType(find_data.ftCreationTime.dwHighDateTime, Int64) << 32) + find_data.ftCreationTime.dwLowDateTime)    '作成日時
            _last_access_time = DateTime.FromFileTimeUtc((CType(find_data.ftLastAccessTime.dwHighDateTime, Int64) << 32) + find_data.ftLastAccessTime.dwLowDateTime)    '最終アクセス日時
            _last_write_time = DateTime.FromFileTimeUtc((CType(find_data.ftLastWriteTime.dwHighDateTime, Int64) << 32) + find_data.ftLastWriteTime.dwLowDateTime)      '最終更新日時
            ' The size is joined the same way: nFileSizeHigh 1 with nFileSizeLow 16 gives
            ' 4294967312 bytes.
            _length = (CType(find_data.nFileSizeHigh, Int64) << 32 Or find_data.nFileSizeLow)  'ファイルサイズ(バイト)

            ' The child's path is the parent plus cFileName, and FullPath takes it unchanged,
            ' without Path.GetFullPath.
            OriginalPath = Path.Combine(path_name, find_data.cFileName)
            FullPath = OriginalPath
            _read_flag = True
        End Sub

        ''' <summary>
        ''' Runs the native status query only while the cache is unread. When NMtpGetStatus returns
        ''' False nothing changes and _read_flag stays False, so the next property access tries
        ''' again.
        ''' </summary>
        Protected Sub GetStatus()
            If (_read_flag = False) Then
                Dim find_data As New WIN32_FIND_DATA
                If (NMtpGetStatus(FullPath, find_data) = True) Then
                    _read_flag = True
                    _attributes = find_data.dwFileAttributes
                    _creation_time = DateTime.FromFileTimeUtc((CType(find_data.ftCreationTime.dwHighDateTime, Int64) << 32) + find_data.ftCreationTime.dwLowDateTime)              '【JACICコメント】作成時刻を取得します。（抽象クラス追加分）
                    _last_access_time = DateTime.FromFileTimeUtc((CType(find_data.ftLastAccessTime.dwHighDateTime, Int64) << 32) + find_data.ftLastAccessTime.dwLowDateTime) '【JACICコメント】アクセス時刻を取得します。（抽象クラス追加分）
                    _last_write_time = DateTime.FromFileTimeUtc((CType(find_data.ftLastWriteTime.dwHighDateTime, Int64) << 32) + find_data.ftLastWriteTime.dwLowDateTime)       '【JACICコメント】最終更新時刻を取得します。（抽象クラス追加分）
                    _length = (CType(find_data.nFileSizeHigh, Int64) << 32) + find_data.nFileSizeLow
                End If
            End If
        End Sub
        ''' <summary>
        ''' True when the directory bit is set in a raw attribute value, whatever other bits are
        ''' present.
        ''' </summary>
        Protected Shared Function CheckDirectory(ByVal attr As UInt32) As Boolean
            If ((attr And FILE_ATTRIBUTE_DIRECTORY) = FILE_ATTRIBUTE_DIRECTORY) Then Return True Else Return False
        End Function
        ''' <summary>
        ''' Enumeration returns "." and ".." for the folder itself and its parent; callers skip them
        ''' so they do not recurse into the same folder or an upper one.
        ''' </summary>
        Protected Shared Function IsDots(ByVal name As String) As Boolean
            If (name = ".") OrElse (name = "..") Then Return True Else Return False
        End Function

        ''' <summary>
        ''' Picks folder or file deletion from IsDirectory, which may first read the status.
        ''' </summary>
        Public Overrides Sub Delete()
            If (IsDirectory) Then
                Directory.Delete(FullPath)
            Else
                File.Delete(FullPath)
            End If
        End Sub
        ''' <summary>
        ''' Discards the cached values and reads them again at once.
        ''' </summary>
        Public Sub Refresh()
            _read_flag = False
            GetStatus()
        End Sub
        ''' <summary>
        ''' Chooses the folder or file existence check by IsDirectory, which loads the status first.
        ''' </summary>
        Public Overrides ReadOnly Property Exists As Boolean
            Get
                If (IsDirectory) Then
                    Return Directory.Exists(FullPath)
                Else
                    Return File.Exists(FullPath)
                End If
            End Get
        End Property
        Public Overrides ReadOnly Property FullName As String
            Get
                Return FullPath
            End Get
        End Property
        ''' <summary>
        ''' Last path segment of FullName.
        ''' </summary>
        Public Overrides ReadOnly Property Name As String
            Get
                Return Path.GetFileName(FullName)
            End Get
        End Property
        ''' <summary>
        ''' Asks the native library on every call; the result is not cached.
        ''' </summary>
        Public ReadOnly Property IsMtpDevice As Boolean
            Get
                Return NMtpCheckDevicePathName(FullPath)
            End Get
        End Property
        Public ReadOnly Property IsDirectory As Boolean
            Get
                GetStatus()
                If ((_attributes And IO.FileAttributes.Directory) = IO.FileAttributes.Directory) Then Return True Else Return False
            End Get
        End Property

        Public Overridable Property Attributes As System.IO.FileAttributes
            Get
                GetStatus()
                Return _attributes
            End Get
            Set(ByVal value As IO.FileAttributes) '属性設定
                ' Changes apply only off device paths and only to files, so for folders and device
                ' entries the assignment is silently ignored. The cache is set before
                ' SetAttributes, so it already holds the new value if that call throws.
                If (Me.IsMtpDevice = False) Then
                    If (Me.IsDirectory = False) Then
                        _attributes = value
                        System.IO.File.SetAttributes(FullPath, _attributes)
                    End If
                End If

            End Set
        End Property

        ''' <summary>
        ''' Reads the cached field without GetStatus and compares it with FromFileTime(0), the local
        ''' form of a zero FILETIME. Before any status read the field holds DateTime's default
        ''' value, which differs from it, so the result is True.
        ''' </summary>
        Public ReadOnly Property IsValidCreationTime As Boolean
            Get
                If (_creation_time.ToLocalTime.CompareTo(DateTime.FromFileTime(0)) <> 0) Then Return True Else Return False '0ならシステム日付
            End Get
        End Property
        ''' <summary>
        ''' The getter returns the cached value without conversion, and the setter stores the given
        ''' value unchanged before writing it with the Utc file or folder call.
        ''' </summary>
        Public Overridable Property CreationTimeUtc As DateTime
            Get
                GetStatus()      '【JACICコメント】作成時刻を取得/設定できます。
                Return _creation_time
            End Get
            Set(ByVal value As DateTime) '作成日時
                ' Device paths are left untouched; otherwise the cache is set first, and the
                ' folder or file call chosen by IsDirectory then writes it.
                If (Me.IsMtpDevice = False) Then
                    _creation_time = value
                    If (Me.IsDirectory) Then
                        System.IO.Directory.SetCreationTimeUtc(FullPath, _creation_time)
                    Else
                        System.IO.File.SetCreationTimeUtc(FullPath, _creation_time)
                    End If
                End If
            End Set
        End Property
        ''' <summary>
        ''' The getter applies ToLocalTime to the cached value; the setter converts to universal
        ''' time before storing and writing.
        ''' </summary>
        Public Overridable Property CreationTime As DateTime
            Get
                GetStatus()        '作成日時
                Return _creation_time.ToLocalTime
            End Get
            Set(ByVal value As DateTime) '作成日時
                If (Me.IsMtpDevice = False) Then
                    If (Me.IsDirectory) Then
                        _creation_time = value.ToUniversalTime 'UTCに戻して設定する
                        System.IO.Directory.SetCreationTimeUtc(FullPath, _creation_time)
                    Else
                        _creation_time = value.ToUniversalTime
                        System.IO.File.SetCreationTimeUtc(FullPath, _creation_time)
                    End If
                End If

            End Set
        End Property

        ''' <summary>
        ''' Same test as IsValidCreationTime applied to the access time, also without reading the
        ''' status first.
        ''' </summary>
        Public ReadOnly Property IsValidLastAccessTime As Boolean
            Get
                If (_last_access_time.ToLocalTime.CompareTo(DateTime.FromFileTime(0)) <> 0) Then Return True Else Return False '0ならシステム日付
            End Get
        End Property
        Public Overridable Property LastAccessTimeUtc As DateTime
            Get
                GetStatus()        '【JACICコメント】アクセス時刻を取得/設定できます。
                Return _last_access_time
            End Get
            Set(ByVal value As DateTime) '最終アクセス日時
                If (Me.IsMtpDevice = False) Then
                    _last_access_time = value
                    If (Me.IsDirectory) Then
                        System.IO.Directory.SetLastAccessTimeUtc(FullPath, _last_access_time)
                    Else
                        System.IO.File.SetLastAccessTimeUtc(FullPath, _last_access_time)
                    End If
                End If
            End Set
        End Property
        ''' <summary>
        ''' Local counterpart of LastAccessTimeUtc: ToLocalTime when read, ToUniversalTime before
        ''' storing on write.
        ''' </summary>
        Public Overridable Property LastAccessTime As DateTime
            Get
                GetStatus()
                Return _last_access_time.ToLocalTime
            End Get
            Set(ByVal value As DateTime) '最終アクセス日時
                If (Me.IsMtpDevice = False) Then
                    _last_access_time = value.ToUniversalTime
                    If (Me.IsDirectory) Then
                        System.IO.Directory.SetLastAccessTimeUtc(FullPath, _last_access_time)
                    Else
                        System.IO.File.SetLastAccessTimeUtc(FullPath, _last_access_time)
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same zero-FILETIME test applied to the write time.
        ''' </summary>
        Public ReadOnly Property IsValidLastWriteTime As Boolean
            Get
                If (_last_write_time.ToLocalTime.CompareTo(DateTime.FromFileTime(0)) <> 0) Then Return True Else Return False '0ならシステム日付
            End Get
        End Property
        Public Overridable Property LastWriteTimeUtc As DateTime
            Get
                GetStatus()        '【JACICコメント】最終更新時刻を取得/設定できます。
                Return _last_write_time
            End Get
            Set(ByVal value As DateTime) '最終更新日時
                If (Me.IsMtpDevice = False) Then
                    _last_write_time = value
                    If (Me.IsDirectory) Then
                        System.IO.Directory.SetLastWriteTimeUtc(FullPath, _last_write_time)
                    Else
                        System.IO.File.SetLastWriteTimeUtc(FullPath, _last_write_time)
                    End If
                End If

            End Set
        End Property
        ''' <summary>
        ''' Local counterpart of LastWriteTimeUtc; writes are skipped on device paths and converted
        ''' with ToUniversalTime before they are stored.
        ''' </summary>
        Public Overridable Property LastWriteTime As DateTime
            Get
                GetStatus()        '【JACICコメント】最終更新時刻を取得/設定できます。
                Return _last_write_time.ToLocalTime
            End Get
            Set(ByVal value As DateTime) '最終更新日時
                If (Me.IsMtpDevice = False) Then
                    _last_write_time = value.ToUniversalTime
                    If (Me.IsDirectory) Then
                        System.IO.Directory.SetLastWriteTimeUtc(FullPath, _last_write_time)
                    Else
                        System.IO.File.SetLastWriteTimeUtc(FullPath, _last_write_time)
                    End If
                End If
            End Set
        End Property
    End Class
End Namespace
