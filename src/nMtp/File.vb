' Provides file operations over paths served by the native nMtpUtil library, modelled on
' System.IO.File: copy, move, delete, existence and timestamp queries. Each method validates its
' paths with Directory.CheckInvalidPathName, calls one native function, and turns a False return
' into a .NET exception chosen from the Win32 last-error code. The three Copy overloads funnel
' into the integer-flag form, and the six timestamp getters share the private GetTime.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices

Namespace nMtp
    Public Class File
#Region "Method"
#Region "Constant"
        ' Flag ----------------------------------------------------------------------
        Public Const CopyFailExists As Integer = 1
        Public Const CopyNewer As Integer = 16
        'Error Code
        Private Const ERROR_FILE_NOT_FOUND As Integer = 2
        Private Const ERROR_PATH_NOT_FOUND As Integer = 3
        Private Const ERROR_ACCESS_DENIED As Integer = 5
        Private Const ERROR_FILE_EXISTS As Integer = 80
        Private Const ERROR_CANNOT_MAKE As Integer = 82
        '
        Private Const MAX_PATH As Integer = 260
        '
        Private Const FILE_ATTRIBUTE_DIRECTORY As UInteger = 16
        Private Const timeCreation As Integer = 0
        Private Const timeLastWrite As Integer = 1
        Private Const timeLastAccess As Integer = 2
#End Region

#Region "DLL_Import"
        'File ----------------------------------------------------------------------
        Protected Declare Unicode Function NMtpCopyFile Lib "Plugins\x86\nMtpUtil.DLL" Alias "NMtpCopyFile" (src As String, dst As String, fail_exists As Integer) As Boolean
        Protected Declare Unicode Function NMtpMoveFile Lib "Plugins\x86\nMtpUtil.DLL" Alias "NMtpMoveFile" (src As String, dst As String) As Boolean
        Protected Declare Unicode Function NMtpDeleteFile Lib "Plugins\x86\nMtpUtil.DLL" Alias "NMtpDeleteFile" (path_name As String) As Boolean
        'GetStatus ----------------------------------------------------------------------
        Protected Declare Unicode Function NMtpGetStatus Lib "Plugins\x86\nMtpUtil.DLL" Alias "NMtpGetStatus" (path_name As String, ByRef find_data As WIN32_FIND_DATA) As Boolean
#End Region

#Region "パブリック関数"
        'File -----------------------------------------------------------------
        Public Shared Sub Copy(sourceFileName As String, destFileName As String)
            Copy(sourceFileName, destFileName, True)
        End Sub
        '
        Public Shared Sub Copy(sourceFileName As String, destFileName As String, overwrite As Boolean)
            Copy(sourceFileName, destFileName, If(overwrite, 0, CopyFailExists))
        End Sub
        '
        Public Shared Sub Copy(sourceFileName As String, destFileName As String, flag As Integer)
            Dim last_error As Integer
            Dim error_message As String
            '
            Directory.CheckInvalidPathName(sourceFileName, False)
            Directory.CheckInvalidPathName(destFileName, False)
            If Not NMtpCopyFile(sourceFileName, destFileName, flag) Then
                last_error = Marshal.GetLastWin32Error
                error_message = New Win32Exception(last_error).Message
                If last_error = ERROR_FILE_NOT_FOUND Then
                    Throw New FileNotFoundException(error_message)
                ElseIf last_error = ERROR_PATH_NOT_FOUND Then
                    Throw New DirectoryNotFoundException(error_message)
                Else
                    Throw New IOException(error_message)
                End If
            End If
        End Sub
        '
        Public Shared Sub Move(sourceFileName As String, destFileName As String)
            Dim last_error As Integer
            Dim error_message As String
            '
            Directory.CheckInvalidPathName(sourceFileName, False)
            Directory.CheckInvalidPathName(destFileName, False)
            '
            If Not NMtpMoveFile(sourceFileName, destFileName) Then
                last_error = Marshal.GetLastWin32Error
                error_message = New Win32Exception(last_error).Message
                If last_error = ERROR_FILE_NOT_FOUND Then
                    Throw New FileNotFoundException(error_message)
                ElseIf last_error = ERROR_PATH_NOT_FOUND Then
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
            Directory.CheckInvalidPathName(path_name, False)
            '
            If Not NMtpDeleteFile(path_name) Then
                last_error = Marshal.GetLastWin32Error
                error_message = New Win32Exception(last_error).Message
                If last_error = ERROR_FILE_NOT_FOUND Then
                    Throw New FileNotFoundException(error_message)
                Else
                    Throw New IOException(error_message)
                End If
            End If
        End Sub
        ''' <summary>
        ''' True only when the status query succeeds and the directory bit is clear. A missing path
        ''' or a folder yields False, while invalid input still throws from the path check.
        ''' </summary>
        Public Shared Function Exists(path_name As String) As Boolean
            Directory.CheckInvalidPathName(path_name, False)
            Dim find_data As New WIN32_FIND_DATA
            If NMtpGetStatus(path_name, find_data) Then
                If (find_data.dwFileAttributes And FILE_ATTRIBUTE_DIRECTORY) = 0 Then
                    Return True
                End If
            End If
            Return False
        End Function
        ''' <summary>
        ''' Timestamp worker matching Directory's version and combining the FILETIME halves the same
        ''' way. Unlike that version, a directory entry does not throw here: result stays the
        ''' default DateTime, and the local getters then pass it through ToLocalTime. A failed
        ''' status query throws DirectoryNotFoundException for code 3 and IOException otherwise.
        ''' </summary>
        Private Shared Function GetTime(path_name As String, time_type As Integer, local_flag As Boolean) As DateTime
            Dim last_error As Integer
            Dim error_message As String
            Dim find_data As New WIN32_FIND_DATA
            Dim result As New DateTime
            '
            Directory.CheckInvalidPathName(path_name, False)
            If NMtpGetStatus(path_name, find_data) Then
                If (find_data.dwFileAttributes And FILE_ATTRIBUTE_DIRECTORY) = 0 Then
                    If time_type = timeLastWrite Then
                        result = DateTime.FromFileTimeUtc((CType(find_data.ftLastWriteTime.dwHighDateTime, Long) << 32) + find_data.ftLastWriteTime.dwLowDateTime)
                    ElseIf time_type = timeCreation Then
                        result = DateTime.FromFileTimeUtc((CType(find_data.ftCreationTime.dwHighDateTime, Long) << 32) + find_data.ftCreationTime.dwLowDateTime)
                    ElseIf time_type = timeLastAccess Then
                        result = DateTime.FromFileTimeUtc((CType(find_data.ftLastAccessTime.dwHighDateTime, Long) << 32) + find_data.ftLastAccessTime.dwLowDateTime)
                    End If
                End If
            Else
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
        ''' The local-time getters pass local_flag True; the Utc variants return the UTC value
        ''' unchanged.
        ''' </summary>
        Public Shared Function GetCreationTime(path_name As String) As DateTime
            Return GetTime(path_name, timeCreation, True)
        End Function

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
#End Region
    End Class
End Namespace
