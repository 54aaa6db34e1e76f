' Shows the native open-file dialog and collects its result into FileName and, for
' multi-selection, FileNames. ShowDialog builds the option mask and opens the dialog. When several
' files may be chosen, it reads the rest one at a time through NMtpOpenDialogNext before closing
' the dialog handle.
Imports System.Text
Imports System.Windows.Forms

Namespace nMtp
    Public Class OpenFileDialog
        Inherits FileDialog

#Region "DLL Import"
        Protected Declare Unicode Function NMtpOpenDialog Lib "Plugins\x86\nMtpUtil.DLL" Alias "NMtpOpenDialog" (wnd As IntPtr, title As String, folder As String, name As String, filter As String,
                                          index As Integer, ext As String, filename As StringBuilder, length As UInt32, flag As UInt32) As Integer
        Protected Declare Unicode Function NMtpOpenDialogNext Lib "Plugins\x86\nMtpUtil.DLL" Alias "NMtpOpenDialogNext" (handle As Integer, filename As StringBuilder, length As UInt32) As Boolean
        Protected Declare Unicode Function NMtpOpenDialogClose Lib "Plugins\x86\nMtpUtil.DLL" Alias "NMtpOpenDialogClose" (handle As Integer) As Boolean
#End Region

#Region "Flags"

#End Region
#Region "プロパティ"

        ''' <summary>
        ''' Backing list for FileNames. It is replaced on each successful multi-select dialog and
        ''' left as is otherwise, so without AllowSelect it keeps its earlier contents, which are
        ''' empty at first.
        ''' </summary>
        Protected _file_list As New List(Of String)
        Private m_AllowSelect As Boolean
        Private m_PreviewPanel As Boolean

        Public Sub New()
            AllowSelect = False
            PreviewPanel = False
        End Sub
        Public Sub New(hwnd As IntPtr)
            MyBase.New(hwnd)
            AllowSelect = False
            PreviewPanel = False
        End Sub
        Public Property AllowSelect() As Boolean
            Get
                Return m_AllowSelect
            End Get
            Set
                m_AllowSelect = value
            End Set
        End Property
        Public Property PreviewPanel() As Boolean
            Get
                Return m_PreviewPanel
            End Get
            Set
                m_PreviewPanel = value
            End Set
        End Property
        Public ReadOnly Property FileNames() As String()
            Get
                Return _file_list.ToArray
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Adds AllowMultiSelect (&amp;H200) and PreviewPanelOn (&amp;H40000000) to the base mask;
        ''' with base defaults and AllowSelect on, &amp;H1808 becomes &amp;H1A08.
        ''' </summary>
        Protected Overrides Function MakeFolderOption() As UInt32
            Dim folder_option As UInt32
            '
            folder_option = MyBase.MakeFolderOption()
            If AllowSelect Then
                folder_option = folder_option Or AllowMultiSelect
            End If
            If PreviewPanel Then
                folder_option = folder_option Or PreviewPanelOn
            End If
            Return folder_option
        End Function
        ''' <summary>
        ''' A nonzero return from NMtpOpenDialog counts as OK and zero as Cancel. The chosen name
        ''' goes into FileName, replacing the initial name that was passed in; on Cancel, FileName
        ''' keeps its value.
        ''' </summary>
        Public Function ShowDialog() As DialogResult
            Dim dialog_handle As Integer
            Dim file_name As New StringBuilder(MAX_PATH)
            Dim folder_option As UInt32
            '
            folder_option = MakeFolderOption()
            dialog_handle = NMtpOpenDialog(Handle, Title, InitialDirectory, FileName, Filter, FilterIndex, DefaultExt,
                                    file_name, MAX_PATH, folder_option)
            If dialog_handle Then
                FileName = file_name.ToString
                ' Tests the computed mask rather than AllowSelect, so an override of
                ' MakeFolderOption that sets the bit also enables collection of further names.
                If (folder_option And AllowMultiSelect) = AllowMultiSelect Then
                    _file_list = New List(Of String)
                    _file_list.Add(FileName)
                    ' The same buffer is reused for each further name until the native call
                    ' returns False.
                    While NMtpOpenDialogNext(dialog_handle, file_name, MAX_PATH)
                        _file_list.Add(file_name.ToString)
                    End While
                    NMtpOpenDialogClose(dialog_handle)
                End If
                Return DialogResult.OK
            Else
                Return DialogResult.Cancel
            End If
        End Function

    End Class
End Namespace
