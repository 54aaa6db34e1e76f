' Handles one file: deletion, copying and moving go straight to File calls on FullPath, while
' read-only state and size come from the status cached by the base class.
Imports System.IO
Imports System.Runtime.InteropServices
Namespace nMtp
<Serializable, ComVisibleAttribute(True)> Public Class FileInfo
        Inherits FileSystemInfo

    ''' <summary>
    ''' Same values as the matching DirectoryInfo copy flags.
    ''' </summary>
    Public Const CopyFailExists As Integer = &H1        '同名ファイルがある場合はエラー
    Public Const CopyNewer As Integer = &H10            '既存Fileより新しい場合にコピーする

    Private Const INVALID_HANDLE_VALUE As Integer = -1
    Private Const MAX_DIR_PATH As Integer = 248

    Public Sub New(ByVal path_name As String)
        MyBase.New(path_name)
    End Sub
    Public Sub New(ByVal path_name As String, find_data As WIN32_FIND_DATA)
        MyBase.New(path_name, find_data)
    End Sub

    Public Overrides Sub Delete()
        File.Delete(FullPath)
    End Sub

    ''' <summary>
    ''' ファイルコピー  destFileNameが既に存在していると上書きされる
    ''' </summary>
    ''' <param name="destFileName">新しい場所</param>
    ''' <remarks>属性、時刻などは新しいファイルに保持</remarks>
    Public Overloads Sub CopyTo(ByVal destFileName As String)
        CopyTo(destFileName, False)
    End Sub
    ''' <summary>
    ''' ファイル移動
    ''' </summary>
    ''' <param name="destFileName">新しい場所</param>
    ''' <remarks>destFileNameが既に存在しているとエラー 属性、時刻などは新しいファイルに保持される</remarks>
    Public Overloads Sub MoveTo(ByVal destFileName As String)
        ' FullPath is not updated after the move, so this instance still refers to the old
        ' location.
        File.Move(FullPath, destFileName)
    End Sub
    ''' <summary>
    ''' ファイルコピー
    ''' </summary>
    ''' <param name="destFileName">新しい場所</param>
    ''' <param name="overwrite">既存ファイルに上書きするフラグ</param>
    ''' <remarks>属性、時刻などは新しいファイルに保持</remarks>
    Public Overloads Sub CopyTo(ByVal destFileName As String, ByVal overwrite As Boolean)
        File.Copy(FullPath, destFileName, overwrite)
    End Sub
    ''' <summary>
    ''' ファイルコピー
    ''' </summary>
    ''' <param name="destFileName">新しい場所</param>
    ''' <param name="flag">既存ファイルのコピーフラグ</param>
    ''' <remarks>属性、時刻などは新しいファイルに保持</remarks>
    Public Overloads Sub CopyTo(ByVal destFileName As String, ByVal flag As Integer)
        File.Copy(FullPath, destFileName, flag)
    End Sub

    ''' <summary>
    ''' Tests the ReadOnly bit of the cached attributes after loading them. If the status read
    ''' fails, the -1 default has every bit set and the file reports read-only.
    ''' </summary>
    Public ReadOnly Property IsReadOnly As Boolean
        Get
            GetStatus()
            If ((_attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly) Then Return True Else Return False
        End Get
    End Property
    Public ReadOnly Property Directory As DirectoryInfo
        Get
            ' Builds a new entry for the parent folder, so its path is validated and checked for
            ' device form again.
            Return New DirectoryInfo(Path.GetDirectoryName(FullPath))
        End Get
    End Property
    Public ReadOnly Property DirectoryName As String
        Get
            Return Path.GetDirectoryName(FullPath)
        End Get
    End Property

    Public ReadOnly Property Length As Long
        Get
            ' Cached 64-bit size taken from find data or from GetStatus; it stays 0 when no status
            ' could be read.
            GetStatus()         'ファイルサイズ(バイト)
            Return _length
        End Get
    End Property
End Class
End Namespace
