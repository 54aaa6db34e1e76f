' Reads the settings XML beside the executable into a Config object graph with XmlSerializer, then
' rewrites SaveFolder as a path under the executable's folder and makes sure that folder exists.
' Each call to Load reads the file again, so callers that call it on every access see edits on
' disk at once. A malformed file surfaces as an exception from Deserialize, which callers such as
' frmMain catch and report.
Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' 環境設定ファイル(実行ファイルと同じフォルダの Config.xml)の読込
''' </summary>
Public Class clsConfig

    ''' <summary>環境設定ファイルのパス</summary>
    Public Shared ReadOnly Property FilePath As String
        Get
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Config.xml")
        End Get
    End Property

    ''' <summary>
    ''' 環境設定を読み込む。壊れている場合は例外になります。
    ''' 保存先フォルダは実行ファイルのフォルダからの相対パスも可で、無ければ作成します。
    ''' </summary>
    Public Function Load() As Config
        Dim serializer As New XmlSerializer(GetType(Config))
        Dim conf As Config
        Using sr As New StreamReader(FilePath, System.Text.Encoding.UTF8)
            conf = DirectCast(serializer.Deserialize(sr), Config)
        End Using
        ' Path.Combine returns the second part unchanged when it is rooted, so "D:\data" is kept
        ' as is while "data" becomes "<base>\data"; an empty SaveFolder yields the base folder
        ' itself.
        conf.FolderInfo.SaveFolder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, conf.FolderInfo.SaveFolder)
        ' CreateDirectory does nothing when the folder already exists, so repeated loads are
        ' harmless.
        Directory.CreateDirectory(conf.FolderInfo.SaveFolder)
        Return conf
    End Function

End Class

''' <summary>環境設定</summary>
Public Class Config
    ''' <summary>
    ''' XmlSerializer constructs the object before filling it, so these initializers leave each
    ''' section non-null when its element is absent from the XML.
    ''' </summary>
    Public Property FolderInfo As New ConfigFolder
    Public Property InitialInfo As New ConfigInitial
End Class

''' <summary>保存先フォルダ</summary>
Public Class ConfigFolder
    Public Property SaveFolder As String = String.Empty
End Class

''' <summary>基本情報の初期値（InitialUse が True の時だけ使います）</summary>
Public Class ConfigInitial
    Public Property InitialUse As Boolean
    Public Property EngineerName As String = String.Empty
    Public Property LectureInstitution As String = String.Empty
    Public Property CertificateNo As String = String.Empty
    Public Property EngineerType As Integer
    Public Property EngineerRegistName As String = String.Empty
    Public Property EngineerRegistType As Integer
    Public Property EngineerRegistNo As String = String.Empty
    Public Property OfficeName As String = String.Empty
    Public Property OfficeRegistName As String = String.Empty
    Public Property OfficeRegistNo As String = String.Empty
End Class
