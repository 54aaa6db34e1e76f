' 様式Bの部位フォーム。調査結果・備考の入力と保存は cldBase が行い、各フォームは見出しを渡すだけです。

Public Class cldTypeB01
    Inherits cldBase
    ''' <summary>
    ''' Part is "B01", so Save and Read use Inspection.B01 and FrmPhotos takes its photos from
    ''' B01.Photos.
    ''' </summary>
    Public Sub New()
        ' The title is both the window text and the first row of the form.
        MyBase.New(clsConst.InputType.B, "【 １ 】 基礎(構造)")
    End Sub
End Class

''' <summary>
''' Each class name after "cldType" has to match an Inspection property exactly, or GetProperty
''' finds nothing in Save and Read.
''' </summary>
Public Class cldTypeB02
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.B, "【 ２ 】 土台・床組(構造)")
    End Sub
End Class

Public Class cldTypeB03
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.B, "【 ３ 】 床(構造)")
    End Sub
End Class

Public Class cldTypeB04
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.B, "【 ４ 】 柱及び梁(構造)")
    End Sub
End Class

Public Class cldTypeB05
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.B, "【 ５ 】 外壁及び軒裏(構造)")
    End Sub
End Class

Public Class cldTypeB06
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.B, "【 ６ 】 バルコニー(構造)")
    End Sub
End Class

Public Class cldTypeB07
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.B, "【 ７ 】 内壁(構造)")
    End Sub
End Class

Public Class cldTypeB08
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.B, "【 ８ 】 天井(構造)")
    End Sub
End Class

Public Class cldTypeB09
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.B, "【 ９ 】 小屋組(下屋部分を含む)(構造)")
    End Sub
End Class

Public Class cldTypeB10
    Inherits cldBase
    Public Sub New()
        ' Part "B10" maps to the InspectionDecay property, so the two extra rows have Check2 and
        ' Check3 fields.
        MyBase.New(clsConst.InputType.B, "【１０】 蟻害・腐朽等(構造)")
        ' "Check2_1".."Check2_3" become radio buttons because they end in a digit, map to Check2
        ' with values 1 to 3, and sit in a row panel apart from Result1..Result4.
        AddRow("蟻害", "Check2_1=該当あり", "Check2_2=該当なし", "Check2_3=調査できなかった")
        AddRow("腐朽・腐食", "Check3_1=該当あり", "Check3_2=該当なし", "Check3_3=調査できなかった")
    End Sub
End Class

Public Class cldTypeB11
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.B, "【１１】 鉄筋探査(構造)")
    End Sub
End Class

Public Class cldTypeB12
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.B, "【１２】 コンクリート圧縮強度(構造)")
    End Sub
End Class

Public Class cldTypeB13
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.B, "【１３】 外壁(雨水)")
    End Sub
End Class

Public Class cldTypeB14
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.B, "【１４】 軒裏(雨水)")
    End Sub
End Class

Public Class cldTypeB15
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.B, "【１５】 バルコニー(及び共用廊下)(雨水)")
    End Sub
End Class

Public Class cldTypeB16
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.B, "【１６】 内壁(雨水)")
    End Sub
End Class

Public Class cldTypeB17
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.B, "【１７】 天井(雨水)")
    End Sub
End Class

Public Class cldTypeB18
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.B, "【１８】 小屋組(雨水)")
    End Sub
End Class

Public Class cldTypeB19
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.B, "【１９】 屋根(雨水)")
    End Sub
End Class

Public Class cldTypeB20
    Inherits cldBase
    Public Sub New()
        ' Part "B20" maps to the InspectionDocument property, whose Check1, Check2_* and Check5_*
        ' fields match the controls added below.
        MyBase.New(clsConst.InputType.B, "【２０】 耐震性に関する書類の確認")
        ' The document rows are added below the title, result and remarks rows that the base
        ' constructor has already laid out.
        AddDocumentChecks()
    End Sub
End Class

Public Class cldTypeB21
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.B, "【２１】 調査時の状況")
    End Sub
End Class

Public Class cldTypeB22
    Inherits cldBase
    Public Sub New()
        ' Like every section form here, only the title differs; Result and Remarks come from the
        ' base rows.
        MyBase.New(clsConst.InputType.B, "【２２】 オプション設備配管【給水・給湯管】【排水管】【換気ダクト】")
    End Sub
End Class

Public Class cldTypeB23
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.B, "【２３】 オプション給排水設備・電気設備・ガス設備")
    End Sub
End Class
