' Wraps a native folder picker exported by a helper DLL in a reusable dialog class. Callers set
' the owner handle, title and starting folder, then call ShowDialog, which passes them with a
' fixed-size buffer to the native function. Success copies the buffer into SelectPath and yields
' OK, and failure yields Cancel.
Imports System.Runtime.InteropServices
Imports System.Text

Namespace nMtp


Public Class FolderBrowserDialog

    ''' <summary>
    ''' Size, in characters, of the path buffer, and the same value is passed to the native call as
    ''' the buffer length.
    ''' </summary>
    Private Const MAX_DIR_PATH As Integer = 248
    Private m_Handle As IntPtr
    Private m_Description As String
    Private m_RootFolder As String
    Private m_SelectPath As String

    ''' <summary>
    ''' Unicode marshalling sends the title and folder as UTF-16 strings and lets the StringBuilder
    ''' act as an output buffer.
    ''' </summary>
    <DllImport("Plugins\x86\nMtpUtil.DLL", EntryPoint:="NMtpOpenFolderDialog", CharSet:=CharSet.Unicode)> _
    Protected Shared Function NMtpOpenFolderDialog(ByVal wnd As IntPtr,
                            ByVal title As String, ByVal folder As String, ByVal filename As StringBuilder, ByVal length As Integer, ByVal flag As Integer) _
                            As Boolean
    End Function

    Public Sub New()
        Handle = IntPtr.Zero
    End Sub

    Public Sub New(ByVal hwnd As IntPtr)
        Handle = hwnd
    End Sub


    Public Property Handle() As IntPtr
        Get
            Return m_Handle
        End Get
        Set(ByVal value As IntPtr)
            m_Handle = value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return m_Description
        End Get
        Set(ByVal value As String)
            m_Description = value
        End Set
    End Property
    Public Property RootFolder() As String
        Get
            Return m_RootFolder
        End Get
        Set(ByVal value As String)
            m_RootFolder = value
        End Set
    End Property
    Public Property SelectPath() As String
        Get
            Return m_SelectPath
        End Get
        Set(ByVal value As String)
            m_SelectPath = value
        End Set
    End Property


    Public Function ShowDialog() As System.Windows.Forms.DialogResult
        Dim filepath As New StringBuilder(MAX_DIR_PATH)
        Dim ret As Boolean
        ret = NMtpOpenFolderDialog(Handle, Description, RootFolder, filepath, MAX_DIR_PATH, 0)
        If ret Then
            SelectPath = filepath.ToString()
            Return System.Windows.Forms.DialogResult.OK
        Else
            ' A false result leaves SelectPath unchanged, so it may still hold an earlier
            ' selection.
            Return System.Windows.Forms.DialogResult.Cancel
        End If
    End Function

End Class


End Namespace
