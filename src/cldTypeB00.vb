' 様式B の基本情報。cldTypeA00 と同じ項目を InspectionInfo と読み書きし、ViewPartsInfo で B01～B20 の
' 調査結果と B20 の書類を一覧にします。構造種別を 木造 にする時は frmInfo.rdoConstructionType1_IsCheck で
' 【１２】を 対象部位なし にしてよいか確かめ、やめた時は元の選択に戻します。
Partial Public Class cldTypeB00
    Inherits cldBase

    ''' <summary>直前に選ばれていた構造種別</summary>
    Private m_Construction As RadioButton

    Public Sub New()
        ' The base constructor returns before adding rows, because Part is "B00".
        MyBase.New(clsConst.InputType.B, "基本情報")

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' Called after InitializeComponent, since it searches for rdoBuildingType2/3 by name and
        ' returns without wiring anything if they do not exist yet.
        AddEvent()
    End Sub

#Region "メソッド -------------------------------------------"

    ''' <summary>
    ''' 入力情報を保存する。
    ''' </summary>
    Overrides Sub Save(pData As Inspection)
        ' A new InspectionInfo is built on each save. Dates are written as long date strings,
        ' which Read parses back with DateTime.TryParse, and combo values are the selected items,
        ' Nothing when none is selected.
        Dim _Data As New InspectionInfo With {.Construction = clsConst.InputType.B,
            .CreateDate = dtpCreateDate.Value.ToLongDateString(), .InspectionDate = dtpInspectionDate.Value.ToLongDateString(),
            .TyousaIrainushi = txtTyousaIrainushi.Text, .TyousaTachiaisya = txtTyousaTachiaisya.Text,
            .TatemonoName = txtTatemonoName.Text, .Location = txtLocation.Text, .MansionName = txtMansionName.Text, .RoomNo = txtRoomNo.Text,
            .GroundFloor = txtGroundFloor.Text, .BasementFloor = txtBasementFloor.Text, .FloorSpace = txtFloorSpace.Text,
            .HourFrom = ddlHourFrom.SelectedItem, .MinuteFrom = ddlMinuteFrom.SelectedItem, .HourTo = ddlHourTo.SelectedItem,
            .MinuteTo = ddlMinuteTo.SelectedItem, .Weather = ddlWeather.SelectedItem,
            .EngineerName = txtEngineerName.Text, .LectureInstitution = txtLectureInstitution.Text, .CertificateNo = txtCertificateNo.Text,
            .EngineerRegistName = txtEngineerRegistName.Text, .EngineerRegistNo = txtEngineerRegistNo.Text,
            .OfficeName = txtOfficeName.Text, .OfficeRegistName = txtOfficeRegistName.Text, .OfficeRegistNo = txtOfficeRegistNo.Text,
            .DocumentName = txtDocumentName.Text,
            .LocationType = Choice(rdoLocationType1, rdoLocationType2),
            .ConstructionType = Choice(rdoConstructionType1, rdoConstructionType2, rdoConstructionType3),
            .EngineerType = Choice(rdoEngineerType1, rdoEngineerType2, rdoEngineerType3),
            .EngineerRegistType = Choice(rdoEngineerRegistType1, rdoEngineerRegistType2),
            .DocumentResult = Choice(B20_Result1, B20_Result2, B20_Result3)}
        ' 建物の種類は 2 を選んだ時だけ下位の選択(3,4)で置き換える
        _Data.BuildingType = Choice(rdoBuildingType1, rdoBuildingType2)
        ' e.g. type 2 with subtype rdoBuildingType4 gives 2 + 2 = 4; type 1 stays 1 whatever the
        ' subtype buttons show.
        If _Data.BuildingType = 2 AndAlso Choice(rdoBuildingType3, rdoBuildingType4) > 0 Then
            _Data.BuildingType = 2 + Choice(rdoBuildingType3, rdoBuildingType4)
        End If

        If pData.Info IsNot Nothing Then
            ' FrmPhotos adds photos straight into Info.Photos, so the list is moved over, not
            ' rebuilt.
            _Data.Photos = pData.Info.Photos
        End If
        pData.Info = _Data
    End Sub

    ''' <summary>
    ''' 保存されている入力情報を読み込み（無い時は環境設定の初期値）
    ''' </summary>
    Overrides Sub Read(pData As Inspection)
        ' Combos start on their first item; a saved value loaded below replaces this.
        ddlHourFrom.SelectedIndex = 0
        ddlMinuteFrom.SelectedIndex = 0
        ddlHourTo.SelectedIndex = 0
        ddlMinuteTo.SelectedIndex = 0
        ddlWeather.SelectedIndex = 0

        Dim info As InspectionInfo
        ' With no saved basic info, only the engineer and office fields are prefilled from the
        ' configuration, and the result list and judgment are left as they are.
        If pData Is Nothing OrElse pData.Info Is Nothing Then
            Dim _set As Config
            Try
                _set = New clsConfig().Load
            Catch ex As Exception
                MsgBox("環境設定ファイルが壊れています。" + vbCrLf + "初期設定情報を取得できません。", MsgBoxStyle.SystemModal)
                Exit Sub
            End Try
            ' With initial values turned off, only the combo reset above takes effect.
            If _set.InitialInfo.InitialUse = False Then Exit Sub
            info = New InspectionInfo With {.EngineerName = _set.InitialInfo.EngineerName, .LectureInstitution = _set.InitialInfo.LectureInstitution,
                .CertificateNo = _set.InitialInfo.CertificateNo, .EngineerType = _set.InitialInfo.EngineerType,
                .EngineerRegistName = _set.InitialInfo.EngineerRegistName, .EngineerRegistType = _set.InitialInfo.EngineerRegistType,
                .EngineerRegistNo = _set.InitialInfo.EngineerRegistNo, .OfficeName = _set.InitialInfo.OfficeName,
                .OfficeRegistName = _set.InitialInfo.OfficeRegistName, .OfficeRegistNo = _set.InitialInfo.OfficeRegistNo}
            txtEngineerName.Text = info.EngineerName
            txtLectureInstitution.Text = info.LectureInstitution
            txtCertificateNo.Text = info.CertificateNo
            SetChoice(info.EngineerType, rdoEngineerType1, rdoEngineerType2, rdoEngineerType3)
            txtEngineerRegistName.Text = info.EngineerRegistName
            SetChoice(info.EngineerRegistType, rdoEngineerRegistType1, rdoEngineerRegistType2)
            txtEngineerRegistNo.Text = info.EngineerRegistNo
            txtOfficeName.Text = info.OfficeName
            txtOfficeRegistName.Text = info.OfficeRegistName
            txtOfficeRegistNo.Text = info.OfficeRegistNo
            Exit Sub
        End If

        info = pData.Info
        Dim create, insp As DateTime
        ' Unparsable or empty dates fall back to the current time.
        dtpCreateDate.Value = If(DateTime.TryParse(info.CreateDate, create), create, DateTime.Now)
        dtpInspectionDate.Value = If(DateTime.TryParse(info.InspectionDate, insp), insp, DateTime.Now)
        txtTyousaIrainushi.Text = info.TyousaIrainushi
        txtTyousaTachiaisya.Text = info.TyousaTachiaisya
        txtTatemonoName.Text = info.TatemonoName
        txtLocation.Text = info.Location
        SetChoice(info.LocationType, rdoLocationType1, rdoLocationType2)
        txtMansionName.Text = info.MansionName
        txtRoomNo.Text = info.RoomNo
        SetChoice(info.ConstructionType, rdoConstructionType1, rdoConstructionType2, rdoConstructionType3)
        txtGroundFloor.Text = info.GroundFloor
        txtBasementFloor.Text = info.BasementFloor
        txtFloorSpace.Text = info.FloorSpace
        ddlHourFrom.SelectedItem = info.HourFrom
        ddlMinuteFrom.SelectedItem = info.MinuteFrom
        ddlHourTo.SelectedItem = info.HourTo
        ddlMinuteTo.SelectedItem = info.MinuteTo
        ddlWeather.SelectedItem = info.Weather
        ' e.g. BuildingType 3 selects button 2 (Min(3, 2)) and subtype button 1 (3 - 2); for 1 or
        ' 2 the subtract gives -1 or 0, which clears both subtype buttons.
        SetChoice(Math.Min(info.BuildingType, 2), rdoBuildingType1, rdoBuildingType2)
        SetChoice(info.BuildingType - 2, rdoBuildingType3, rdoBuildingType4)
        txtEngineerName.Text = info.EngineerName
        txtLectureInstitution.Text = info.LectureInstitution
        txtCertificateNo.Text = info.CertificateNo
        SetChoice(info.EngineerType, rdoEngineerType1, rdoEngineerType2, rdoEngineerType3)
        txtEngineerRegistName.Text = info.EngineerRegistName
        SetChoice(info.EngineerRegistType, rdoEngineerRegistType1, rdoEngineerRegistType2)
        txtEngineerRegistNo.Text = info.EngineerRegistNo
        txtOfficeName.Text = info.OfficeName
        txtOfficeRegistName.Text = info.OfficeRegistName
        txtOfficeRegistNo.Text = info.OfficeRegistNo
        txtDocumentName.Text = info.DocumentName

        ViewPartsInfo(pData)
    End Sub

    ''' <summary>
    ''' 保持している入力情報（B01～B20 の調査結果、B10 の蟻害・腐朽等、B20 の書類）を表示する
    ''' </summary>
    Public Sub ViewPartsInfo(pData As Inspection)
        ' Set when any section B01..B19 has Result 1 or B10 has a check value of 1; picks
        ' Judgment1 or Judgment2 at the end.
        Dim _IsAB As Boolean = False
        For i = 1 To 20
            ' Late-bound read of pData.B01 … B20; a missing section counts as Result 0, which
            ' clears its row.
            Dim part = CallByName(pData, "B" & i.ToString("00"), CallType.Get)
            Dim result As Integer = If(part Is Nothing, 0, part.Result)
            SetChoice(result, Radio(i, "_Result1"), Radio(i, "_Result2"), Radio(i, "_Result3"))
            ' 書類の確認(B20)は総合判定に含めない
            If result = 1 AndAlso i < 20 Then _IsAB = True
        Next
        ' A missing B10 is read as a fresh instance, whose 0 values uncheck both rows.
        Dim b10 = If(pData.B10, New InspectionDecay)
        SetChoice(b10.Check2, B10_Check2_1, B10_Check2_2, B10_Check2_3)
        SetChoice(b10.Check3, B10_Check3_1, B10_Check3_2, B10_Check3_3)
        If b10.Check2 = 1 OrElse b10.Check3 = 1 Then _IsAB = True

        ' 書類の一覧（Check1 が 1 なら Check2_*、2 なら Check5_*）
        Dim names As New List(Of String)
        If pData.B20 IsNot Nothing Then
            ' The prefix "-" matches no entry, so with Check1 at 0 the document list stays empty.
            Dim prefix = If(pData.B20.Check1 = 1, "Check2_", If(pData.B20.Check1 = 2, "Check5_", "-"))
            For Each item In DocumentChecks.Where(Function(c) c.StartsWith(prefix))
                Dim pair = item.Split("="c)
                ' e.g. Check1 = 2 with Check5_u and Check5_o set gives "耐震基準適合証明書 / 耐震診断の結果報告書".
                If CallByName(pData.B20, pair(0), CallType.Get) Then names.Add(pair(1))
            Next
        End If
        txtDocumentName.Text = String.Join(" / ", names)

        Judgment1.Checked = _IsAB : Judgment2.Checked = Not _IsAB
    End Sub

    ''' <summary>木造を選んだ時は【１２】を対象部位なしにしてよいか確かめ、やめたら元の選択に戻す</summary>
    Private Sub rdoConstructionType_CheckedChanged(sender As Object, e As EventArgs) Handles rdoConstructionType1.CheckedChanged, rdoConstructionType2.CheckedChanged, rdoConstructionType3.CheckedChanged
        Dim rdo = DirectCast(sender, RadioButton)
        ' Each change raises the handler for both the button that loses the check and the one that
        ' gains it; only the newly checked one goes on.
        If Not rdo.Checked Then Return
        ' The confirmation runs only while this form is hosted inside frmInfo.
        Dim info = TryCast(TopLevelControl, frmInfo)
        If rdo Is rdoConstructionType1 AndAlso info IsNot Nothing AndAlso Not info.rdoConstructionType1_IsCheck() Then
            ' Declining restores the previous choice, or unchecks the button if nothing was chosen
            ' before; restoring raises this handler again for that button, which just records it
            ' again.
            If m_Construction Is Nothing Then rdo.Checked = False Else m_Construction.Checked = True
            Return
        End If
        m_Construction = rdo
    End Sub

    Private Function Radio(ByVal pNo As Integer, ByVal pName As String) As RadioButton
        ' Builds names such as "B03_Result2" (the ones AddResultRows creates) and searches nested
        ' row panels too; the control must exist.
        Return DirectCast(Controls.Find("B" & pNo.ToString("00") & pName, True)(0), RadioButton)
    End Function

#End Region

End Class
