' 起動画面。新しい調査（様式 A / B）を始めるか、保存先(SaveFolder\SAVE)にある調査フォルダを選んで開きます。
' 調査画面(frmInfo)はこの画面を隠し、閉じる時にまた表示します。
Imports System.IO

''' <summary>
''' メイン画面
''' </summary>
Public Class frmMain
    Inherits Form

    Friend WithEvents btnNewA As New Button With {.Text = "新規調査（様式A）", .Location = New Point(12, 12), .Size = New Size(200, 32)}
    Friend WithEvents btnNewB As New Button With {.Text = "新規調査（様式B）", .Location = New Point(224, 12), .Size = New Size(200, 32)}
    Friend WithEvents lstSaved As New ListBox With {.Location = New Point(12, 56), .Size = New Size(412, 220)}
    Friend WithEvents btnOpen As New Button With {.Text = "開く", .Location = New Point(324, 284), .Size = New Size(100, 32)}

    Public Sub New()
        Name = "frmMain"
        Text = "既存住宅状況調査"
        ClientSize = New Size(436, 328)
        Controls.AddRange(New Control() {btnNewA, btnNewB, lstSaved, btnOpen})
    End Sub

    ''' <summary>保存済みの調査フォルダ</summary>
    Public ReadOnly Property SaveRoot As String
        Get
            ' Each read loads Config.xml again through clsConfig.Load, which also creates the save
            ' folder, so a broken settings file throws here wherever SaveRoot is used.
            Return New clsConfig().Load.FolderInfo.SaveFolder & "\" & "SAVE"
        End Get
    End Property

    ''' <summary>表示のたびに保存済みの調査を一覧にする</summary>
    Private Sub frmMain_VisibleChanged(sender As Object, e As EventArgs) Handles MyBase.VisibleChanged
        ' VisibleChanged also fires on hiding; only the change to visible rebuilds the list.
        If Not Visible Then Return
        lstSaved.Items.Clear()
        Try
            If Directory.Exists(SaveRoot) Then
                ' Only the names of the immediate subfolders are listed; btnOpen_Click joins the
                ' chosen name back onto SaveRoot, and a folder without SAVE.xml appears here and
                ' fails only when opened.
                lstSaved.Items.AddRange(Directory.GetDirectories(SaveRoot).Select(Function(d) Path.GetFileName(d)).ToArray())
            End If
        Catch ex As Exception
            ' Any exception in the block, including a directory access error, gets this settings
            ' message.
            MsgBox("環境設定ファイルが壊れています。", MsgBoxStyle.SystemModal)
        End Try
    End Sub

    Private Sub btnNewA_Click(sender As Object, e As EventArgs) Handles btnNewA.Click
        Call New frmInfo(Me, clsConst.InputType.A).Show()
    End Sub

    Private Sub btnNewB_Click(sender As Object, e As EventArgs) Handles btnNewB.Click
        Call New frmInfo(Me, clsConst.InputType.B).Show()
    End Sub

    ''' <summary>選んだ調査を、保存されている様式で開く</summary>
    Private Sub btnOpen_Click(sender As Object, e As EventArgs) Handles btnOpen.Click, lstSaved.DoubleClick
        ' The same handler also serves a double-click on the list; with nothing selected it does
        ' nothing.
        If lstSaved.SelectedItem Is Nothing Then Return
        Dim folder = SaveRoot & "\" & lstSaved.SelectedItem.ToString
        Try
            Dim data = New clsSaveFile().Load(folder & "\" & "SAVE.xml")
            ' The survey type comes from the saved data's Info.Construction, and passing the
            ' folder makes frmInfo open that survey instead of a new one.
            Call New frmInfo(Me, data.Info.Construction, folder).Show()
        Catch ex As Exception
            MsgBox("保存データを読み込めません。" & vbCrLf & folder, MsgBoxStyle.SystemModal)
        End Try
    End Sub

End Class
