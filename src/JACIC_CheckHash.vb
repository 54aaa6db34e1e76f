' Declares a shared native entry point in the Plugins library that receives a file path as an ANSI
' string and returns an integer verdict on whether that text file was altered.
Imports System
Imports System.Runtime.InteropServices
<Serializable, ComVisibleAttribute(True)> Public Class JACIC_CheckHash
    ''' <summary>
    ''' JACIC_Utilitiesを使用して txtファイルが改ざんされているかチェックを行う
    ''' </summary>
    ''' <param name="checkFile"></param>
    ''' <returns>0:OK 1:NG -1:ERROR</returns>
    ''' <remarks></remarks>
    <DllImport("Plugins\JACIC_CheckHash.dll", EntryPoint:="JACIC_CheckHashValue", CharSet:=CharSet.Ansi)> _
    Public Shared Function JACIC_CheckHashValue(ByVal checkFile As String) As Integer
    End Function
End Class
