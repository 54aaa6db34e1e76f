' Managed mirrors of the native find-data record and its 64-bit timestamp, laid out sequentially
' with Unicode strings so the marshaller can copy them field by field across the native boundary.
Imports System.Runtime.InteropServices

Namespace nMtp
    ''' <summary>
    ''' 検索・状態取得で nMtpUtil から受け取るファイル情報（Unicode、ネイティブ側と同じ並び）
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure WIN32_FIND_DATA
        Public dwFileAttributes As UInt32
        Public ftCreationTime As FILETIME
        Public ftLastAccessTime As FILETIME
        Public ftLastWriteTime As FILETIME
        ''' <summary>
        ''' The size is split into halves: the full size is nFileSizeHigh * 2^32 + nFileSizeLow.
        ''' </summary>
        Public nFileSizeHigh As UInt32
        Public nFileSizeLow As UInt32
        Public dwReserved0 As UInt32
        Public dwReserved1 As UInt32
        ''' <summary>
        ''' ByValTStr embeds a fixed 260-character buffer inline, and the string ends at the first
        ''' null.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> Public cFileName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=14)> Public cAlternateFileName As String
    End Structure

    ''' <summary>1601/01/01 からの 100 ナノ秒単位の時刻（上位・下位 32 ビット）</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure FILETIME
        Public dwLowDateTime As UInt32
        Public dwHighDateTime As UInt32
    End Structure
End Namespace
