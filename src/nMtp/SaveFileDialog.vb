' Shows the native save-file dialog and, when it succeeds, stores the chosen name in FileName. It
' adds a create-prompt option to the base mask and otherwise passes the inherited settings
' straight through.
Imports System.Text
Imports System.Windows.Forms

Namespace nMtp
    Public Class SaveFileDialog
        Inherits FileDialog

#Region "DLL Import"
        Protected Declare Unicode Function NMtpSaveDialog Lib "Plugins\x86\nMtpUtil.DLL" Alias "NMtpSaveDialog" (wnd As IntPtr, title As String, folder As String, name As String,
                                          filter As String, filter_index As Integer, ext As String, filename As Text.StringBuilder, length As Integer, flag As UInt32) As Boolean
#End Region

#Region "Flags"
#End Region

#Region "プロパティ"

        Private m_CreatePrompt As Boolean

        Public Sub New()
            CreatePrompt = True
        End Sub
        Public Sub New(hwnd As IntPtr)
            MyBase.New(hwnd)
            CreatePrompt = True
        End Sub
        Public Property CreatePrompt() As Boolean
            Get
                Return m_CreatePrompt
            End Get
            Set
                m_CreatePrompt = value
            End Set
        End Property
#End Region
        ''' <summary>
        ''' Adds SaveCreatePrompt (&amp;H2000) when CreatePrompt is on. With every default on the
        ''' mask is &amp;H3808, which includes FileMustExist because CheckFileExists also defaults
        ''' to True.
        ''' </summary>
        Protected Overrides Function MakeFolderOption() As UInt32
            Dim folder_option As UInt32
            '
            folder_option = MyBase.MakeFolderOption()
            If CreatePrompt Then
                folder_option = folder_option Or SaveCreatePrompt
            End If
            Return folder_option
        End Function
        ''' <summary>
        ''' True from NMtpSaveDialog gives OK and copies the 260-character buffer into FileName;
        ''' False gives Cancel and leaves FileName unchanged.
        ''' </summary>
        Public Function ShowDialog() As DialogResult
            Dim file_name As New StringBuilder(MAX_PATH)
            '
            If NMtpSaveDialog(Handle, Title, InitialDirectory, FileName, Filter, FilterIndex, DefaultExt, file_name, MAX_PATH, MakeFolderOption) Then
                FileName = file_name.ToString
                Return DialogResult.OK
            Else
                Return DialogResult.Cancel
            End If
        End Function
    End Class
End Namespace
