' Drives the survey form end to end: each test opens frmInfo through Helpers, sets controls as a
' user would and checks what is saved, reloaded, summarised, asked or printed. Saved data goes to
' the real save folder, so tests clear their building-name folder with CleanSave before saving.
' Tests that rewrite Config.xml keep the original text and restore it in Finally. Message boxes
' are answered through Answer, and the returned texts show which prompts appeared.
Imports System.IO

Public Class SurveyTests

    <Fact>
    Sub TypeA_TypedInSavedAndOpenedAgain_ShowsTheSameValues()
        ' Clears any earlier save of this name, so saving does not meet the same-name prompt.
        CleanSave("テストA")
        Dim info = OpenSurvey(clsConst.InputType.A)
        Ctl(Of TextBox)(Section(info, "基本情報"), "txtTatemonoName").Text = "テストA"
        ' Section keys must match frmList keys exactly, including full-width digits and spaces.
        Ctl(Of RadioButton)(Section(info, "【 ４ 】 外壁１(構造)"), "Result1").Checked = True
        Ctl(Of TextBox)(Section(info, "【 ４ 】 外壁１(構造)"), "txtRemarks").Text = "ひび割れ"
        Dim folder = Save(info)
        info.Close()
        Assert.True(File.Exists(folder & "\SAVE.xml"))

        Dim again = OpenSurvey(clsConst.InputType.A, folder)
        Assert.Equal("テストA", Ctl(Of TextBox)(Section(again, "基本情報"), "txtTatemonoName").Text)
        Assert.True(Ctl(Of RadioButton)(Section(again, "【 ４ 】 外壁１(構造)"), "Result1").Checked)
        Assert.Equal("ひび割れ", Ctl(Of TextBox)(Section(again, "【 ４ 】 外壁１(構造)"), "txtRemarks").Text)
        ' 基本情報の一覧と総合判定
        Assert.True(Ctl(Of RadioButton)(Section(again, "基本情報"), "A04_Result1").Checked)
        Assert.True(Ctl(Of RadioButton)(Section(again, "基本情報"), "Judgment1").Checked)
        ' 建物の種類 4 の後に 2 を読めば 2 のまま保存する
        Dim data As New Inspection With {.Info = New InspectionInfo With {.BuildingType = 4}}
        ' Reads twice, then saves; the value from the second read (2) must be what Save writes
        ' back.
        Section(again, "基本情報").Read(data)
        data.Info.BuildingType = 2
        Section(again, "基本情報").Read(data)
        Section(again, "基本情報").Save(data)
        Assert.Equal(2, data.Info.BuildingType)
        again.Close()
    End Sub

    <Fact>
    Sub Open_FolderWithSavesInSubfolders_LoadsTheNewest()
        Dim folder = CleanSave("新旧")
        ' Saves at the root, sub1 and sub2 are dated 3, 2 and 1 hours back, so opening the root
        ' folder must load sub2's "新しい", not the root's save.
        For Each item In {("", "ルート", -3), ("\sub1", "古い", -2), ("\sub2", "新しい", -1)}
            Directory.CreateDirectory(folder & item.Item1)
            Dim file = folder & item.Item1 & "\SAVE.xml"
            Call New clsSaveFile().Save(file, New Inspection With {.Info = New InspectionInfo With {.TatemonoName = item.Item2}})
            ' Set after Save, because writing the file resets its time.
            IO.File.SetLastWriteTime(file, DateTime.Now.AddHours(item.Item3))
        Next
        Dim info = OpenSurvey(clsConst.InputType.A, folder)
        Assert.Equal("新しい", Ctl(Of TextBox)(Section(info, "基本情報"), "txtTatemonoName").Text)
        info.Close()
    End Sub

    <Fact>
    Sub BrokenSettingsFile_GivesTheMessage()
        Dim conf = clsConfig.FilePath
        Dim keep = File.ReadAllText(conf)
        ' Truncated XML makes Deserialize throw inside clsConfig.Load.
        File.WriteAllText(conf, "<Config><FolderInfo>")
        Try
            ' Reading into a section loads the settings, so the broken-settings box must appear;
            ' OK closes it.
            Dim texts = Answer(DialogResult.OK, Sub() Call New cldTypeA00().Read(New Inspection))
            Assert.Contains(texts, Function(t) t.Contains("環境設定ファイルが壊れています"))
        Finally
            File.WriteAllText(conf, keep)
        End Try
    End Sub

    <Fact>
    Sub NewSurvey_StartsWithTheInitialInfoOfTheSettingsFile()
        Dim conf = clsConfig.FilePath
        Dim keep = File.ReadAllText(conf)
        ' The replacements rely on the file holding "<InitialUse>false", "<EngineerType>0" and
        ' empty EngineerName and OfficeRegistNo elements; EngineerType 2 must then check
        ' rdoEngineerType2.
        File.WriteAllText(conf, keep.Replace("<InitialUse>false", "<InitialUse>true").Replace("<EngineerName>", "<EngineerName>山田").Replace("<EngineerType>0", "<EngineerType>2").Replace("<OfficeRegistNo>", "<OfficeRegistNo>123"))
        Try
            Dim info = OpenSurvey(clsConst.InputType.A)
            Assert.Equal("山田", Ctl(Of TextBox)(Section(info, "基本情報"), "txtEngineerName").Text)
            Assert.True(Ctl(Of RadioButton)(Section(info, "基本情報"), "rdoEngineerType2").Checked)
            Assert.Equal("123", Ctl(Of TextBox)(Section(info, "基本情報"), "txtOfficeRegistNo").Text)
            info.Close()
        Finally
            File.WriteAllText(conf, keep)
        End Try
    End Sub

    <Fact>
    Sub TypeB_Summary_FollowsTheSectionResults()
        Dim info = OpenSurvey(clsConst.InputType.B)
        ' Answers set in parts 10, 20 and 5 must show up in the basic-info summary after that row
        ' is selected: B05_Result2, B10_Check3_1, the document name and Judgment1.
        Ctl(Of RadioButton)(Section(info, "【１０】 蟻害・腐朽等(構造)"), "Check3_1").Checked = True
        Ctl(Of RadioButton)(Section(info, "【２０】 耐震性に関する書類の確認"), "Check1_2").Checked = True
        Ctl(Of CheckBox)(Section(info, "【２０】 耐震性に関する書類の確認"), "Check5_u").Checked = True
        Ctl(Of RadioButton)(Section(info, "【 ５ 】 外壁及び軒裏(構造)"), "Result2").Checked = True
        SelectRow(info, "基本情報")
        Dim basic = Section(info, "基本情報")
        Assert.True(Ctl(Of RadioButton)(basic, "B05_Result2").Checked)
        Assert.True(Ctl(Of RadioButton)(basic, "B10_Check3_1").Checked)
        Assert.Equal("耐震基準適合証明書", Ctl(Of TextBox)(basic, "txtDocumentName").Text)
        Assert.True(Ctl(Of RadioButton)(basic, "Judgment1").Checked)
        info.Close()
    End Sub

    <Fact>
    Sub TypeB_Wooden_AsksAndClearsSection12_OrKeepsTheOldChoice()
        Dim info = OpenSurvey(clsConst.InputType.B)
        Dim basic = Section(info, "基本情報")
        Dim s12 = Section(info, "【１２】 コンクリート圧縮強度(構造)")
        ' Starts from construction type 2 with part 12 filled in.
        Ctl(Of RadioButton)(basic, "rdoConstructionType2").Checked = True
        Ctl(Of RadioButton)(s12, "Result1").Checked = True
        Ctl(Of TextBox)(s12, "txtRemarks").Text = "35N"

        ' Switching to type 1 asks first; Cancel must restore type 2 and leave part 12 as it was.
        Answer(DialogResult.Cancel, Sub() Ctl(Of RadioButton)(basic, "rdoConstructionType1").Checked = True)
        Assert.True(Ctl(Of RadioButton)(basic, "rdoConstructionType2").Checked)
        Assert.True(Ctl(Of RadioButton)(s12, "Result1").Checked)

        ' OK accepts the switch, and part 12 is reset to Result4 with empty remarks.
        Answer(DialogResult.OK, Sub() Ctl(Of RadioButton)(basic, "rdoConstructionType1").Checked = True)
        Assert.True(Ctl(Of RadioButton)(basic, "rdoConstructionType1").Checked)
        Assert.True(Ctl(Of RadioButton)(s12, "Result4").Checked)
        Assert.Equal("", Ctl(Of TextBox)(s12, "txtRemarks").Text)
        info.Close()
    End Sub

    <Fact>
    Sub Close_WithUnsavedEdits_AsksAndCancelKeepsTheWindow()
        Dim info = OpenSurvey(clsConst.InputType.A)
        Ctl(Of TextBox)(Section(info, "基本情報"), "txtTatemonoName").Text = "未保存"
        ' An unsaved edit raises a "保存しますか" prompt; Cancel keeps the window, and No then closes
        ' it, leaving it disposed or hidden.
        Dim texts = Answer(DialogResult.Cancel, Sub() Call_(info, "btnClose_Click", Nothing, EventArgs.Empty))
        Assert.Contains(texts, Function(t) t.Contains("保存しますか"))
        Assert.True(info.Visible)
        Answer(DialogResult.No, Sub() Call_(info, "btnClose_Click", Nothing, EventArgs.Empty))
        Assert.True(info.IsDisposed OrElse Not info.Visible)

        ' 保存を選んでも同名の上書きをやめれば閉じない
        Directory.CreateDirectory(CleanSave("同名"))
        ' The empty folder just created under this name makes the save below meet the same-name
        ' prompt.
        Dim dup = OpenSurvey(clsConst.InputType.A)
        Ctl(Of TextBox)(Section(dup, "基本情報"), "txtTatemonoName").Text = "同名"
        ' Yes answers the save prompt and No the overwrite prompt, so the save is dropped and the
        ' window stays open.
        texts = Answer(DialogResult.Yes, Sub() Call_(dup, "btnClose_Click", Nothing, EventArgs.Empty), DialogResult.No)
        Assert.Contains(texts, Function(t) t.Contains("同一の[建物名称]"))
        Assert.True(dup.Visible)
        dup.Close()
    End Sub

    <Fact>
    Sub Save_WithoutBuildingName_IsRefused()
        Dim info = OpenSurvey(clsConst.InputType.A)
        ' With no building name the save is refused and SaveFolder stays empty.
        Dim texts = Answer(DialogResult.OK, Sub() Call_(info, "btnSave_Click", Nothing, EventArgs.Empty))
        Assert.Contains(texts, Function(t) t.Contains("[建物名称]は必須です"))
        Assert.Equal("", Field(info, "SaveFolder"))
        info.Close()
    End Sub

    <Fact>
    Sub Save_OfASurveyOpenedUnderAnotherSpelling_KeepsItsFolder()
        CleanSave("別表記")
        Dim info = OpenSurvey(clsConst.InputType.A)
        Ctl(Of TextBox)(Section(info, "基本情報"), "txtTatemonoName").Text = "別表記"
        Dim folder = Save(info)
        info.Close()
        ' The folder is reopened under a forward-slash spelling; the edit must still land in the
        ' original folder's SAVE.xml.
        Dim again = OpenSurvey(clsConst.InputType.A, folder.Replace("\", "/"))
        Ctl(Of TextBox)(Section(again, "基本情報"), "txtTyousaIrainushi").Text = "依頼主"
        Save(again)
        again.Close()
        Assert.Equal("依頼主", New clsSaveFile().Load(folder & "\SAVE.xml").Info.TyousaIrainushi)
    End Sub

    <Fact>
    Sub Photo_AddedToASection_IsListedAfterSavingAndReopening()
        CleanSave("写真テスト")
        Dim info = OpenSurvey(clsConst.InputType.A)
        Ctl(Of TextBox)(Section(info, "基本情報"), "txtTatemonoName").Text = "写真テスト"
        Dim folder = Save(info)
        SelectRow(info, "【 ２ 】 床(構造)")
        Call_(info, "btnPhoto_Click", Nothing, EventArgs.Empty)
        Dim photos = Application.OpenForms.OfType(Of FrmPhotos).Single()
        Dim image = Path.Combine(Path.GetTempPath(), "floor.png")
        ' An 8×8 PNG is enough to count as a photo.
        Using bmp As New Drawing.Bitmap(8, 8)
            bmp.Save(image, Drawing.Imaging.ImageFormat.Png)
        End Using
        ' The photo is added after the first save, then the survey is saved again before closing.
        photos.AddPhotos({image})
        Save(info)
        info.Close()

        Dim again = OpenSurvey(clsConst.InputType.A, folder)
        SelectRow(again, "【 ２ 】 床(構造)")
        Call_(again, "btnPhoto_Click", Nothing, EventArgs.Empty)
        Dim list = Ctl(Of ListBox)(Application.OpenForms.OfType(Of FrmPhotos).Single(), "lstPhotos")
        ' Listed relative to the survey folder, under UserAddPhotos.
        Assert.Equal({"UserAddPhotos\floor.png"}, list.Items.Cast(Of String).ToArray())
        again.Close()
    End Sub

    <Fact>
    Sub Print_ShowsTheTypedValues()
        Dim info = OpenSurvey(clsConst.InputType.B)
        Ctl(Of TextBox)(Section(info, "基本情報"), "txtTatemonoName").Text = "印刷ハウス"
        Ctl(Of RadioButton)(Section(info, "【１９】 屋根(雨水)"), "Result3").Checked = True
        Dim data As New Inspection
        ' Fills an Inspection from each section's Save without writing to disk, which is the data
        ' frmPrint formats.
        For Each f In DirectCast(Field(info, "frmList"), Dictionary(Of String, Form)).Values
            DirectCast(f, cldBase).Save(data)
        Next
        Dim print As New frmPrint(data)
        Assert.Contains("建物名称：印刷ハウス", print.Lines)
        ' The B prefix selects part properties such as B19, and Result3 maps to "調査できなかった".
        Assert.Contains(print.Lines, Function(l) l.StartsWith("B19：調査できなかった"))
        print.Dispose()
        info.Close()
    End Sub

End Class
