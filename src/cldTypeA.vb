' 様式Aの部位フォーム。調査結果・備考の入力と保存は cldBase が行い、各フォームは見出しを渡すだけです。

Public Class cldTypeA01
    Inherits cldBase
    ''' <summary>
    ''' Passes InputType.A and the heading text to the cldBase constructor. Every class in this file
    ''' follows this pattern and changes only the heading.
    ''' </summary>
    Public Sub New()
        MyBase.New(clsConst.InputType.A, "【 １ 】 基礎(構造)")
    End Sub
End Class

Public Class cldTypeA02
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.A, "【 ２ 】 床(構造)")
    End Sub
End Class

Public Class cldTypeA03
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.A, "【 ３ 】 柱及び梁(構造)")
    End Sub
End Class

''' <summary>
''' This class and cldTypeA04_2 both use number ４ in their headings and differ only by the trailing
''' １ or ２, so the heading text, not the number, tells these two forms apart.
''' </summary>
Public Class cldTypeA04_1
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.A, "【 ４ 】 外壁１(構造)")
    End Sub
End Class

Public Class cldTypeA04_2
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.A, "【 ４ 】 外壁２(構造)")
    End Sub
End Class

Public Class cldTypeA05
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.A, "【 ５ 】 バルコニー(及び共用廊下)(構造)")
    End Sub
End Class

Public Class cldTypeA06
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.A, "【 ６ 】 内壁(構造)")
    End Sub
End Class

Public Class cldTypeA07
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.A, "【 ７ 】 天井(構造)")
    End Sub
End Class

Public Class cldTypeA08
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.A, "【 ８ 】 コンクリート圧縮強度(構造)")
    End Sub
End Class

Public Class cldTypeA09
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.A, "【 ９ 】 鉄筋探査(構造)")
    End Sub
End Class

Public Class cldTypeA10
    Inherits cldBase
    Public Sub New()
        ' From ten upward the full-width number fills the brackets without the spaces that
        ' surround the single-digit numbers above.
        MyBase.New(clsConst.InputType.A, "【１０】 外壁(雨水)")
    End Sub
End Class

Public Class cldTypeA11
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.A, "【１１】 内壁(雨水)")
    End Sub
End Class

Public Class cldTypeA12
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.A, "【１２】 天井(雨水)")
    End Sub
End Class

Public Class cldTypeA13
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.A, "【１３】 屋根(雨水)")
    End Sub
End Class

Public Class cldTypeA14
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.A, "【１４】 耐震性に関する書類の確認")
        ' Only this form calls AddDocumentChecks. It runs after MyBase.New returns, so the base
        ' already holds its type and heading when the document checks are added.
        AddDocumentChecks()
    End Sub
End Class

Public Class cldTypeA15
    Inherits cldBase
    Public Sub New()
        MyBase.New(clsConst.InputType.A, "【１５】 調査時の状況")
    End Sub
End Class

Public Class cldTypeA16
    Inherits cldBase
    Public Sub New()
        ' The heading names three separate bracketed items in one string, so this single form
        ' covers all three.
        MyBase.New(clsConst.InputType.A, "【１６】 オプション設備配管【給水・給湯管】【排水管】【換気ダクト】")
    End Sub
End Class

Public Class cldTypeA17
    Inherits cldBase
    Public Sub New()
        ' Like every form here except cldTypeA14, this one adds nothing after the base
        ' constructor.
        MyBase.New(clsConst.InputType.A, "【１７】 オプション給排水設備・電気設備・ガス設備")
    End Sub
End Class
