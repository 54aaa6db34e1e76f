' Base for the native open and save dialogs. It holds the settings both share (title, initial
' folder, file name, filter, default extension, owner window and three checking switches) and
' turns the switches into a bit mask with MakeFolderOption. Subclasses call the base
' MakeFolderOption and OR in their own bits before passing the mask and these properties to their
' native dialog call.
Imports System.Windows.Forms

Namespace nMtp
    Public Class FileDialog

#Region "Flag"
        'FileDialog
        Protected Const DeleteTopPC As UInt32 = 1
        Protected Const SaveOverWritePrompt As UInt32 = 2
        Protected Const StrictFileTypes As UInt32 = 4
        Protected Const NoChangeDir As UInt32 = 8
        Protected Const AllowMultiSelect As UInt32 = &H200
        Protected Const PathMustExist As UInt32 = &H800
        Protected Const FileMustExist As UInt32 = &H1000
        Protected Const SaveCreatePrompt As UInt32 = &H2000
        Protected Const NoReadOnlyReturn As UInt32 = &H8000
        Protected Const HideMruPlace As UInt32 = &H20000
        Protected Const HidePinnedPlaces As UInt32 = &H40000
        Protected Const NoDereferenceLinks As UInt32 = &H100000
        Protected Const DontAddToRecent As UInt32 = &H2000000
        Protected Const ShowHidden As UInt32 = &H10000000
        Protected Const PreviewPanelOn As UInt32 = &H40000000
        ''' <summary>
        ''' Buffer size in characters that the subclasses use for the returned file name.
        ''' </summary>
        Protected Const MAX_PATH As Integer = 260
#End Region

#Region "プロパティ"

        ''' <summary>
        ''' String settings start as empty strings, so a dialog shown without setting them passes
        ''' empty text rather than Nothing.
        ''' </summary>
        Private m_DefaultExt As String = ""
        Private m_FileName As String = ""
        Private m_Filter As String = ""
        Private m_FilterIndex As Integer
        Private m_InitialDirectory As String = ""
        Private m_Title As String = ""
        ''' <summary>
        ''' Owner window handle given to the native dialog; it is IntPtr.Zero when the parameterless
        ''' constructor is used.
        ''' </summary>
        Private m_Handle As IntPtr
        Private m_CheckFileExists As Boolean
        Private m_CheckPathExists As Boolean
        Private m_RestoreDirectory As Boolean

        Public Property DefaultExt() As String
            Get
                Return m_DefaultExt
            End Get
            Set
                m_DefaultExt = value
            End Set
        End Property
        Public Property FileName() As String
            Get
                Return m_FileName
            End Get
            Set
                m_FileName = value
            End Set
        End Property
        Public Property Filter() As String
            Get
                Return m_Filter
            End Get
            Set
                m_Filter = value
            End Set
        End Property
        Public Property FilterIndex() As Integer
            Get
                Return m_FilterIndex
            End Get
            Set
                m_FilterIndex = value
            End Set
        End Property
        Public Property InitialDirectory() As String
            Get
                Return m_InitialDirectory
            End Get
            Set
                m_InitialDirectory = value
            End Set
        End Property
        Public Property Title() As String
            Get
                Return m_Title
            End Get
            Set
                m_Title = value
            End Set
        End Property
        Public Property Handle() As IntPtr
            Get
                Return m_Handle
            End Get
            Set
                m_Handle = value
            End Set
        End Property
        Public Property CheckFileExists() As Boolean
            Get
                Return m_CheckFileExists
            End Get
            Set
                m_CheckFileExists = value
            End Set
        End Property
        Public Property CheckPathExists() As Boolean
            Get
                Return m_CheckPathExists
            End Get
            Set
                m_CheckPathExists = value
            End Set
        End Property
        Public Property RestoreDirectory() As Boolean
            Get
                Return m_RestoreDirectory
            End Get
            Set
                m_RestoreDirectory = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Defaults: no owner, both existence checks and directory restore on, and FilterIndex 1.
        ''' </summary>
        Public Sub New()
            Handle = IntPtr.Zero
            CheckPathExists = True
            CheckFileExists = True
            RestoreDirectory = True
            FilterIndex = 1
        End Sub
        ''' <summary>
        ''' Same defaults as the parameterless constructor, with hwnd as the owner window.
        ''' </summary>
        Public Sub New(hwnd As IntPtr)
            Handle = hwnd
            CheckPathExists = True
            CheckFileExists = True
            RestoreDirectory = True
            FilterIndex = 1
        End Sub
        ''' <summary>
        ''' Builds the base mask from the three switches. With the defaults all on it returns
        ''' &amp;H1000 Or &amp;H800 Or 8 = &amp;H1808; clearing all three gives 0. Overrides start
        ''' from this value, so a change here reaches both dialogs.
        ''' </summary>
        Protected Overridable Function MakeFolderOption() As UInt32
            Dim folder_option As UInt32

            folder_option = 0
            If CheckFileExists Then
                folder_option = folder_option Or FileMustExist
            End If
            If CheckPathExists Then
                folder_option = folder_option Or PathMustExist
            End If
            ' RestoreDirectory maps to the NoChangeDir bit.
            If RestoreDirectory Then
                folder_option = folder_option Or NoChangeDir
            End If
            Return folder_option
        End Function

    End Class
End Namespace
