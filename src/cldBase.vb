' Lays out section forms row by row and moves their input to and from one Inspection property by
' reflection. AddRow builds one FlowLayoutPanel per row at the height kept in mTop and grows the
' form to fit the widest row. Save and Read walk every nested control with AllControls, turn
' control names into property names with FieldOf and button numbers with ChoiceOf, and use runtime
' types throughout, so a derived form adds a field just by adding a control with a matching name.
' Part must resolve to an Inspection property before Save or Read is called.
Imports System.Reflection
Imports System.Text.RegularExpressions

' Base of every section form shown on the right of frmInfo. A section form (cldTypeA01 and so on)
' needs nothing but its constructor: the base builds its result buttons Result1..Result4 and the
' remarks box, and Save/Read copy every control to and from the section of Inspection whose name
' follows cldType (cldTypeA04_1 uses Inspection.A04_1). The mapping goes by control name:
' a radio button Name# or Name_# stores # in Name, a check box stores its state under its own name,
' and a text box txtName stores its text in Name. The basic-info forms (A00, B00) build their
' controls with AddRow and override Save/Read.

''' <summary>
''' 部位フォームの基底クラス
''' </summary>
Public Class cldBase
    Inherits Form

    ''' <summary>調査結果（1 該当あり / 2 該当なし / 3 調査できなかった / 4 対象部位なし）</summary>
    Friend WithEvents Result1 As RadioButton
    Friend WithEvents Result2 As RadioButton
    Friend WithEvents Result3 As RadioButton
    Friend WithEvents Result4 As RadioButton
    ''' <summary>備考</summary>
    Friend WithEvents txtRemarks As TextBox

    ''' <summary>入力種別</summary>
    Protected InpType As clsConst.InputType

    ''' <summary>次の行を置く位置</summary>
    Private mTop As Integer = 8

    ''' <summary>
    ''' Parameterless construction is private, so derived forms have to go through the two-argument
    ''' constructor.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' pTitle is shown at the top of a section form; the basic-info forms lay out their own rows.
    ''' </summary>
    Public Sub New(ByVal pInpType As clsConst.InputType, ByVal pTitle As String)
        InpType = pInpType
        Text = pTitle
        ' Starting size only; AddRow widens it to the widest row and sets the height to the bottom
        ' of the last row.
        ClientSize = New Size(200, 16)
        ' Part reads the runtime type, so for cldTypeB00 it is already "B00" here and the standard
        ' title, result and remarks rows are skipped.
        If Part.EndsWith("00") Then Return

        AddRow(pTitle)
        ' Result1..Result4 are WithEvents fields, which VB exposes as properties, so AddRow finds
        ' them by name and assigns the new RadioButton to them; their names map to
        ' InspectionPart.Result.
        AddRow("調査結果", "Result1=該当あり", "Result2=該当なし", "Result3=調査できなかった", "Result4=対象部位なし")
        ' "480x120" gives a multiline box 480 wide and 120 high; the name txtRemarks maps to
        ' Remarks.
        AddRow("備考", "txtRemarks=480x120")
    End Sub

    ''' <summary>Inspection 上の部位名（cldTypeA04_1 → A04_1）</summary>
    Public ReadOnly Property Part As String
        Get
            ' Drops the seven characters of "cldType", e.g. "cldTypeB10" gives "B10".
            Return Me.GetType().Name.Substring("cldType".Length)
        End Get
    End Property

#Region "保存・読込"

    ''' <summary>
    ''' 入力情報を保存する。写真一覧は保存済みの部位から引き継ぎます。
    ''' </summary>
    Public Overridable Sub Save(ByVal pData As Inspection)
        Dim prop = GetType(Inspection).GetProperty(Part)
        Dim old = prop.GetValue(pData, Nothing)
        ' A fresh instance of the property's declared type (InspectionDecay for B10), so any field
        ' without a matching control is reset to its default.
        Dim _Data = Activator.CreateInstance(prop.PropertyType)
        ' Photos are edited by FrmPhotos outside this form, so the old list is kept instead of
        ' being lost with the replaced object; the late-bound access works on whichever section
        ' type was created.
        If old IsNot Nothing Then _Data.Photos = old.Photos

        For Each ctrl In AllControls(Controls)
            Dim field = FieldOf(ctrl, _Data)
            If field Is Nothing Then Continue For
            If TypeOf ctrl Is RadioButton Then
                ' Only the checked button writes, e.g. Result3 checked gives Result = 3; with none
                ' checked the field keeps its default 0.
                If DirectCast(ctrl, RadioButton).Checked Then field.SetValue(_Data, ChoiceOf(ctrl), Nothing)
            ElseIf TypeOf ctrl Is CheckBox Then
                field.SetValue(_Data, DirectCast(ctrl, CheckBox).Checked, Nothing)
            Else
                ' The only other controls FieldOf accepts are TextBoxes named txt..., so this
                ' stores their text.
                field.SetValue(_Data, ctrl.Text, Nothing)
            End If
        Next
        ' Replaces the whole section object in one step.
        prop.SetValue(pData, _Data, Nothing)
    End Sub

    ''' <summary>
    ''' 保存されている入力情報を読み込む。部位が無い場合は未入力の状態にします。
    ''' </summary>
    Public Overridable Sub Read(ByVal pData As Inspection)
        Dim prop = GetType(Inspection).GetProperty(Part)
        Dim _Data = If(pData Is Nothing, Nothing, prop.GetValue(pData, Nothing))
        ' A missing survey or section is read as a fresh instance, which clears the form: no radio
        ' button matches 0, check boxes turn off and text becomes empty.
        If _Data Is Nothing Then _Data = Activator.CreateInstance(prop.PropertyType)

        For Each ctrl In AllControls(Controls)
            Dim field = FieldOf(ctrl, _Data)
            If field Is Nothing Then Continue For
            If TypeOf ctrl Is RadioButton Then
                ' Each button compares its own number with the stored value, so only the matching
                ' button of a group ends up checked.
                DirectCast(ctrl, RadioButton).Checked = (field.GetValue(_Data, Nothing) = ChoiceOf(ctrl))
            ElseIf TypeOf ctrl Is CheckBox Then
                DirectCast(ctrl, CheckBox).Checked = field.GetValue(_Data, Nothing)
            Else
                ctrl.Text = field.GetValue(_Data, Nothing)
            End If
        Next
    End Sub

    ''' <summary>コントロールを保存する項目（該当しないコントロールは Nothing）</summary>
    Private Shared Function FieldOf(ByVal ctrl As Control, ByVal pData As Object) As PropertyInfo
        Dim name As String
        If TypeOf ctrl Is RadioButton Then
            ' Strips the trailing number and an optional underscore before it: "Result3" gives
            ' "Result", "Check2_1" gives "Check2", "B01_Result1" gives "B01_Result".
            name = Regex.Match(ctrl.Name, "^(.*?)_?\d+$").Groups(1).Value
        ElseIf TypeOf ctrl Is CheckBox Then
            name = ctrl.Name
        ElseIf TypeOf ctrl Is TextBox AndAlso ctrl.Name.StartsWith("txt") Then
            ' "txtRemarks" gives "Remarks".
            name = ctrl.Name.Substring(3)
        Else
            Return Nothing
        End If
        ' GetProperty returns Nothing when the section type has no such property (e.g.
        ' "rdoLocationType" on InspectionPart), so controls without a matching field are skipped
        ' by Save and Read.
        Return If(name = String.Empty, Nothing, pData.GetType().GetProperty(name))
    End Function

    ''' <summary>選択肢の番号（Result3 → 3）</summary>
    Private Shared Function ChoiceOf(ByVal ctrl As Control) As Integer
        ' Trailing digits of the name: "Check2_3" gives 3, "B01_Result1" gives 1.
        Return CInt(Regex.Match(ctrl.Name, "\d+$").Value)
    End Function

    ''' <summary>配下の全コントロール</summary>
    Private Shared Function AllControls(ByVal pCtrls As Control.ControlCollection) As List(Of Control)
        Dim list As New List(Of Control)
        For Each ctrl As Control In pCtrls
            list.Add(ctrl)
            ' Depth-first with each parent before its children; needed because AddRow puts every
            ' input inside a row panel, not directly on the form.
            list.AddRange(AllControls(ctrl.Controls))
        Next
        Return list
    End Function

#End Region

#Region "画面"

    ''' <summary>
    ''' 表示の更新（表示切替・保存の後に呼ばれます）
    ''' </summary>
    Public Sub pSel_Refresh()
        ' Lays out the rows again before repainting.
        PerformLayout()
        Refresh()
    End Sub

    ''' <summary>
    ''' 画面のイベントを登録する。建物の種類の下位の選択肢(3,4)は 2 を選んだ時だけ選べます。
    ''' </summary>
    Protected Sub AddEvent()
        Dim found = Controls.Find("rdoBuildingType2", True)
        Dim subs = Controls.Find("rdoBuildingType3", True)
        ' Does nothing unless both buttons exist, e.g. when called before the basic-info controls
        ' have been created.
        If found.Length = 0 OrElse subs.Length = 0 Then Return
        Dim parent = DirectCast(found(0), RadioButton)
        ' Enables or disables the whole row panel that holds the subtypes (3 and 4), starting from
        ' the current state of button 2.
        subs(0).Parent.Enabled = parent.Checked
        AddHandler parent.CheckedChanged, Sub() subs(0).Parent.Enabled = parent.Checked
    End Sub

    ''' <summary>
    ''' 見出し pCaption の行を追加する。pItems は「名前=表示」の並びで、名前が宣言済みのコントロールなら
    ''' その型で作り、宣言が無ければ名前が数字で終わるものは RadioButton、それ以外は CheckBox になります。
    ''' 表示はボタンなら文字、ComboBox なら「,」区切りの選択肢、TextBox なら幅（幅x高さで複数行）です。
    ''' 1 行が 1 つのパネルなので、行ごとに RadioButton の組になります。
    ''' </summary>
    Protected Sub AddRow(ByVal pCaption As String, ParamArray pItems() As String)
        ' Rows are placed at mTop and named in order of addition ("pnlRow0", "pnlRow1", …).
        Dim row As New FlowLayoutPanel With {.AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .WrapContents = False, .Location = New Point(8, mTop), .Name = "pnlRow" & Controls.Count}
        ' A fixed 170-pixel caption lines up the inputs of every row; a row with no items (the
        ' title) sizes the label to its text instead.
        row.Controls.Add(New Label With {.Text = pCaption, .AutoSize = pItems.Length = 0, .Width = 170, .Height = 24, .TextAlign = ContentAlignment.MiddleLeft})

        For Each item In pItems
            Dim pair = item.Split("="c)
            ' NonPublic is included so Friend WithEvents members declared in derived forms are
            ' found.
            Dim prop = Me.GetType().GetProperty(pair(0), BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
            Dim ctrl As Control
            If prop IsNot Nothing Then
                ctrl = Activator.CreateInstance(prop.PropertyType)
                ' Setting the WithEvents property attaches the form's Handles clauses to the new
                ' control.
                prop.SetValue(Me, ctrl, Nothing)
            ElseIf pair(0) Like "*#" Then
                ctrl = New RadioButton
            Else
                ctrl = New CheckBox
            End If
            ctrl.Name = pair(0)
            ' An item without "=" gets an empty value: no text, no choices, or the default text
            ' box width.
            Dim value = If(pair.Length > 1, pair(1), String.Empty)
            If TypeOf ctrl Is ButtonBase Then
                ctrl.Text = value
                ctrl.AutoSize = True
            ElseIf TypeOf ctrl Is ComboBox Then
                DirectCast(ctrl, ComboBox).DropDownStyle = ComboBoxStyle.DropDownList
                DirectCast(ctrl, ComboBox).Items.AddRange(value.Split(","c))
                ctrl.Width = 60
            ElseIf TypeOf ctrl Is TextBox Then
                ' Appending "x" ensures a second element: "480x120" gives width 480 and height 120
                ' (multiline), "400" gives width 400 on one line, and "" gives the default width
                ' 240.
                Dim size = (value & "x").Split("x"c)
                ctrl.Width = If(size(0) = String.Empty, 240, CInt(size(0)))
                If size(1) <> String.Empty Then
                    DirectCast(ctrl, TextBox).Multiline = True
                    ctrl.Height = CInt(size(1))
                End If
            End If
            row.Controls.Add(ctrl)
        Next

        Controls.Add(row)
        ' Next row starts 2 pixels below this one's preferred height.
        mTop += row.PreferredSize.Height + 2
        ' Width never shrinks; height is always set to 8 pixels below the last row.
        ClientSize = New Size(Math.Max(ClientSize.Width, row.PreferredSize.Width + 16), mTop + 8)
    End Sub

    ''' <summary>
    ''' 基本情報（A00 / B00 共通）の入力行
    ''' </summary>
    Protected Sub AddInfoRows()
        AddRow("作成日", "dtpCreateDate")
        AddRow("調査依頼主", "txtTyousaIrainushi")
        AddRow("調査立会者", "txtTyousaTachiaisya")
        AddRow("建物名称", "txtTatemonoName")
        AddRow("所在地", "txtLocation=400", "rdoLocationType1=住居表示", "rdoLocationType2=地番")
        AddRow("マンション名", "txtMansionName", "txtRoomNo=80")
        AddRow("構造種別", "rdoConstructionType1=木造", "rdoConstructionType2=鉄骨造", "rdoConstructionType3=鉄筋コンクリート造等")
        AddRow("階数（地上・地下）", "txtGroundFloor=60", "txtBasementFloor=60")
        AddRow("延床面積（㎡）", "txtFloorSpace=100")
        AddRow("調査日", "dtpInspectionDate")
        ' Hours "00".."23" in steps of 1 and minutes "00".."55" in steps of 5.
        AddRow("調査時間", "ddlHourFrom=" & Numbers(0, 23, 1), "ddlMinuteFrom=" & Numbers(0, 55, 5), "ddlHourTo=" & Numbers(0, 23, 1), "ddlMinuteTo=" & Numbers(0, 55, 5))
        AddRow("天候", "ddlWeather=晴,曇,雨,雪")
        AddRow("建物の種類", "rdoBuildingType1=一戸建ての住宅", "rdoBuildingType2=共同住宅等")
        ' Placed on its own row, so its panel can be enabled and disabled separately by AddEvent,
        ' and its buttons form a group apart from types 1 and 2.
        AddRow("", "rdoBuildingType3=住戸型", "rdoBuildingType4=住棟型")
        AddRow("調査者氏名", "txtEngineerName")
        AddRow("講習実施機関", "txtLectureInstitution", "txtCertificateNo=160")
        AddRow("建築士", "rdoEngineerType1=一級", "rdoEngineerType2=二級", "rdoEngineerType3=木造")
        AddRow("建築士登録", "rdoEngineerRegistType1=大臣", "rdoEngineerRegistType2=知事", "txtEngineerRegistName=100", "txtEngineerRegistNo=120")
        AddRow("建築士事務所", "txtOfficeName", "txtOfficeRegistName=100", "txtOfficeRegistNo=120")
    End Sub

    ''' <summary>
    ''' 部位ごとの調査結果の一覧行（pPrefix & "01_Result1" … の 3 択）
    ''' </summary>
    Protected Sub AddResultRows(ByVal pPrefix As String, ByVal pFrom As Integer, ByVal pTo As Integer)
        For i = pFrom To pTo
            ' e.g. pPrefix "B", i = 3 gives "B03", so the row has B03_Result1..3, the names
            ' cldTypeB00.Radio looks up.
            Dim part = pPrefix & i.ToString("00")
            AddRow("【" & i.ToString("00") & "】", part & "_Result1=該当あり", part & "_Result2=該当なし", part & "_Result3=調査できなかった")
        Next
    End Sub

    ''' <summary>
    ''' 耐震性に関する書類の確認（A14 / B20）：どちらの書類か(Check1)と、確認した書類(Check2_* / Check5_*)
    ''' </summary>
    Protected Sub AddDocumentChecks()
        ' Named Check1_1/Check1_2, so both map to Check1 with values 1 and 2.
        AddRow("確認した書類", "Check1_1=新耐震基準への適合を確認できる書類", "Check1_2=耐震性を確かめる書類")
        ' The 13 entries are split 5 / 4 / 4: the five Check2_* items, then Check5_a..e, then
        ' Check5_o..ke.
        AddRow("", DocumentChecks.Take(5).ToArray())
        AddRow("", DocumentChecks.Skip(5).Take(4).ToArray())
        AddRow("", DocumentChecks.Skip(9).ToArray())
    End Sub

    ''' <summary>書類の確認の項目（名前=書類名）</summary>
    Public Shared ReadOnly DocumentChecks As String() = {"Check2_a=確認済証", "Check2_i=検査済証", "Check2_u=確認台帳記載事項照明",
        "Check2_e=新築時の建設住宅性能評価書", "Check2_o=（新築）住宅瑕疵担保責任保険の付保証明書",
        "Check5_a=既存住宅に係る建設住宅性能評価書（耐震等級1以上のもの）", "Check5_i=既存住宅売買瑕疵保険の付保証明書",
        "Check5_u=耐震基準適合証明書", "Check5_e=住宅耐震改修証明書", "Check5_o=耐震診断の結果報告書",
        "Check5_ka=固定資産税減額証明書", "Check5_ki=構造計算書", "Check5_ke=構造確認書"}

    ''' <summary>選ばれているボタンの番号（1 から。無ければ 0）</summary>
    Protected Shared Function Choice(ParamArray pButtons() As RadioButton) As Integer
        ' FindIndex gives -1 when nothing is checked, so the result is 0; e.g. the second button
        ' checked gives 2.
        Return Array.FindIndex(pButtons, Function(b) b.Checked) + 1
    End Function

    ''' <summary>pValue 番目のボタンだけを選ぶ（範囲外ならすべて外す）</summary>
    Protected Shared Sub SetChoice(ByVal pValue As Integer, ParamArray pButtons() As RadioButton)
        For i = 0 To pButtons.Length - 1
            ' Value 0 or anything above the count unchecks every button.
            pButtons(i).Checked = (i + 1 = pValue)
        Next
    End Sub

    ''' <summary>時刻の選択肢（"00","05",…）</summary>
    Protected Shared Function Numbers(ByVal pFrom As Integer, ByVal pTo As Integer, ByVal pStep As Integer) As String
        ' Numbers(0, 55, 5) makes (55 - 0) \ 5 + 1 = 12 values, "00" to "55".
        Return String.Join(",", Enumerable.Range(0, (pTo - pFrom) \ pStep + 1).Select(Function(i) (pFrom + i * pStep).ToString("00")))
    End Function

#End Region

End Class
