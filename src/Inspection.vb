' 調査データ一式（SAVE.xml の内容）。clsSaveFile が XmlSerializer でそのまま読み書きします。
' Info は基本情報を保存するまで Nothing のままで、cldTypeA00/B00.Read はこれを見て初期設定を使います。
' 各部位は最初から用意してあり、写真一覧 Photos も空の一覧で始まります。

''' <summary>
''' 調査データ
''' </summary>
Public Class Inspection

    ''' <summary>基本情報</summary>
    Public Property Info As InspectionInfo

    ''' <summary>
    ''' Each property name is what cldBase.Part and FrmPhotos look up by reflection and CallByName
    ''' (class cldTypeA04_1 maps to A04_1), so renaming one breaks saving and photo lookup for that
    ''' section. Every section starts as an empty instance rather than Nothing.
    ''' </summary>
    Public Property A01 As New InspectionPart
    Public Property A02 As New InspectionPart
    Public Property A03 As New InspectionPart
    Public Property A04_1 As New InspectionPart
    Public Property A04_2 As New InspectionPart
    Public Property A05 As New InspectionPart
    Public Property A06 As New InspectionPart
    Public Property A07 As New InspectionPart
    Public Property A08 As New InspectionPart
    Public Property A09 As New InspectionPart
    Public Property A10 As New InspectionPart
    Public Property A11 As New InspectionPart
    Public Property A12 As New InspectionPart
    Public Property A13 As New InspectionPart
    ''' <summary>
    ''' Declared as InspectionDocument, so cldBase.Save creates that type and stores the document
    ''' check boxes along with Result.
    ''' </summary>
    Public Property A14 As New InspectionDocument
    Public Property A15 As New InspectionPart
    Public Property A16 As New InspectionPart
    Public Property A17 As New InspectionPart
    Public Property B01 As New InspectionPart
    Public Property B02 As New InspectionPart
    Public Property B03 As New InspectionPart
    Public Property B04 As New InspectionPart
    Public Property B05 As New InspectionPart
    Public Property B06 As New InspectionPart
    Public Property B07 As New InspectionPart
    Public Property B08 As New InspectionPart
    Public Property B09 As New InspectionPart
    ''' <summary>
    ''' Declared as InspectionDecay, so the Check2/Check3 radio rows of cldTypeB10 have fields to
    ''' map onto.
    ''' </summary>
    Public Property B10 As New InspectionDecay
    Public Property B11 As New InspectionPart
    Public Property B12 As New InspectionPart
    Public Property B13 As New InspectionPart
    Public Property B14 As New InspectionPart
    Public Property B15 As New InspectionPart
    Public Property B16 As New InspectionPart
    Public Property B17 As New InspectionPart
    Public Property B18 As New InspectionPart
    Public Property B19 As New InspectionPart
    ''' <summary>
    ''' Read by cldTypeB00.ViewPartsInfo to list the checked documents, and left out of its overall
    ''' judgment.
    ''' </summary>
    Public Property B20 As New InspectionDocument
    Public Property B21 As New InspectionPart
    Public Property B22 As New InspectionPart
    Public Property B23 As New InspectionPart

End Class

''' <summary>
''' 基本情報（cldTypeA00/B00 が保存・読込する項目）
''' </summary>
Public Class InspectionInfo
    ''' <summary>
    ''' Set to the survey type by cldTypeB00.Save and by FrmPhotos when it creates Info to hold
    ''' photos.
    ''' </summary>
    Public Property Construction As clsConst.InputType
    Public Property CreateDate As String = String.Empty
    Public Property TyousaIrainushi As String = String.Empty
    Public Property TyousaTachiaisya As String = String.Empty
    Public Property TatemonoName As String = String.Empty
    Public Property Location As String = String.Empty
    ''' <summary>
    ''' 1 or 2 from rdoLocationType1/2; 0 when neither is chosen.
    ''' </summary>
    Public Property LocationType As Integer
    Public Property MansionName As String = String.Empty
    Public Property RoomNo As String = String.Empty
    Public Property ConstructionType As Integer
    Public Property GroundFloor As String = String.Empty
    Public Property BasementFloor As String = String.Empty
    Public Property FloorSpace As String = String.Empty
    Public Property InspectionDate As String = String.Empty
    ''' <summary>
    ''' These five have no default because they hold ComboBox.SelectedItem, which is Nothing when no
    ''' item is selected.
    ''' </summary>
    Public Property HourFrom As String
    Public Property MinuteFrom As String
    Public Property HourTo As String
    Public Property MinuteTo As String
    Public Property Weather As String
    ''' <summary>
    ''' 1 for the first building type, 2 for the second with no subtype, and 3 or 4 when subtype
    ''' rdoBuildingType3 or 4 is chosen under it; 0 when nothing is chosen.
    ''' </summary>
    Public Property BuildingType As Integer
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
    ''' <summary>
    ''' Choice of the B20_Result radio buttons on the basic-info form (0 to 3).
    ''' </summary>
    Public Property DocumentResult As Integer
    Public Property DocumentName As String = String.Empty
    ''' <summary>
    ''' Photos of the basic-info screen; cldTypeB00.Save moves this list into each new
    ''' InspectionInfo it builds.
    ''' </summary>
    Public Property Photos As New List(Of Photo)
End Class

''' <summary>
''' 部位ごとの調査結果
''' Result　:　0 未選択 / 1 該当あり / 2 該当なし / 3 調査できなかった / 4 対象部位なし
''' </summary>
Public Class InspectionPart
    ''' <summary>
    ''' Written by cldBase.Save from the checked ResultN radio button; stays 0 when none is checked.
    ''' </summary>
    Public Property Result As Integer
    Public Property Remarks As String = String.Empty
    ''' <summary>
    ''' Carried across saves by reference, since Save replaces the whole section object.
    ''' </summary>
    Public Property Photos As New List(Of Photo)
End Class

''' <summary>
''' 蟻害・腐朽等：蟻害(Check2) と 腐朽・腐食(Check3) の結果を別に持つ（1..3 は Result と同じ意味）
''' </summary>
Public Class InspectionDecay
    Inherits InspectionPart
    ''' <summary>
    ''' Filled from the Check2_1..3 and Check3_1..3 radio rows of cldTypeB10; 0 when no button in
    ''' the row is checked.
    ''' </summary>
    Public Property Check2 As Integer
    Public Property Check3 As Integer
End Class

''' <summary>
''' 耐震性に関する書類の確認
''' Check1　:　1 新耐震基準の書類(Check2_*) / 2 耐震性を確かめる書類(Check5_*)
''' </summary>
Public Class InspectionDocument
    Inherits InspectionPart
    ''' <summary>
    ''' Filled from the Check1_1/Check1_2 radio row; cldTypeB00 lists Check2_* when it is 1,
    ''' Check5_* when it is 2, and nothing otherwise.
    ''' </summary>
    Public Property Check1 As Integer
    ''' <summary>
    ''' Each flag is the state of the check box with the same name created by
    ''' cldBase.AddDocumentChecks.
    ''' </summary>
    Public Property Check2_a As Boolean
    Public Property Check2_i As Boolean
    Public Property Check2_u As Boolean
    Public Property Check2_e As Boolean
    Public Property Check2_o As Boolean
    Public Property Check5_a As Boolean
    Public Property Check5_i As Boolean
    Public Property Check5_u As Boolean
    Public Property Check5_e As Boolean
    Public Property Check5_o As Boolean
    Public Property Check5_ka As Boolean
    Public Property Check5_ki As Boolean
    Public Property Check5_ke As Boolean
End Class

''' <summary>
''' 写真（FileName は調査フォルダからの相対パス）
''' </summary>
Public Class Photo
    ''' <summary>
    ''' For example "UserAddPhotos\a.jpg"; FrmPhotos joins it to the survey folder with "\".
    ''' </summary>
    Public Property FileName As String = String.Empty
End Class
