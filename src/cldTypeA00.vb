' Maps the basic-information screen of an inspection to and from the Info object of an Inspection.
' Save reads every text box, date picker, drop-down and radio group into a new InspectionInfo,
' encoding each radio group as a number with 0 for none, and replaces pData.Info while keeping its
' photos. Read does the reverse, or fills engineer and office fields from the local configuration
' when no Info exists yet. For saved data, Read ends by calling ViewPartsInfo, which mirrors
' per-item results A01 to A14 into their radio buttons, rebuilds the document list text from A14
' and sets the overall judgment.
Partial Public Class cldTypeA00
    Inherits cldBase

    Public Sub New()
        ' Passes input type A and the string "基本情報" to cldBase; Save writes the same input type
        ' into the stored info.
        MyBase.New(clsConst.InputType.A, "基本情報")

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' AddEvent is called only after InitializeComponent has created the controls.
        AddEvent()
        ' InitializeComponent() 呼び出しの後で初期化を追加します。
    End Sub

#Region "メソッド -------------------------------------------"

    ''' <summary>
    ''' 入力情報を保存する。
    ''' </summary>
    ''' <param name="pData">保存先</param>
    Overrides Sub Save(pData As Inspection)
        ' A new object is built each time rather than editing pData.Info, so any InspectionInfo
        ' field not assigned below is dropped on save; only Photos is copied across further down.
        Dim _Data As New InspectionInfo

        ' Marks the stored info as input type A, matching the type passed to the base constructor.
        _Data.Construction = clsConst.InputType.A

        ' The date is stored as a culture-formatted long date string with no time part; Read turns
        ' it back into a DateTime with DateTime.TryParse, so both must run under a culture that
        ' can parse what was written.
        _Data.CreateDate = dtpCreateDate.Value.ToLongDateString()
        _Data.TyousaIrainushi = txtTyousaIrainushi.Text
        _Data.TyousaTachiaisya = txtTyousaTachiaisya.Text
        _Data.TatemonoName = txtTatemonoName.Text
        _Data.Location = txtLocation.Text
        ' Each radio group becomes an integer code: the number of the checked button, or 0 when
        ' none is checked. Read maps 0, or any unknown code, back to all buttons cleared, so the
        ' round trip keeps "nothing selected".
        Select Case True
            Case rdoLocationType1.Checked
                _Data.LocationType = 1
            Case rdoLocationType2.Checked
                _Data.LocationType = 2
            Case Else
                _Data.LocationType = 0
        End Select
        _Data.MansionName = txtMansionName.Text
        _Data.RoomNo = txtRoomNo.Text
        Select Case True
            Case rdoConstructionType1.Checked
                _Data.ConstructionType = 1
            Case rdoConstructionType2.Checked
                _Data.ConstructionType = 2
            Case rdoConstructionType3.Checked
                _Data.ConstructionType = 3
            Case Else
                _Data.ConstructionType = 0
        End Select
        _Data.GroundFloor = txtGroundFloor.Text
        _Data.BasementFloor = txtBasementFloor.Text
        _Data.FloorSpace = txtFloorSpace.Text
        _Data.InspectionDate = dtpInspectionDate.Value.ToLongDateString()
        ' The selected drop-down items are stored as they are; Read restores them by assigning
        ' SelectedItem, so the stored values must match items in the lists.
        _Data.HourFrom = ddlHourFrom.SelectedItem
        _Data.MinuteFrom = ddlMinuteFrom.SelectedItem
        _Data.HourTo = ddlHourTo.SelectedItem
        _Data.MinuteTo = ddlMinuteTo.SelectedItem
        _Data.Weather = ddlWeather.SelectedItem
        ' Building type has two levels: 1, or 2 refined by a second group. With rdoBuildingType2
        ' checked, a checked 3 or 4 replaces the 2, and 2 stays if neither is checked. If 3 or 4
        ' is checked without 2, Case Else applies and 0 is saved.
        Select Case True
            Case rdoBuildingType1.Checked
                _Data.BuildingType = 1
            Case rdoBuildingType2.Checked
                _Data.BuildingType = 2
                Select Case True
                    Case rdoBuildingType3.Checked
                        _Data.BuildingType = 3
                    Case rdoBuildingType4.Checked
                        _Data.BuildingType = 4
                End Select
            Case Else
                _Data.BuildingType = 0
        End Select
        _Data.EngineerName = txtEngineerName.Text
        _Data.LectureInstitution = txtLectureInstitution.Text
        _Data.CertificateNo = txtCertificateNo.Text
        Select Case True
            Case rdoEngineerType1.Checked
                _Data.EngineerType = 1
            Case rdoEngineerType2.Checked
                _Data.EngineerType = 2
            Case rdoEngineerType3.Checked
                _Data.EngineerType = 3
            Case Else
                _Data.EngineerType = 0
        End Select
        _Data.EngineerRegistName = txtEngineerRegistName.Text
        Select Case True
            Case rdoEngineerRegistType1.Checked
                _Data.EngineerRegistType = 1
            Case rdoEngineerRegistType2.Checked
                _Data.EngineerRegistType = 2
            Case Else
                _Data.EngineerRegistType = 0
        End Select
        _Data.EngineerRegistNo = txtEngineerRegistNo.Text
        _Data.OfficeName = txtOfficeName.Text
        _Data.OfficeRegistName = txtOfficeRegistName.Text
        _Data.OfficeRegistNo = txtOfficeRegistNo.Text
        ' The document result comes from the A14 buttons, which ViewPartsInfo sets from pData.A14
        ' whenever saved data is read.
        Select Case True
            Case A14_Result1.Checked
                _Data.DocumentResult = 1
            Case A14_Result2.Checked
                _Data.DocumentResult = 2
            Case A14_Result3.Checked
                _Data.DocumentResult = 3
            Case Else
                _Data.DocumentResult = 0
        End Select
        _Data.DocumentName = txtDocumentName.Text

        ' Photos are the only value carried over from the previous Info. With no previous Info,
        ' the new object keeps its own initial Photos value.
        If pData.Info IsNot Nothing Then
            _Data.Photos = pData.Info.Photos
        End If

        ' Replaces the whole Info on the shared Inspection object passed in by the caller.
        pData.Info = _Data
    End Sub

    ''' <summary>
    ''' 保存されている入力情報を読み込み
    ''' </summary>
    ''' <param name="pData">読み込み元</param>
    Overrides Sub Read(pData As Inspection)
        ' The drop-downs are reset to their first item before anything else. This means the
        ' default path, including the early exit on a bad configuration file, leaves them on item
        ' 0.
        ddlHourFrom.SelectedIndex = 0
        ddlMinuteFrom.SelectedIndex = 0
        ddlHourTo.SelectedIndex = 0
        ddlMinuteTo.SelectedIndex = 0
        ddlWeather.SelectedIndex = 0

        Dim create As DateTime
        Dim insp As DateTime

        ' With no saved Info, only configured defaults for the engineer and office fields are
        ' applied. The survey fields, dates and item results keep their current values, and
        ' ViewPartsInfo is not called.
        If pData Is Nothing OrElse pData.Info Is Nothing Then
            Dim _conf As clsConfig = New clsConfig
            Dim _set As Config

            'ローカルの情報ファイルを読み込んで
            Try
                ' If loading the configuration throws, the user is told the file is broken and the
                ' method returns without applying any defaults.
                _set = _conf.Load

            Catch ex As Exception
                MsgBox("環境設定ファイルが壊れています。" + vbCrLf + "初期設定情報を取得できません。", MsgBoxStyle.SystemModal)
                Exit Sub

            End Try

            ' Defaults are applied only when InitialUse is True; otherwise nothing beyond the
            ' drop-down reset changes.
            If _set.InitialInfo.InitialUse = True Then
                txtEngineerName.Text = _set.InitialInfo.EngineerName
                txtLectureInstitution.Text = _set.InitialInfo.LectureInstitution
                txtCertificateNo.Text = _set.InitialInfo.CertificateNo
                ' Codes other than 1 to 3 clear all three buttons, mirroring the 0 that Save
                ' writes when none is checked.
                Select Case _set.InitialInfo.EngineerType
                    Case 1
                        rdoEngineerType1.Checked = True
                    Case 2
                        rdoEngineerType2.Checked = True
                    Case 3
                        rdoEngineerType3.Checked = True
                    Case Else
                        rdoEngineerType1.Checked = False
                        rdoEngineerType2.Checked = False
                        rdoEngineerType3.Checked = False
                End Select
                txtEngineerRegistName.Text = _set.InitialInfo.EngineerRegistName
                Select Case _set.InitialInfo.EngineerRegistType
                    Case 1
                        rdoEngineerRegistType1.Checked = True
                    Case 2
                        rdoEngineerRegistType2.Checked = True
                    Case Else
                        rdoEngineerRegistType1.Checked = False
                        rdoEngineerRegistType2.Checked = False
                End Select
                txtEngineerRegistNo.Text = _set.InitialInfo.EngineerRegistNo
                txtOfficeName.Text = _set.InitialInfo.OfficeName
                txtOfficeRegistName.Text = _set.InitialInfo.OfficeRegistName
                txtOfficeRegistNo.Text = _set.InitialInfo.OfficeRegistNo
            End If
        Else
            ' An empty or unparseable stored date falls back to the current date and time, rather
            ' than leaving the picker on its previous value.
            If pData.Info.CreateDate = String.Empty Then
                dtpCreateDate.Value = DateTime.Now
            Else
                If DateTime.TryParse(pData.Info.CreateDate, create) = True Then
                    dtpCreateDate.Value = create
                Else
                    dtpCreateDate.Value = DateTime.Now
                End If
            End If
            txtTyousaIrainushi.Text = pData.Info.TyousaIrainushi
            txtTyousaTachiaisya.Text = pData.Info.TyousaTachiaisya
            txtTatemonoName.Text = pData.Info.TatemonoName
            txtLocation.Text = pData.Info.Location
            Select Case pData.Info.LocationType
                Case 1
                    rdoLocationType1.Checked = True
                Case 2
                    rdoLocationType2.Checked = True
                Case Else
                    rdoLocationType1.Checked = False
                    rdoLocationType2.Checked = False
            End Select
            txtMansionName.Text = pData.Info.MansionName
            txtRoomNo.Text = pData.Info.RoomNo
            Select Case pData.Info.ConstructionType
                Case 1
                    rdoConstructionType1.Checked = True
                Case 2
                    rdoConstructionType2.Checked = True
                Case 3
                    rdoConstructionType3.Checked = True
                Case Else
                    rdoConstructionType1.Checked = False
                    rdoConstructionType2.Checked = False
                    rdoConstructionType3.Checked = False
            End Select
            txtGroundFloor.Text = pData.Info.GroundFloor
            txtBasementFloor.Text = pData.Info.BasementFloor
            txtFloorSpace.Text = pData.Info.FloorSpace
            If pData.Info.InspectionDate = String.Empty Then
                dtpInspectionDate.Value = DateTime.Now
            Else
                ' Uses the same fallback as the creation date: an empty or unparseable string
                ' shows the current date and time.
                If DateTime.TryParse(pData.Info.InspectionDate, insp) = True Then
                    dtpInspectionDate.Value = insp
                Else
                    dtpInspectionDate.Value = DateTime.Now
                End If
            End If
            ' These assignments run after the reset to index 0, so the reset value remains only
            ' where the stored item does not select anything.
            ddlHourFrom.SelectedItem = pData.Info.HourFrom
            ddlMinuteFrom.SelectedItem = pData.Info.MinuteFrom
            ddlHourTo.SelectedItem = pData.Info.HourTo
            ddlMinuteTo.SelectedItem = pData.Info.MinuteTo
            ddlWeather.SelectedItem = pData.Info.Weather
            ' Restores the two-level building type: for 3 or 4, the parent rdoBuildingType2 is
            ' checked first, then the sub-option, so Save's nested check reads them back as 3 or
            ' 4. For example, BuildingType 4 checks rdoBuildingType2 and rdoBuildingType4.
            Select Case pData.Info.BuildingType
                Case 1
                    rdoBuildingType1.Checked = True
                Case 2
                    rdoBuildingType2.Checked = True
                    rdoBuildingType3.Checked = False
                    rdoBuildingType4.Checked = False
                Case 3
                    rdoBuildingType2.Checked = True
                    rdoBuildingType3.Checked = True
                Case 4
                    rdoBuildingType2.Checked = True
                    rdoBuildingType4.Checked = True
                Case Else
                    rdoBuildingType1.Checked = False
                    rdoBuildingType2.Checked = False
                    rdoBuildingType3.Checked = False
                    rdoBuildingType4.Checked = False
            End Select
            txtEngineerName.Text = pData.Info.EngineerName
            txtLectureInstitution.Text = pData.Info.LectureInstitution
            txtCertificateNo.Text = pData.Info.CertificateNo
            Select Case pData.Info.EngineerType
                Case 1
                    rdoEngineerType1.Checked = True
                Case 2
                    rdoEngineerType2.Checked = True
                Case 3
                    rdoEngineerType3.Checked = True
                Case Else
                    rdoEngineerType1.Checked = False
                    rdoEngineerType2.Checked = False
                    rdoEngineerType3.Checked = False
            End Select
            txtEngineerRegistName.Text = pData.Info.EngineerRegistName
            Select Case pData.Info.EngineerRegistType
                Case 1
                    rdoEngineerRegistType1.Checked = True
                Case 2
                    rdoEngineerRegistType2.Checked = True
                Case Else
                    rdoEngineerRegistType1.Checked = False
                    rdoEngineerRegistType2.Checked = False
            End Select
            txtEngineerRegistNo.Text = pData.Info.EngineerRegistNo
            txtOfficeName.Text = pData.Info.OfficeName
            txtOfficeRegistName.Text = pData.Info.OfficeRegistName
            txtOfficeRegistNo.Text = pData.Info.OfficeRegistNo
            ' These buttons and txtDocumentName below are then overwritten by ViewPartsInfo, which
            ' sets them from pData.A14, so the values derived from A14 are what the screen ends up
            ' showing.
            Select Case pData.Info.DocumentResult
                Case 1
                    A14_Result1.Checked = True
                Case 2
                    A14_Result2.Checked = True
                Case 3
                    A14_Result3.Checked = True
                Case Else
                    A14_Result1.Checked = False
                    A14_Result2.Checked = False
                    A14_Result3.Checked = False
            End Select
            txtDocumentName.Text = pData.Info.DocumentName

            ' Called last so the per-item results and the judgment reflect pData. It needs pData
            ' to be non-null, which this branch guarantees.
            ViewPartsInfo(pData)
        End If

    End Sub


    ''' <summary>
    ''' 保持している入力存情報を表示する
    ''' 診察項目、項目数差異を吸収するためカスタマイズ可
    ''' </summary>
    Public Sub ViewPartsInfo(pData As Inspection)
        ' Becomes True when any of items A01 to A13 has result 1; at the end it picks Judgment1
        ' over Judgment2.
        Dim _IsAB As Boolean = False '建設住宅性能評価書を取得したら
        Dim _Value As String = String.Empty

        ' Each item's three buttons are cleared first, so a missing item or a result outside 1 to
        ' 3 leaves all of them unchecked. Result 4 has an empty case and so also shows nothing
        ' checked.
        A01_Result1.Checked = False : A01_Result2.Checked = False : A01_Result3.Checked = False
        If pData.A01 IsNot Nothing Then
            Select Case pData.A01.Result
                Case 1
                    A01_Result1.Checked = True : _IsAB = True
                Case 2
                    A01_Result2.Checked = True
                Case 3
                    A01_Result3.Checked = True
                Case 4
            End Select
        End If

        A02_Result1.Checked = False : A02_Result2.Checked = False : A02_Result3.Checked = False
        If pData.A02 IsNot Nothing Then
            Select Case pData.A02.Result
                Case 1
                    A02_Result1.Checked = True : _IsAB = True
                Case 2
                    A02_Result2.Checked = True
                Case 3
                    A02_Result3.Checked = True
                Case 4
            End Select
        End If

        A03_Result1.Checked = False : A03_Result2.Checked = False : A03_Result3.Checked = False
        If pData.A03 IsNot Nothing Then
            Select Case pData.A03.Result
                Case 1
                    A03_Result1.Checked = True : _IsAB = True
                Case 2
                    A03_Result2.Checked = True
                Case 3
                    A03_Result3.Checked = True
                Case 4
            End Select
        End If

        A04_Result1.Checked = False : A04_Result2.Checked = False : A04_Result3.Checked = False
        ' Item 4's buttons are read from pData.A04_1, not from a property named A04.
        If pData.A04_1 IsNot Nothing Then
            Select Case pData.A04_1.Result
                Case 1
                    A04_Result1.Checked = True : _IsAB = True
                Case 2
                    A04_Result2.Checked = True
                Case 3
                    A04_Result3.Checked = True
                Case 4
            End Select
        End If

        A05_Result1.Checked = False : A05_Result2.Checked = False : A05_Result3.Checked = False
        If pData.A05 IsNot Nothing Then
            Select Case pData.A05.Result
                Case 1
                    A05_Result1.Checked = True : _IsAB = True
                Case 2
                    A05_Result2.Checked = True
                Case 3
                    A05_Result3.Checked = True
                Case 4
            End Select
        End If

        A06_Result1.Checked = False : A06_Result2.Checked = False : A06_Result3.Checked = False
        If pData.A06 IsNot Nothing Then
            Select Case pData.A06.Result
                Case 1
                    A06_Result1.Checked = True : _IsAB = True
                Case 2
                    A06_Result2.Checked = True
                Case 3
                    A06_Result3.Checked = True
                Case 4
            End Select
        End If

        A07_Result1.Checked = False : A07_Result2.Checked = False : A07_Result3.Checked = False
        If pData.A07 IsNot Nothing Then
            Select Case pData.A07.Result
                Case 1
                    A07_Result1.Checked = True : _IsAB = True
                Case 2
                    A07_Result2.Checked = True
                Case 3
                    A07_Result3.Checked = True
                Case 4
            End Select
        End If

        A08_Result1.Checked = False : A08_Result2.Checked = False : A08_Result3.Checked = False
        If pData.A08 IsNot Nothing Then
            Select Case pData.A08.Result
                Case 1
                    A08_Result1.Checked = True : _IsAB = True
                Case 2
                    A08_Result2.Checked = True
                Case 3
                    A08_Result3.Checked = True
                Case 4
            End Select
        End If

        A09_Result1.Checked = False : A09_Result2.Checked = False : A09_Result3.Checked = False
        If pData.A09 IsNot Nothing Then
            Select Case pData.A09.Result
                Case 1
                    A09_Result1.Checked = True : _IsAB = True
                Case 2
                    A09_Result2.Checked = True
                Case 3
                    A09_Result3.Checked = True
                Case 4
            End Select
        End If

        A10_Result1.Checked = False : A10_Result2.Checked = False : A10_Result3.Checked = False
        If pData.A10 IsNot Nothing Then
            Select Case pData.A10.Result
                Case 1
                    A10_Result1.Checked = True : _IsAB = True
                Case 2
                    A10_Result2.Checked = True
                Case 3
                    A10_Result3.Checked = True
                Case 4
            End Select
        End If

        A11_Result1.Checked = False : A11_Result2.Checked = False : A11_Result3.Checked = False
        If pData.A11 IsNot Nothing Then
            Select Case pData.A11.Result
                Case 1
                    A11_Result1.Checked = True : _IsAB = True
                Case 2
                    A11_Result2.Checked = True
                Case 3
                    A11_Result3.Checked = True
                Case 4
            End Select
        End If

        A12_Result1.Checked = False : A12_Result2.Checked = False : A12_Result3.Checked = False
        If pData.A12 IsNot Nothing Then
            Select Case pData.A12.Result
                Case 1
                    A12_Result1.Checked = True : _IsAB = True
                Case 2
                    A12_Result2.Checked = True
                Case 3
                    A12_Result3.Checked = True
                Case 4
            End Select
        End If

        A13_Result1.Checked = False : A13_Result2.Checked = False : A13_Result3.Checked = False
        If pData.A13 IsNot Nothing Then
            Select Case pData.A13.Result
                Case 1
                    A13_Result1.Checked = True : _IsAB = True
                Case 2
                    A13_Result2.Checked = True
                Case 3
                    A13_Result3.Checked = True
                Case 4
            End Select
        End If

        ' A14 fills its buttons but never sets _IsAB, so the document item has no effect on the
        ' overall judgment.
        A14_Result1.Checked = False : A14_Result2.Checked = False : A14_Result3.Checked = False
        If pData.A14 IsNot Nothing Then
            Select Case pData.A14.Result
                Case 1
                    A14_Result1.Checked = True
                Case 2
                    A14_Result2.Checked = True
                Case 3
                    A14_Result3.Checked = True
            End Select
        End If
        ' Builds the document list from A14's check flags. Check1 selects which set of flags
        ' applies (1 or 2), and each set flag appends its name, preceded by " / " unless the text
        ' is still empty. For example, Check1 = 1 with Check2_a and Check2_i set gives "確認済証 /
        ' 検査済証". Any other Check1 value, or a missing A14, gives an empty string.
        _Value = String.Empty
        If pData.A14 IsNot Nothing Then
            Select Case pData.A14.Check1
                Case 1
                    _Value &= IIf(pData.A14.Check2_a = True, IIf(_Value = String.Empty, "", " / ") & "確認済証", "")
                    _Value &= IIf(pData.A14.Check2_i = True, IIf(_Value = String.Empty, "", " / ") & "検査済証", "")
                    _Value &= IIf(pData.A14.Check2_u = True, IIf(_Value = String.Empty, "", " / ") & "確認台帳記載事項照明", "")
                    _Value &= IIf(pData.A14.Check2_e = True, IIf(_Value = String.Empty, "", " / ") & "新築時の建設住宅性能評価書", "")
                    _Value &= IIf(pData.A14.Check2_o = True, IIf(_Value = String.Empty, "", " / ") & "（新築）住宅瑕疵担保責任保険の付保証明書", "")
                Case 2
                    _Value &= IIf(pData.A14.Check5_a = True, IIf(_Value = String.Empty, "", " / ") & "既存住宅に係る建設住宅性能評価書（耐震等級1以上のもの）", "")
                    _Value &= IIf(pData.A14.Check5_i = True, IIf(_Value = String.Empty, "", " / ") & "既存住宅売買瑕疵保険の付保証明書", "")
                    _Value &= IIf(pData.A14.Check5_u = True, IIf(_Value = String.Empty, "", " / ") & "耐震基準適合証明書", "")
                    _Value &= IIf(pData.A14.Check5_e = True, IIf(_Value = String.Empty, "", " / ") & "住宅耐震改修証明書", "")
                    _Value &= IIf(pData.A14.Check5_o = True, IIf(_Value = String.Empty, "", " / ") & "耐震診断の結果報告書", "")
                    _Value &= IIf(pData.A14.Check5_ka = True, IIf(_Value = String.Empty, "", " / ") & "固定資産税減額証明書", "")
                    _Value &= IIf(pData.A14.Check5_ki = True, IIf(_Value = String.Empty, "", " / ") & "構造計算書", "")
                    _Value &= IIf(pData.A14.Check5_ke = True, IIf(_Value = String.Empty, "", " / ") & "構造確認書", "")
            End Select
        End If
        ' This replaces the document name that Read has just restored from Info.
        txtDocumentName.Text = _Value

        ' For example, A01 with result 2 and A05 with result 1 sets _IsAB, so Judgment1 is
        ' checked. If no item from A01 to A13 has result 1, including when all are missing,
        ' Judgment2 is checked. Both buttons are set explicitly, so the pair does not depend on
        ' radio grouping.
        If _IsAB Then
            Judgment1.Checked = True : Judgment2.Checked = False
        Else
            Judgment1.Checked = False : Judgment2.Checked = True
        End If
    End Sub

#End Region

End Class
