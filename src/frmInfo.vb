' Drives the survey editing window. At load it builds one borderless child form per survey section
' for the chosen input type, feeds each child the shared Inspection held in Data, and lists the
' section names in the left grid; a click on a row shows that section's child and hides the rest.
' Data flows back from the children through each cldBase.Save call before printing, before saving
' and before the unsaved-change check, which compares a fresh XML serialization with the snapshot
' kept in m_LoadData. Opening an existing folder reads SAVE.xml from the root or from a subfolder
' and then merges the photo lists found in every subfolder. Saving stores SAVE.xml in a folder
' named after the trimmed building name. Before saving, the embedded photo form is closed, because
' the folder may be renamed or replaced; afterwards it is reopened.
Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' Keeps the main form only so it can be shown again on close. Everything else lives in the fields
''' below and in the child forms registered in frmList, which all share the single Inspection
''' instance in Data.
''' </summary>
Public Class frmInfo

    'フォーム毎に保持するデータは下記のフォーム変数で保持します。
#Region "フォーム変数定義域"

    ''' <summary>メインフォーム(画面遷移元画面)</summary>
    Private MainForm As frmMain
    ''' <summary>
    ''' Chooses which section set is built, A or B, and which section properties SubPhotos_Load
    ''' merges. Any other value leaves frmList empty, so the grid shows no rows.
    ''' </summary>
    Private InpType As clsConst.InputType

    ''' <summary>
    ''' Folder of the survey being edited. Empty means a new survey that has never been saved.
    ''' DataSave fills it on the first save and rewrites it whenever the folder is moved to a new
    ''' building name. Photo file names are resolved relative to it.
    ''' </summary>
    Private SaveFolder As String = String.Empty

    ''' <summary>データ</summary>
    Private Data As Inspection

    ''' <summary>初期読込時のデータ</summary>
    Private m_LoadData As String

    ''' <summary>
    '''選択された中項目を保持 
    ''' </summary>
    Private CurrentBui As String

    ''' <summary>
    ''' フォーム一覧
    ''' キー　:　部位名
    ''' 値　　:　参照フォームのクラス
    ''' </summary>
    Private frmList As New Dictionary(Of String, Form)

#End Region

#Region "フォームロード処理"
    ''' <summary>
    ''' デフォルトコンストラクタは使用禁止
    ''' </summary>
    Private Sub New()
        '使用禁止
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' pFilePath is the survey folder to open; leave it empty to start a new survey. The caller's
    ''' main form is hidden here and is shown again only from frmInfo_Closed.
    ''' </summary>
    Sub New(ByVal pMain As frmMain, pInpType As clsConst.InputType, Optional ByVal pFilePath As String = "")

        ' Chains to the private constructor so InitializeComponent runs before any control below
        ' is touched.
        Me.New()

        InpType = pInpType
        ' A non-empty value here makes frmInfo_Load read the folder instead of starting from an
        ' empty Inspection.
        SaveFolder = pFilePath

        MainForm = pMain
        pMain.Hide()

        ' The right half of Sub2Split hosts the photo form. It stays collapsed until OpenPhotos
        ' places one there.
        Sub2Split.Panel2Collapsed = True
    End Sub

    ''' <summary>
    ''' Order matters here. Data is loaded completely, including photos merged from subfolders,
    ''' before the baseline snapshot is taken. The snapshot is taken before any child reads Data.
    ''' GetDataAndIsUpdate later reports a change whenever what the children write back differs from
    ''' that baseline in any serialized detail.
    ''' </summary>
    Private Sub frmInfo_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        'Open時は保存先パスをセットする
        If SaveFolder <> String.Empty Then
            'データ読込み
            Data = LoadSaveFile(SaveFolder)
            ' Runs only for an existing folder, and only after LoadSaveFile, because it merges
            ' photos into the Data just assigned.
            SubPhotos_Load()

        Else
            ' A new survey starts from an empty Inspection, and the serialization of that empty
            ' object becomes the baseline for the close prompt.
            Data = New Inspection()
        End If

        'サブユーザコントロールを生成
        m_LoadData = GetXmlText(Data)

        ' Each dictionary key is both the text of a grid row and the lookup key used by CellClick
        ' and by rdoConstructionType1_IsCheck, so renaming a key means changing those string
        ' literals too. Every value must derive from cldBase, since the loop below casts each one
        ' with DirectCast.
        Select Case InpType
            Case clsConst.InputType.A
                ' The 基本情報 entry is the only one shown at start and the only one whose selection
                ' triggers the ViewPartsInfo summary in CellClick.
                frmList.Add("基本情報", New cldTypeA00)

                frmList.Add("【 １ 】 基礎(構造)", New cldTypeA01)
                frmList.Add("【 ２ 】 床(構造)", New cldTypeA02)
                frmList.Add("【 ３ 】 柱及び梁(構造)", New cldTypeA03)

                ' Type A splits section 4 into two entries, so its list holds seventeen numbered
                ' sections but eighteen section forms besides basic info.
                frmList.Add("【 ４ 】 外壁１(構造)", New cldTypeA04_1)
                frmList.Add("【 ４ 】 外壁２(構造)", New cldTypeA04_2)

                frmList.Add("【 ５ 】 バルコニー(及び共用廊下)(構造)", New cldTypeA05)
                frmList.Add("【 ６ 】 内壁(構造)", New cldTypeA06)
                frmList.Add("【 ７ 】 天井(構造)", New cldTypeA07)
                frmList.Add("【 ８ 】 コンクリート圧縮強度(構造)", New cldTypeA08)
                frmList.Add("【 ９ 】 鉄筋探査(構造)", New cldTypeA09)

                frmList.Add("【１０】 外壁(雨水)", New cldTypeA10)
                frmList.Add("【１１】 内壁(雨水)", New cldTypeA11)
                frmList.Add("【１２】 天井(雨水)", New cldTypeA12)
                frmList.Add("【１３】 屋根(雨水)", New cldTypeA13)

                frmList.Add("【１４】 耐震性に関する書類の確認", New cldTypeA14)
                frmList.Add("【１５】 調査時の状況", New cldTypeA15)

                frmList.Add("【１６】 オプション設備配管【給水・給湯管】【排水管】【換気ダクト】", New cldTypeA16)
                frmList.Add("【１７】 オプション給排水設備・電気設備・ガス設備", New cldTypeA17)
            ' Type B has twenty-three numbered sections plus basic info, each with its own child
            ' class.
            Case clsConst.InputType.B
                frmList.Add("基本情報", New cldTypeB00)

                frmList.Add("【 １ 】 基礎(構造)", New cldTypeB01)
                frmList.Add("【 ２ 】 土台・床組(構造)", New cldTypeB02)
                frmList.Add("【 ３ 】 床(構造)", New cldTypeB03)
                frmList.Add("【 ４ 】 柱及び梁(構造)", New cldTypeB04)
                frmList.Add("【 ５ 】 外壁及び軒裏(構造)", New cldTypeB05)
                frmList.Add("【 ６ 】 バルコニー(構造)", New cldTypeB06)
                frmList.Add("【 ７ 】 内壁(構造)", New cldTypeB07)
                frmList.Add("【 ８ 】 天井(構造)", New cldTypeB08)
                frmList.Add("【 ９ 】 小屋組(下屋部分を含む)(構造)", New cldTypeB09)
                frmList.Add("【１０】 蟻害・腐朽等(構造)", New cldTypeB10)
                frmList.Add("【１１】 鉄筋探査(構造)", New cldTypeB11)
                frmList.Add("【１２】 コンクリート圧縮強度(構造)", New cldTypeB12)

                frmList.Add("【１３】 外壁(雨水)", New cldTypeB13)
                frmList.Add("【１４】 軒裏(雨水)", New cldTypeB14)
                frmList.Add("【１５】 バルコニー(及び共用廊下)(雨水)", New cldTypeB15)
                frmList.Add("【１６】 内壁(雨水)", New cldTypeB16)
                frmList.Add("【１７】 天井(雨水)", New cldTypeB17)
                frmList.Add("【１８】 小屋組(雨水)", New cldTypeB18)
                frmList.Add("【１９】 屋根(雨水)", New cldTypeB19)

                frmList.Add("【２０】 耐震性に関する書類の確認", New cldTypeB20)
                frmList.Add("【２１】 調査時の状況", New cldTypeB21)

                frmList.Add("【２２】 オプション設備配管【給水・給湯管】【排水管】【換気ダクト】", New cldTypeB22)
                frmList.Add("【２３】 オプション給排水設備・電気設備・ガス設備", New cldTypeB23)
            ' Any other input type builds nothing: the grid stays empty and CurrentBui stays
            ' Nothing.
            Case Else
                'なにもしない
        End Select



        ' Turns each section form into an embeddable child. A Form must have TopLevel set to False
        ' before it can be added to another control's Controls collection. The borderless, hidden
        ' children are stacked in the same panel, and only one of them is visible at a time.
        For Each buf In frmList
            buf.Value.TopLevel = False
            buf.Value.FormBorderStyle = Windows.Forms.FormBorderStyle.None
            buf.Value.Visible = False

            ' Pushes the shared Data into the child's controls. Each child later writes its values
            ' back into an Inspection through Save.
            DirectCast(buf.Value, cldBase).Read(Data)
            '各ユーザコントロールにデータを適用
            Sub2Split.Panel1.Controls.Add(buf.Value)
            '左側のデータグリッドにデータを追加
            DgvCheckList.Rows.Add(buf.Key)
            '基本情報以外は一旦非表示
            If buf.Key = "基本情報" Then
                ' Only the basic-info child starts visible.
                frmList(buf.Key).Visible = True
                ' Sizing AutoScrollMinSize to the child gives the panel scroll bars whenever the
                ' child is larger than the visible area. CellClick repeats this for whichever
                ' section is selected.
                Sub2Split.Panel1.AutoScrollMinSize = New Size(frmList(buf.Key).Width, frmList(buf.Key).Height)
            End If
            ' CurrentBui starts at basic info, so a photo form opened before any grid click binds
            ' to that section.
            CurrentBui = "基本情報"
        Next

    End Sub

    ''' <summary>
    ''' 対象の格納パスに存在するファイルを読込む
    ''' </summary>
    ''' <param name="pSaveFile"></param>
    ''' <returns></returns>
    Function LoadSaveFile(ByVal pSaveFile As String) As Inspection
        ' Stays Nothing unless a subfolder file is chosen below; the fallback at the end then
        ' loads the root SAVE.xml.
        Dim rtnInsp As Inspection = Nothing
        Dim mSave As New clsSaveFile

        ' [SAVE]フォルダ直下のｻﾌﾞﾌｫﾙﾀﾞ取得
        Dim tgtDir = (From str In IO.Directory.GetDirectories(SaveFolder, "*", IO.SearchOption.TopDirectoryOnly)
                      Where Not str.Contains("UserAddPhotos")).ToArray()

        ' Directory.GetDirectories above throws if the folder does not exist, so only existing
        ' folders can be opened. Subfolders whose path contains UserAddPhotos are never
        ' candidates.
        If tgtDir IsNot Nothing AndAlso tgtDir.Length > 0 Then
            Dim rootTime As DateTime
            Dim maxTime As DateTime = DateTime.MinValue
            ' Receives the full path of a subfolder SAVE.xml only when one is judged newer than
            ' the root file. An empty value means the root file is used.
            Dim maxSaveFolder As String = String.Empty

            'ルートのフォルダに格納されている[SAVE.xml]は古いデータの可能性がある為
            'ルートに格納されているデータの保存時間を取得
            rootTime = System.IO.File.GetLastWriteTime(SaveFolder & "\SAVE.xml")

            ' 読込まれている保存データより最新の保存データが存在するか確認
            ' 存在する場合は比較対象を更新
            For Each elem In tgtDir
                If System.IO.File.GetLastWriteTime(elem & "\SAVE.xml") > maxTime Then
                    maxTime = System.IO.File.GetLastWriteTime(elem & "\SAVE.xml")

                    ' 取得された比較対象がルート保存データより新しい場合、読込対象のXMLパスに格納
                    If maxTime > rootTime Then
                        maxSaveFolder = elem & "\SAVE.xml"
                    End If
                End If
            Next

            ' 読込対象が存在する場合
            If maxSaveFolder <> String.Empty Then
                ' A chosen subfolder file replaces the root data wholesale. Its photo lists are
                ' then emptied, so photos come only from the merge in SubPhotos_Load, which
                ' prefixes each file name with its subfolder.
                rtnInsp = mSave.Load(maxSaveFolder)
                '写真データを含まないよう修正
                If rtnInsp.Info IsNot Nothing Then
                    If rtnInsp.Info.Photos IsNot Nothing Then
                        ' Only lists that exist are replaced with an empty list. A section that is
                        ' Nothing stays Nothing, so later code that reads these sections must
                        ' still allow for Nothing.
                        rtnInsp.Info.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.A01 IsNot Nothing Then
                    If rtnInsp.A01.Photos IsNot Nothing Then
                        rtnInsp.A01.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.A02 IsNot Nothing Then
                    If rtnInsp.A02.Photos IsNot Nothing Then
                        rtnInsp.A02.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.A03 IsNot Nothing Then
                    If rtnInsp.A03.Photos IsNot Nothing Then
                        rtnInsp.A03.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.A04_1 IsNot Nothing Then
                    If rtnInsp.A04_1.Photos IsNot Nothing Then
                        rtnInsp.A04_1.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.A04_2 IsNot Nothing Then
                    If rtnInsp.A04_2.Photos IsNot Nothing Then
                        rtnInsp.A04_2.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.A05 IsNot Nothing Then
                    If rtnInsp.A05.Photos IsNot Nothing Then
                        rtnInsp.A05.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.A06 IsNot Nothing Then
                    If rtnInsp.A06.Photos IsNot Nothing Then
                        rtnInsp.A06.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.A07 IsNot Nothing Then
                    If rtnInsp.A07.Photos IsNot Nothing Then
                        rtnInsp.A07.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.A08 IsNot Nothing Then
                    If rtnInsp.A08.Photos IsNot Nothing Then
                        rtnInsp.A08.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.A09 IsNot Nothing Then
                    If rtnInsp.A09.Photos IsNot Nothing Then
                        rtnInsp.A09.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.A10 IsNot Nothing Then
                    If rtnInsp.A10.Photos IsNot Nothing Then
                        rtnInsp.A10.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.A11 IsNot Nothing Then
                    If rtnInsp.A11.Photos IsNot Nothing Then
                        rtnInsp.A11.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.A12 IsNot Nothing Then
                    If rtnInsp.A12.Photos IsNot Nothing Then
                        rtnInsp.A12.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.A13 IsNot Nothing Then
                    If rtnInsp.A13.Photos IsNot Nothing Then
                        rtnInsp.A13.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.A14 IsNot Nothing Then
                    If rtnInsp.A14.Photos IsNot Nothing Then
                        rtnInsp.A14.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.A15 IsNot Nothing Then
                    If rtnInsp.A15.Photos IsNot Nothing Then
                        rtnInsp.A15.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.A16 IsNot Nothing Then
                    If rtnInsp.A16.Photos IsNot Nothing Then
                        rtnInsp.A16.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.A17 IsNot Nothing Then
                    If rtnInsp.A17.Photos IsNot Nothing Then
                        rtnInsp.A17.Photos = New List(Of Photo)       '写真なし
                    End If
                End If

                ' The B sections get the same treatment, whichever input type the loaded file
                ' belongs to.
                If rtnInsp.B01 IsNot Nothing Then
                    If rtnInsp.B01.Photos IsNot Nothing Then
                        rtnInsp.B01.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.B02 IsNot Nothing Then
                    If rtnInsp.B02.Photos IsNot Nothing Then
                        rtnInsp.B02.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.B03 IsNot Nothing Then
                    If rtnInsp.B03.Photos IsNot Nothing Then
                        rtnInsp.B03.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.B04 IsNot Nothing Then
                    If rtnInsp.B04.Photos IsNot Nothing Then
                        rtnInsp.B04.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.B05 IsNot Nothing Then
                    If rtnInsp.B05.Photos IsNot Nothing Then
                        rtnInsp.B05.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.B06 IsNot Nothing Then
                    If rtnInsp.B06.Photos IsNot Nothing Then
                        rtnInsp.B06.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.B07 IsNot Nothing Then
                    If rtnInsp.B07.Photos IsNot Nothing Then
                        rtnInsp.B07.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.B08 IsNot Nothing Then
                    If rtnInsp.B08.Photos IsNot Nothing Then
                        rtnInsp.B08.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.B09 IsNot Nothing Then
                    If rtnInsp.B09.Photos IsNot Nothing Then
                        rtnInsp.B09.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.B10 IsNot Nothing Then
                    If rtnInsp.B10.Photos IsNot Nothing Then
                        rtnInsp.B10.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.B11 IsNot Nothing Then
                    If rtnInsp.B11.Photos IsNot Nothing Then
                        rtnInsp.B11.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.B12 IsNot Nothing Then
                    If rtnInsp.B12.Photos IsNot Nothing Then
                        rtnInsp.B12.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.B13 IsNot Nothing Then
                    If rtnInsp.B13.Photos IsNot Nothing Then
                        rtnInsp.B13.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.B14 IsNot Nothing Then
                    If rtnInsp.B14.Photos IsNot Nothing Then
                        rtnInsp.B14.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.B15 IsNot Nothing Then
                    If rtnInsp.B15.Photos IsNot Nothing Then
                        rtnInsp.B15.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.B16 IsNot Nothing Then
                    If rtnInsp.B16.Photos IsNot Nothing Then
                        rtnInsp.B16.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.B17 IsNot Nothing Then
                    If rtnInsp.B17.Photos IsNot Nothing Then
                        rtnInsp.B17.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.B18 IsNot Nothing Then
                    If rtnInsp.B18.Photos IsNot Nothing Then
                        rtnInsp.B18.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.B19 IsNot Nothing Then
                    If rtnInsp.B19.Photos IsNot Nothing Then
                        rtnInsp.B19.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.B20 IsNot Nothing Then
                    If rtnInsp.B20.Photos IsNot Nothing Then
                        rtnInsp.B20.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.B21 IsNot Nothing Then
                    If rtnInsp.B21.Photos IsNot Nothing Then
                        rtnInsp.B21.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.B22 IsNot Nothing Then
                    If rtnInsp.B22.Photos IsNot Nothing Then
                        rtnInsp.B22.Photos = New List(Of Photo)       '写真なし
                    End If
                End If
                If rtnInsp.B23 IsNot Nothing Then
                    If rtnInsp.B23.Photos IsNot Nothing Then
                        rtnInsp.B23.Photos = New List(Of Photo)       '写真なし
                    End If
                End If


            End If
        End If

        ' 保存データ読込されていない場合はルートフォルダの[SAVE.xml]読込
        ' →保存データが存在しない場合
        If rtnInsp Is Nothing Then
            ' Reached when no subfolder file was chosen, including when the folder has no
            ' subfolders at all.
            rtnInsp = mSave.Load(SaveFolder & "\SAVE.xml")
        End If


        Return rtnInsp
    End Function

    ''' <summary>
    ''' Merges the photo lists saved in each subfolder's SAVE.xml into the matching sections of
    ''' Data, so photos stored across subfolders appear together. Subfolders whose path contains
    ''' UserAddPhotos are skipped, as in LoadSaveFile.
    ''' </summary>
    Sub SubPhotos_Load()

        '補足写真による写真データの紐付け

        ' [SAVE]フォルダ直下のｻﾌﾞﾌｫﾙﾀﾞ取得
        Dim tgtDir = (From str In IO.Directory.GetDirectories(SaveFolder, "*", IO.SearchOption.TopDirectoryOnly)
                      Where Not str.Contains("UserAddPhotos")).ToArray()

        ' With no subfolders there is nothing to merge, and Data keeps only its own photos.
        If tgtDir IsNot Nothing AndAlso tgtDir.Length > 0 Then

            For Each elem In tgtDir

                Dim subSaveFile = New clsSaveFile
                ' Each listed subfolder is expected to hold its own SAVE.xml. The loaded object is
                ' used only as a source of photo lists and is discarded after the merge.
                Dim subLoad = subSaveFile.Load(elem + "\SAVE.xml")

                ' パスからフォルダ名を取得
                Dim subDir = Path.GetFileName(elem)

                ' Only the sections of the current input type are merged, plus Info, which both
                ' types have. Sections of the other type in the subfolder file are ignored.
                Select Case InpType
                    Case clsConst.InputType.A
                        If subLoad.Info IsNot Nothing Then
                            If subLoad.Info.Photos IsNot Nothing Then
                                ' UnionPhotoList adds to the existing list in place and returns
                                ' that same list, so this assignment leaves the reference
                                ' unchanged.
                                Data.Info.Photos = UnionPhotoList(Data.Info.Photos, subLoad.Info.Photos, subDir)
                            End If
                        End If
                        If subLoad.A01 IsNot Nothing Then
                            If subLoad.A01.Photos IsNot Nothing Then
                                Data.A01.Photos = UnionPhotoList(Data.A01.Photos, subLoad.A01.Photos, subDir)
                            End If
                        End If
                        If subLoad.A02 IsNot Nothing Then
                            If subLoad.A02.Photos IsNot Nothing Then
                                Data.A02.Photos = UnionPhotoList(Data.A02.Photos, subLoad.A02.Photos, subDir)
                            End If
                        End If
                        If subLoad.A03 IsNot Nothing Then
                            If subLoad.A03.Photos IsNot Nothing Then
                                Data.A03.Photos = UnionPhotoList(Data.A03.Photos, subLoad.A03.Photos, subDir)
                            End If
                        End If
                        If subLoad.A04_1 IsNot Nothing Then
                            If subLoad.A04_1.Photos IsNot Nothing Then
                                Data.A04_1.Photos = UnionPhotoList(Data.A04_1.Photos, subLoad.A04_1.Photos, subDir)
                            End If
                        End If
                        If subLoad.A04_2 IsNot Nothing Then
                            If subLoad.A04_2.Photos IsNot Nothing Then
                                Data.A04_2.Photos = UnionPhotoList(Data.A04_2.Photos, subLoad.A04_2.Photos, subDir)
                            End If
                        End If
                        If subLoad.A05 IsNot Nothing Then
                            If subLoad.A05.Photos IsNot Nothing Then
                                Data.A05.Photos = UnionPhotoList(Data.A05.Photos, subLoad.A05.Photos, subDir)
                            End If
                        End If
                        If subLoad.A06 IsNot Nothing Then
                            If subLoad.A06.Photos IsNot Nothing Then
                                Data.A06.Photos = UnionPhotoList(Data.A06.Photos, subLoad.A06.Photos, subDir)
                            End If
                        End If
                        If subLoad.A07 IsNot Nothing Then
                            If subLoad.A07.Photos IsNot Nothing Then
                                Data.A07.Photos = UnionPhotoList(Data.A07.Photos, subLoad.A07.Photos, subDir)
                            End If
                        End If
                        If subLoad.A08 IsNot Nothing Then
                            If subLoad.A08.Photos IsNot Nothing Then
                                Data.A08.Photos = UnionPhotoList(Data.A08.Photos, subLoad.A08.Photos, subDir)
                            End If
                        End If
                        If subLoad.A09 IsNot Nothing Then
                            If subLoad.A09.Photos IsNot Nothing Then
                                Data.A09.Photos = UnionPhotoList(Data.A09.Photos, subLoad.A09.Photos, subDir)
                            End If
                        End If
                        If subLoad.A10 IsNot Nothing Then
                            If subLoad.A10.Photos IsNot Nothing Then
                                Data.A10.Photos = UnionPhotoList(Data.A10.Photos, subLoad.A10.Photos, subDir)
                            End If
                        End If
                        If subLoad.A11 IsNot Nothing Then
                            If subLoad.A11.Photos IsNot Nothing Then
                                Data.A11.Photos = UnionPhotoList(Data.A11.Photos, subLoad.A11.Photos, subDir)
                            End If
                        End If
                        If subLoad.A12 IsNot Nothing Then
                            If subLoad.A12.Photos IsNot Nothing Then
                                Data.A12.Photos = UnionPhotoList(Data.A12.Photos, subLoad.A12.Photos, subDir)
                            End If
                        End If
                        If subLoad.A13 IsNot Nothing Then
                            If subLoad.A13.Photos IsNot Nothing Then
                                Data.A13.Photos = UnionPhotoList(Data.A13.Photos, subLoad.A13.Photos, subDir)
                            End If
                        End If
                        If subLoad.A14 IsNot Nothing Then
                            If subLoad.A14.Photos IsNot Nothing Then
                                Data.A14.Photos = UnionPhotoList(Data.A14.Photos, subLoad.A14.Photos, subDir)
                            End If
                        End If
                        If subLoad.A15 IsNot Nothing Then
                            If subLoad.A15.Photos IsNot Nothing Then
                                Data.A15.Photos = UnionPhotoList(Data.A15.Photos, subLoad.A15.Photos, subDir)
                            End If
                        End If
                        If subLoad.A16 IsNot Nothing Then
                            If subLoad.A16.Photos IsNot Nothing Then
                                Data.A16.Photos = UnionPhotoList(Data.A16.Photos, subLoad.A16.Photos, subDir)
                            End If
                        End If
                        If subLoad.A17 IsNot Nothing Then
                            If subLoad.A17.Photos IsNot Nothing Then
                                Data.A17.Photos = UnionPhotoList(Data.A17.Photos, subLoad.A17.Photos, subDir)
                            End If
                        End If
                    ' Same merge for the B section set, one section at a time in section order.
                    Case clsConst.InputType.B
                        If subLoad.Info IsNot Nothing Then
                            If subLoad.Info.Photos IsNot Nothing Then
                                Data.Info.Photos = UnionPhotoList(Data.Info.Photos, subLoad.Info.Photos, subDir)
                            End If
                        End If
                        If subLoad.B01 IsNot Nothing Then
                            If subLoad.B01.Photos IsNot Nothing Then
                                Data.B01.Photos = UnionPhotoList(Data.B01.Photos, subLoad.B01.Photos, subDir)
                            End If
                        End If
                        If subLoad.B02 IsNot Nothing Then
                            If subLoad.B02.Photos IsNot Nothing Then
                                Data.B02.Photos = UnionPhotoList(Data.B02.Photos, subLoad.B02.Photos, subDir)
                            End If
                        End If
                        If subLoad.B03 IsNot Nothing Then
                            If subLoad.B03.Photos IsNot Nothing Then
                                Data.B03.Photos = UnionPhotoList(Data.B03.Photos, subLoad.B03.Photos, subDir)
                            End If
                        End If
                        If subLoad.B04 IsNot Nothing Then
                            If subLoad.B04.Photos IsNot Nothing Then
                                Data.B04.Photos = UnionPhotoList(Data.B04.Photos, subLoad.B04.Photos, subDir)
                            End If
                        End If
                        If subLoad.B05 IsNot Nothing Then
                            If subLoad.B05.Photos IsNot Nothing Then
                                Data.B05.Photos = UnionPhotoList(Data.B05.Photos, subLoad.B05.Photos, subDir)
                            End If
                        End If
                        If subLoad.B06 IsNot Nothing Then
                            If subLoad.B06.Photos IsNot Nothing Then
                                Data.B06.Photos = UnionPhotoList(Data.B06.Photos, subLoad.B06.Photos, subDir)
                            End If
                        End If
                        If subLoad.B07 IsNot Nothing Then
                            If subLoad.B07.Photos IsNot Nothing Then
                                Data.B07.Photos = UnionPhotoList(Data.B07.Photos, subLoad.B07.Photos, subDir)
                            End If
                        End If
                        If subLoad.B08 IsNot Nothing Then
                            If subLoad.B08.Photos IsNot Nothing Then
                                Data.B08.Photos = UnionPhotoList(Data.B08.Photos, subLoad.B08.Photos, subDir)
                            End If
                        End If
                        If subLoad.B09 IsNot Nothing Then
                            If subLoad.B09.Photos IsNot Nothing Then
                                Data.B09.Photos = UnionPhotoList(Data.B09.Photos, subLoad.B09.Photos, subDir)
                            End If
                        End If
                        If subLoad.B10 IsNot Nothing Then
                            If subLoad.B10.Photos IsNot Nothing Then
                                Data.B10.Photos = UnionPhotoList(Data.B10.Photos, subLoad.B10.Photos, subDir)
                            End If
                        End If
                        If subLoad.B11 IsNot Nothing Then
                            If subLoad.B11.Photos IsNot Nothing Then
                                Data.B11.Photos = UnionPhotoList(Data.B11.Photos, subLoad.B11.Photos, subDir)
                            End If
                        End If
                        If subLoad.B12 IsNot Nothing Then
                            If subLoad.B12.Photos IsNot Nothing Then
                                Data.B12.Photos = UnionPhotoList(Data.B12.Photos, subLoad.B12.Photos, subDir)
                            End If
                        End If
                        If subLoad.B13 IsNot Nothing Then
                            If subLoad.B13.Photos IsNot Nothing Then
                                Data.B13.Photos = UnionPhotoList(Data.B13.Photos, subLoad.B13.Photos, subDir)
                            End If
                        End If
                        If subLoad.B14 IsNot Nothing Then
                            If subLoad.B14.Photos IsNot Nothing Then
                                Data.B14.Photos = UnionPhotoList(Data.B14.Photos, subLoad.B14.Photos, subDir)
                            End If
                        End If
                        If subLoad.B15 IsNot Nothing Then
                            If subLoad.B15.Photos IsNot Nothing Then
                                Data.B15.Photos = UnionPhotoList(Data.B15.Photos, subLoad.B15.Photos, subDir)
                            End If
                        End If
                        If subLoad.B16 IsNot Nothing Then
                            If subLoad.B16.Photos IsNot Nothing Then
                                Data.B16.Photos = UnionPhotoList(Data.B16.Photos, subLoad.B16.Photos, subDir)
                            End If
                        End If
                        If subLoad.B17 IsNot Nothing Then
                            If subLoad.B17.Photos IsNot Nothing Then
                                Data.B17.Photos = UnionPhotoList(Data.B17.Photos, subLoad.B17.Photos, subDir)
                            End If
                        End If
                        If subLoad.B18 IsNot Nothing Then
                            If subLoad.B18.Photos IsNot Nothing Then
                                Data.B18.Photos = UnionPhotoList(Data.B18.Photos, subLoad.B18.Photos, subDir)
                            End If
                        End If
                        If subLoad.B19 IsNot Nothing Then
                            If subLoad.B19.Photos IsNot Nothing Then
                                Data.B19.Photos = UnionPhotoList(Data.B19.Photos, subLoad.B19.Photos, subDir)
                            End If
                        End If
                        If subLoad.B20 IsNot Nothing Then
                            If subLoad.B20.Photos IsNot Nothing Then
                                Data.B20.Photos = UnionPhotoList(Data.B20.Photos, subLoad.B20.Photos, subDir)
                            End If
                        End If
                        If subLoad.B21 IsNot Nothing Then
                            If subLoad.B21.Photos IsNot Nothing Then
                                Data.B21.Photos = UnionPhotoList(Data.B21.Photos, subLoad.B21.Photos, subDir)
                            End If
                        End If
                        If subLoad.B22 IsNot Nothing Then
                            If subLoad.B22.Photos IsNot Nothing Then
                                Data.B22.Photos = UnionPhotoList(Data.B22.Photos, subLoad.B22.Photos, subDir)
                            End If
                        End If
                        If subLoad.B23 IsNot Nothing Then
                            If subLoad.B23.Photos IsNot Nothing Then
                                Data.B23.Photos = UnionPhotoList(Data.B23.Photos, subLoad.B23.Photos, subDir)
                            End If
                        End If
                End Select
            Next
        End If
    End Sub

    ''' <summary>
    ''' Appends to pBase each photo of pAdd whose image file exists under SaveFolder and whose
    ''' prefixed name is not already in pBase, then returns pBase itself, not a copy. For example,
    ''' with pSubDir sub1 and a photo named a.jpg, the name becomes sub1\a.jpg. The file is looked
    ''' up at SaveFolder\sub1\a.jpg, and the photo is added unless pBase already holds an entry
    ''' named sub1\a.jpg.
    ''' </summary>
    Function UnionPhotoList(ByVal pBase As List(Of Photo), pAdd As List(Of Photo), pSubDir As String) As List(Of Photo)
        ' Assigning the function name makes the result the caller's own list, so every Add below
        ' changes that list directly.
        UnionPhotoList = pBase

        Dim isHit As Boolean
        For Each itmAdd In pAdd
            ' Reset for every photo; otherwise a hit on the previous photo would block this one.
            isHit = False

            ' 画像ファイル名を「(パス／)ファイル名」に変更
            itmAdd.FileName = IIf(pSubDir = String.Empty, "", pSubDir + "\") & itmAdd.FileName

            ' Photos whose image file is missing on disk are dropped rather than listed with a
            ' path that cannot be shown.
            If Not System.IO.File.Exists(Me.SaveFolder + "\" + itmAdd.FileName) Then
                Continue For
            End If

            '一致するﾌｧｲﾙ名がないか検索
            For Each itmBase In pBase
                ' Names are compared by exact, case-sensitive string equality, so the same file
                ' written with different letter case counts as a new entry.
                If itmAdd.FileName = itmBase.FileName Then
                    isHit = True
                    Exit For
                End If
            Next

            If isHit Then
                '存在する場合 追加しない
                Continue For
            Else
                '存在しない場合 追加
                UnionPhotoList.Add(itmAdd)
            End If
        Next
    End Function
#End Region

#Region "左側のデータグリッドを操作した時の呼び出しコード"
    ''' <summary>
    ''' 左側のデータグリッドが操作された時に選択した項目に合わせて、
    ''' 右側のユーザコントロールの表示・非表示処理
    ''' </summary>
    Private Sub DgvCheckList_CellClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DgvCheckList.CellClick

        '型調整
        Dim selCell = DirectCast(DgvCheckList.Rows(e.RowIndex).Cells(e.ColumnIndex), DataGridViewTextBoxCell)
        '選択された中項目を保持　※キーとなる
        CurrentBui = selCell.Value.ToString

        '表示制御
        For Each key In frmList.Keys
            ' Exactly one child is made visible: the one whose key equals the clicked row's text.
            ' Every other child is hidden in the Else branch.
            If CurrentBui = key Then
                frmList(key).Visible = True

                '不具合対応
                DirectCast(frmList(key), cldBase).pSel_Refresh()

                ' Resizes the scroll area to the newly shown child, since the section forms differ
                ' in size.
                Sub2Split.Panel1.AutoScrollMinSize = New Size(frmList(key).Width, frmList(key).Height)


                If CurrentBui = "基本情報" Then

                    'ユーザーコントロールからデータを収集
                    Dim SaveData As New Inspection
                    ' For basic info, every child writes into a fresh Inspection rather than into
                    ' Data. The summary then reflects the current screen contents without altering
                    ' Data.
                    For Each cld In frmList.Values
                        DirectCast(cld, cldBase).Save(SaveData)
                    Next

                    ' ViewPartsInfo exists on the type-specific basic-info child, so the cast
                    ' follows InpType. Other input types show no summary.
                    Select Case InpType
                        Case clsConst.InputType.A
                            DirectCast(frmList(CurrentBui), cldTypeA00).ViewPartsInfo(SaveData)
                        Case clsConst.InputType.B
                            DirectCast(frmList(CurrentBui), cldTypeB00).ViewPartsInfo(SaveData)
                    End Select

                End If
            Else
                frmList(key).Visible = False
            End If
        Next
        '''''''''''''''''''''''''''''
        '写真
        '''''''''''''''''''''''''''''
        Dim bFlag As Boolean = False
        ' A throwaway FrmPhotos is created only to read its Name. An already shown photo form is
        ' then found among Application.OpenForms by that name. The same lookup is repeated in the
        ' photo, splitter and save handlers below.
        Dim pForm As New FrmPhotos
        For Each openForm As System.Windows.Forms.Form In Application.OpenForms
            If openForm.Name = pForm.Name Then
                bFlag = True
                pForm = openForm
                Exit For
            End If
        Next

        ' Only an already open photo form follows the selection; clicking a row never opens one.
        ' Insp is reset to 0 here on every section change, whereas OpenPhotos leaves it as it is.
        If bFlag = True Then
            pForm.Type = InpType
            pForm.Bui = CurrentBui
            pForm.Insp = 0
            pForm.Data = Data
            pForm.Path = SaveFolder
            pForm.tgFrmList = frmList
            pForm.Display()
        End If
    End Sub

#End Region


#Region "印刷処理"

    ''' <summary>
    ''' Copies the current screen values into Data before printing, so the printout matches the
    ''' screen even when nothing has been saved. Data changes but m_LoadData does not, so the close
    ''' prompt still detects the edits.
    ''' </summary>
    Private Sub btnPrint_Click(sender As System.Object, e As System.EventArgs) Handles btnPrint.Click


        'ユーザーコントロールからデータを収集
        For Each cld In frmList.Values
            DirectCast(cld, cldBase).Save(Data)
        Next

        '実引数に、Dataを指定する文
        Dim frmPrint As New frmPrint(Data)
        frmPrint.StartPosition = FormStartPosition.CenterScreen
        ' Modal: this form waits until the print window is closed.
        frmPrint.ShowDialog()
        frmPrint.Dispose()


    End Sub
#End Region


#Region "保存処理"
    ''' <summary>
    ''' IsData validates the building name, and it also copies every child's values into Data, which
    ''' DataSave then writes. If validation fails, Data is still updated but nothing is written to
    ''' disk.
    ''' </summary>
    Private Sub btnSave_Click(sender As System.Object, e As System.EventArgs) Handles btnSave.Click

        'ユーザーコントロールからデータを収集
        If IsData() = False Then
            Return
        End If

        '保存処理
        DataSave()

    End Sub

    ''' <summary>
    ''' 読み取り専用解除
    ''' </summary>
    ''' <param name="dirInfo"></param>
    Public Shared Sub RemoveReadonlyAttribute(ByVal dirInfo As System.IO.DirectoryInfo)
        ' Clears read-only on this folder, then on each file in it, then recurses into each
        ' subfolder, so a later recursive Delete does not stop on read-only entries. For entries
        ' that were read-only, the whole attribute value is replaced by Normal, so flags such as
        ' Hidden are dropped as well.
        If (dirInfo.Attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then
            dirInfo.Attributes = IO.FileAttributes.Normal
        End If

        ' フォルダ内の全ファイル1つ1つについて処理する
        Dim fsinfos As IO.FileInfo() = dirInfo.GetFiles()
        For Each info As System.IO.FileInfo In fsinfos
            If (info.Attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then
                info.Attributes = IO.FileAttributes.Normal

            End If
        Next

        ' 再帰処理
        Dim dirinfos As IO.DirectoryInfo() = dirInfo.GetDirectories()
        For Each info As System.IO.DirectoryInfo In dirinfos
            ' Recursion depth follows the folder depth, and every nested file is visited once.
            RemoveReadonlyAttribute(info)

        Next
    End Sub
    ''' <summary>
    ''' 閉じるボタン押下時
    ''' </summary>
    Private Sub btnClose_Click(sender As System.Object, e As System.EventArgs) Handles btnClose.Click
        'データ更新チェック
        If GetDataAndIsUpdate() = True Then
            ' GetDataAndIsUpdate has already copied the screen into Data, so Yes saves exactly the
            ' values that were compared.
            Select Case MessageBox.Show("データが更新されています。" & vbCrLf & "保存しますか？", "保存確認", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Information)
                Case Windows.Forms.DialogResult.Yes
                    '保存処理
                    If IsData() = True Then
                        '保存処理
                        DataSave()
                        ' A declined overwrite or a failed write leaves the edits unsaved, so the
                        ' form stays open.
                        If m_LoadData <> GetXmlText(Data) Then Return
                    Else
                        ' A failed validation keeps the form open so the building name can be
                        ' corrected.
                        Return
                    End If
                ' No closes without writing anything; the edits held in Data go away with the
                ' form.
                Case Windows.Forms.DialogResult.No
                    'スルー
                Case Windows.Forms.DialogResult.Cancel
                    ' Cancel keeps the form open with its edits intact.
                    Return
            End Select
        End If
        ' Close raises Closed, whose handler removes the photo form and shows the main form again.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Toggles the embedded photo panel. OpenPhotos and ClosePhotos keep the button text in step
    ''' with the panel state.
    ''' </summary>
    Private Sub btnPhoto_Click(sender As System.Object, e As System.EventArgs) Handles btnPhoto.Click
        '写真フォームを閉じるか開くかの判定
        '表示済みの場合は閉じる
        '閉じていたら開く
        Dim bFlag As Boolean = False
        Dim pForm As New FrmPhotos
        For Each openForm As System.Windows.Forms.Form In Application.OpenForms
            If openForm.Name = pForm.Name Then
                bFlag = True
                pForm = openForm
                Exit For
            End If
        Next

        If bFlag = True Then
            ClosePhotos()

        Else
            OpenPhotos()
        End If

    End Sub

    ''' <summary>
    ''' If a photo form is already open, it is only rebound to the current section, data and folder.
    ''' Otherwise the fresh instance is embedded in the right half of Sub2Split.
    ''' </summary>
    Private Sub OpenPhotos()
        '写真フォームが閉じている場合
        Dim bFlag As Boolean = False
        Dim pForm As New FrmPhotos
        For Each openForm As System.Windows.Forms.Form In Application.OpenForms
            If openForm.Name = pForm.Name Then
                bFlag = True
                pForm = openForm
                Exit For
            End If
        Next

        If bFlag = True Then
            btnPhoto.Text = "写真：非表示"

            pForm.Type = InpType
            pForm.Bui = CurrentBui
            pForm.Data = Me.Data
            pForm.Path = SaveFolder
            pForm.tgFrmList = frmList
            pForm.Display()

        Else
            btnPhoto.Text = "写真：非表示"
            ' Becomes a borderless, non-top-level child, like the section forms, and stays hidden
            ' until its properties are set and it is placed in the panel.
            pForm.TopLevel = False
            pForm.FormBorderStyle = Windows.Forms.FormBorderStyle.None
            pForm.Visible = False
            pForm.Type = InpType
            pForm.Bui = CurrentBui
            pForm.Data = Me.Data
            pForm.Path = SaveFolder
            pForm.tgFrmList = frmList


            ' Maximized so it fills Panel2. Sub2Split_SplitterMoved relies on this state when it
            ' forces a re-layout.
            pForm.WindowState = FormWindowState.Maximized
            Sub2Split.Panel2.Controls.Add(pForm)
            ' Uncollapsing the panel gives the photo form its space. Both minimum panel sizes are
            ' 0, so the splitter can shrink either side completely.
            Sub2Split.Panel2Collapsed = False

            pForm.Show()
        End If
    End Sub
    ''' <summary>
    ''' Does nothing when no photo form is found, so frmInfo_Closed can call it whether or not
    ''' photos are shown.
    ''' </summary>
    Private Sub ClosePhotos()
        '写真フォームを閉じる
        '表示済みの場合は閉じる
        Dim bFlag As Boolean = False
        Dim pForm As New FrmPhotos
        For Each openForm As System.Windows.Forms.Form In Application.OpenForms
            If openForm.Name = pForm.Name Then
                bFlag = True
                pForm = openForm
                Exit For
            End If
        Next

        If bFlag = True Then
            btnPhoto.Text = "写真：表示"
            ' After Close and Dispose the form no longer appears in Application.OpenForms, so the
            ' next OpenPhotos builds a new instance.
            pForm.Close()
            pForm.Dispose()

            pForm = Nothing
            ' Collapsing returns all of Sub2Split to the section forms.
            Sub2Split.Panel2Collapsed = True

        End If
    End Sub


    ''' <summary>
    ''' DataGridView内でキーダウン操作を無効化
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub DgvCheckList_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles DgvCheckList.KeyDown
        ' Marking every key as handled keeps the grid from acting on key presses, so the shown
        ' section changes only through CellClick.
        e.Handled = True
    End Sub

    Private Sub frmInfo_Closed(sender As System.Object, e As System.EventArgs) Handles MyBase.Closed

        '写真フォームを閉じる
        ClosePhotos()

        ' Shows the main form that the constructor hid.
        MainForm.Show()
    End Sub
    ''' <summary>
    ''' 画面内の分割フレームの境界をの切り替え時に写真画像の再描画をかける
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Sub2Split_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles Sub2Split.SplitterMoved

        '写真フォームが表示済みかの判定
        '表示済みの場合は再描画
        Dim bFlag As Boolean = False
        Dim pForm As New FrmPhotos
        For Each openForm As System.Windows.Forms.Form In Application.OpenForms
            If openForm.Name = pForm.Name Then
                bFlag = True
                pForm = openForm
                Exit For
            End If
        Next

        If bFlag = True Then
            '再描画
            pForm.WindowState = FormWindowState.Minimized
            pForm.WindowState = FormWindowState.Maximized
        End If

    End Sub
    ''' <summary>
    ''' データ保存処理
    ''' </summary>
    Private Sub DataSave()

        '写真フォームを開くか閉じるかの判定
        '表示済みの場合のみ閉じる
        '***保存処理の中で保存先のフォルダ名を変更するので写真フォームを閉じてから保存処理を行う

        '写真フォームを保存処理の最後で開く

        Dim bFlag As Boolean = False
        ' bFlag records whether the photo form was open, so it can be reopened at the end. The
        ' form is closed first because the folder it shows may be moved or deleted below.
        Dim pForm As New FrmPhotos
        For Each openForm As System.Windows.Forms.Form In Application.OpenForms
            If openForm.Name = pForm.Name Then
                bFlag = True
                '写真フォームが開いている場合は閉じる
                ClosePhotos()

                Exit For
            End If
        Next

        '保存先パス決定
        '初登録時は[****\SAVE\建物名称]の設定
        'それ以外は固定

        Dim conf As New clsConfig()
        ' The target folder is the configured save folder, then SAVE, then the trimmed building
        ' name. For example, a name of " Block A " saves under SAVE\Block A.
        Dim SavePath = conf.Load.FolderInfo.SaveFolder & "\" & "SAVE" & "\" & Data.Info.TatemonoName.Trim

        ' A new survey gets a freshly created folder. An existing survey is moved when its
        ' building name changed; when the name is unchanged nothing moves, and SAVE.xml is
        ' overwritten in place.
        If SaveFolder = String.Empty Then
            '新規
            '同名がないか確認
            If System.IO.Directory.Exists(SavePath) Then
                ' No is the default button, so pressing Enter does not replace the existing
                ' folder.
                Select Case MessageBox.Show("同一の[建物名称]が既に存在します。" & vbCrLf & vbCrLf & _
                                "保存する場合は[はい]ボタンを押下してください。" & vbCrLf & _
                                "中止する場合は[いいえ]ボタンを押下してください。" & vbCrLf & _
                                "※[いいえ]ボタンを押下し[建物名称]を変更する事で、新規に保存できます。", _
                                "警告", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
                    'Yesの時は上書き処理
                    Case Windows.Forms.DialogResult.Yes
                        'すでにファイルが無い場合はエラーになる
                        Dim dirInfo As New DirectoryInfo(SavePath)
                        ' Read-only flags are cleared first so the recursive delete can remove
                        ' every file and subfolder of the existing folder.
                        RemoveReadonlyAttribute(dirInfo)
                        dirInfo.Delete(True)
                    Case Windows.Forms.DialogResult.No
                        Return
                End Select

            End If

            ' From here on SaveFolder is set, so later saves of this survey take the
            ' existing-survey branch.
            SaveFolder = SavePath

            ' Created empty; IsDataSave then writes SAVE.xml into it.
            MkDir(SaveFolder)

        Else
            '上書き
            ' A save path that finds the survey's own folder under another spelling (or in other
            ' letter case where names ignore case) is no other folder, and nothing moves.
            If SaveFolder <> SavePath AndAlso Not (System.IO.Directory.Exists(SavePath) AndAlso _
                String.Compare(IO.Path.GetFullPath(SaveFolder), IO.Path.GetFullPath(SavePath), True) = 0) Then

                ' The building name changed, and another folder already uses the new name.
                If System.IO.Directory.Exists(SavePath) Then
                    Select Case MessageBox.Show("同一の[建物名称]が既に存在します。" & vbCrLf & _
                                                                    "[建物名称]を変更する場合は、他の[建物名称]と重複しない名称を設定してください。" & vbCrLf & vbCrLf & _
                                                                     "上書き保存する場合は[はい]ボタンを押下してください。" & vbCrLf & _
                                                                     "中止する場合は[いいえ]ボタンを押下してください。" & vbCrLf & _
                                                                     "※[いいえ]ボタンを押下し[建物名称]を変更する事で保存できます。", _
                                                                     "警告", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
                        'Yesの時は上書き処理
                        '上書き保存する場合
                        '①保存先と同一名称の建物名称のフォルダを削除
                        '②保存先を削除したフォルダに変更
                        Case Windows.Forms.DialogResult.Yes
                            ' ①保存先と異なる保存先に同名のフォルダが存在している場合に削除
                            Dim dirInfo As New DirectoryInfo(SavePath)
                            ' The other folder is deleted with everything in it. The current
                            ' folder, with its photos and subfolders, is then moved into its
                            ' place.
                            RemoveReadonlyAttribute(dirInfo)
                            dirInfo.Delete(True)

                            '保存先をリネーム(変更)して保存フォルダ変数を更新
                            ' ②
                            System.IO.Directory.Move(SaveFolder, SavePath)
                            ' SaveFolder follows the move, so SAVE.xml is written to the new
                            ' location.
                            SaveFolder = SavePath
                        Case Windows.Forms.DialogResult.No
                            Return
                    End Select
                Else
                    ' ①保存先フォルダの読み取り専用を解除
                    Dim dirInfo As New DirectoryInfo(SaveFolder)
                    ' No other folder uses the new name: read-only flags on the current folder are
                    ' cleared, and then it is moved to the new name.
                    RemoveReadonlyAttribute(dirInfo)

                    ' ②保存先をリネーム(変更)して保存フォルダ変数を更新
                    System.IO.Directory.Move(SaveFolder, SavePath)
                    SaveFolder = SavePath
                End If
            End If

        End If

        'XML保存
        '破損チェック後にXMLの生成可能
        IsDataSave()

        '終了時に写真フォームを起動
        If bFlag = True Then
            ' Reopens the photo form bound to the possibly renamed SaveFolder and the saved Data.
            OpenPhotos()
        End If

        'リフレッシュ
        For Each key In frmList.Keys
            '型調整
            DirectCast(frmList(key), cldBase).pSel_Refresh()
        Next
    End Sub
#End Region

#Region "保存・クローズ用関連メソッド"

    ''' <summary>
    ''' 保存時のデータ破損チェック
    ''' </summary>
    Private Function IsData() As Boolean
        ' Copies every child's values into Data first, so the checks below and the save that
        ' follows see the screen contents.
        For Each cld In frmList.Values
            DirectCast(cld, cldBase).Save(Data)
        Next

        ' A name made only of spaces counts as empty, because the folder is named after the
        ' trimmed value.
        If Data.Info.TatemonoName.Trim() = String.Empty Then
            MsgBox("[建物名称]は必須です。", MsgBoxStyle.SystemModal)
            Return False
        End If

        ' Each character that is not allowed in a file name is tested, because the name becomes a
        ' folder name. For example, A/B fails on the slash. The message names the first offending
        ' character in the order returned by GetInvalidFileNameChars.
        Dim pInChars As Char() = System.IO.Path.GetInvalidFileNameChars()
        For Each pTarget As Char In pInChars
            If Data.Info.TatemonoName.Trim().IndexOf(pTarget) > -1 Then
                MsgBox("[建物名称]に使用できない文字[ " + pTarget.ToString() + " ]が含まれています。" & vbCrLf & vbCrLf & _
                       "[建物名称]を変更してください。", MsgBoxStyle.SystemModal)
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' XML保存処理
    ''' </summary>
    Private Sub IsDataSave()
        ' Writes Data to SAVE.xml directly inside SaveFolder, which DataSave has created or moved
        ' beforehand.
        Dim filePath As String = SaveFolder & "\" & "SAVE.xml"
        Dim caption As String = "データ保存"
        Dim msg = ""
        '
        Try
            Dim SaveFile As New clsSaveFile
            SaveFile.Save(filePath, Data)

            ' The baseline is refreshed only after a successful write, so after a failed save the
            ' data is still reported as changed.
            m_LoadData = GetXmlText(Data)

            msg = "保存しました。"
            MessageBox.Show(msg, caption, MessageBoxButtons.OK)
        Catch ex As Exception
            ' Any exception is reported together with the target path and is not rethrown, so
            ' DataSave goes on to reopen the photos and refresh the sections.
            msg = "保存に失敗しました。" & vbCrLf & "保存先: " & filePath
            MessageBox.Show(msg, caption, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' データ取得及びデータ更新チェック
    ''' </summary>
    Private Function GetDataAndIsUpdate() As Boolean
        ' Writes the screen into Data as a side effect, then compares its XML with the snapshot
        ' taken at load or at the last save. Any textual difference counts as a change.
        For Each cld In frmList.Values
            DirectCast(cld, cldBase).Save(Data)
        Next

        GetDataAndIsUpdate = False

        Dim dataStr = GetXmlText(Data)

        If m_LoadData = dataStr Then
        Else
            GetDataAndIsUpdate = True
        End If
    End Function

    ''' <summary>
    ''' XmlデータをText出力するメソッド
    ''' </summary>
    Private Function GetXmlText(ByVal pObj As Object) As String
        ' An empty prefix mapped to an empty namespace stops XmlSerializer from emitting the xsi
        ' and xsd declarations on the root element, so the text depends only on the data.
        Dim xmlns = New XmlSerializerNamespaces
        xmlns.Add("", "")
        ' The serializer is built for Inspection whatever pObj is declared as, so pObj must be an
        ' Inspection for Serialize to succeed.
        Dim serializer As New XmlSerializer(GetType(Inspection))

        Dim sw As New StringWriter
        serializer.Serialize(sw, pObj, xmlns)

        '書き込んだ文字列
        GetXmlText = sw.ToString()
        sw.Close()

        Return GetXmlText
    End Function
#End Region

#Region "文字判定処理"

    ''' <summary>
    ''' Returns whether switching the structure type to wooden may go ahead. If section 12's Result4
    ''' is already checked, it returns True at once. Otherwise the user is asked: OK clears section
    ''' 12 and leaves only Result4 checked before returning True, while Cancel returns False and
    ''' changes nothing. The key looked up exists only in the type B set, so the dictionary indexer
    ''' throws KeyNotFoundException for type A.
    ''' </summary>
    Public Function rdoConstructionType1_IsCheck() As Boolean
        Dim ctrl As cldTypeB12 = DirectCast(frmList("【１２】 コンクリート圧縮強度(構造)"), cldTypeB12)
        Dim mMessage As String

        If ctrl.Result4.Checked = True Then
            Return True
        Else
            mMessage = "構造種別を 『 木造 』 に変更すると、" & vbCrLf & "『 【１２】 コンクリート圧縮強度(構造) 』 の調査は " & vbCrLf _
                       & "『 対象部位なし 』 になる為、登録されているデータは削除されます。" & vbCrLf & "よろしいですか？"

            Dim pResult As DialogResult = MessageBox.Show(mMessage, "データ確認", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)

            If pResult = Windows.Forms.DialogResult.OK Then
                '木造に変更で良い場合は、いったん他の選択が入っているものを全て削除
                RefreshAllControl(ctrl.Controls)

                ' RefreshAllControl skipped every control whose name contains Result, so the four
                ' choices are set explicitly here, leaving Result4 as the only one checked.
                ctrl.Result1.Checked = False
                ctrl.Result2.Checked = False
                ctrl.Result3.Checked = False
                ctrl.Result4.Checked = True
            Else
                Return False
            End If
            Return True
        End If
    End Function


    ''' <summary>
    ''' Clears text boxes, radio buttons and check boxes under pCtrls, descending into Panels. Any
    ''' control whose name contains Result is left untouched, together with its children. Controls
    ''' inside containers that are not Panels, such as a GroupBox, are not reached.
    ''' </summary>
    Private Sub RefreshAllControl(pCtrls As Control.ControlCollection)
        For Each ctrl As Control In pCtrls
            If ctrl.Name.Contains("Result") Then
            ElseIf TypeOf ctrl Is Panel Then
                '１段下位のコントロールを処理する
                RefreshAllControl(ctrl.Controls)
            ElseIf TypeOf ctrl Is TextBox Then
                DirectCast(ctrl, TextBox).Text = String.Empty
            ElseIf TypeOf ctrl Is RadioButton Then
                DirectCast(ctrl, RadioButton).Checked = False
            ElseIf TypeOf ctrl Is CheckBox Then
                DirectCast(ctrl, CheckBox).Checked = False
            End If
        Next
    End Sub

#End Region

End Class
