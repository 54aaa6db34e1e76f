' 写真画面。frmInfo の右側に埋め込まれ、選ばれている部位(Bui)の写真を一覧にして表示します。
' 追加した画像は調査フォルダ(Path)の UserAddPhotos にコピーし、部位の写真一覧(Data)に
' 調査フォルダからの相対パスで加えます。削除は一覧から外すだけで、ファイルは残します。
Imports System.IO

''' <summary>
''' 写真画面
''' </summary>
Public Class FrmPhotos
    Inherits Form

    ''' <summary>調査の種類</summary>
    Public Property Type As clsConst.InputType
    ''' <summary>部位名（frmInfo の一覧のキー）</summary>
    Public Property Bui As String
    ''' <summary>表示中の写真の番号</summary>
    Public Property Insp As Integer
    ''' <summary>データ</summary>
    Public Property Data As Inspection
    ''' <summary>調査フォルダ（未保存の調査は空）</summary>
    Public Property Path As String
    ''' <summary>部位フォームの一覧</summary>
    Public Property tgFrmList As Dictionary(Of String, Form)

    ''' <summary>
    ''' Row i of this list always shows Photos(i).FileName, so btnDelete_Click can pass the list
    ''' index straight to Photos.RemoveAt.
    ''' </summary>
    Friend WithEvents lstPhotos As New ListBox With {.Name = "lstPhotos", .Dock = DockStyle.Top, .Height = 120}
    Friend WithEvents picPhoto As New PictureBox With {.Dock = DockStyle.Fill, .SizeMode = PictureBoxSizeMode.Zoom}
    Friend WithEvents btnAdd As New Button With {.Text = "写真追加", .Width = 90, .Height = 32}
    Friend WithEvents btnDelete As New Button With {.Text = "写真削除", .Width = 90, .Height = 32}

    Public Sub New()
        Name = "FrmPhotos"
        Text = "写真"
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 42}
        buttons.Controls.AddRange(New Control() {btnAdd, btnDelete})
        ' WinForms docks from the end of the Controls collection toward the front, so the buttons
        ' and the list take their edges first and picPhoto, placed first, fills the space left
        ' between them.
        Controls.AddRange(New Control() {picPhoto, lstPhotos, buttons})
    End Sub

    ''' <summary>部位の写真一覧（基本情報は Info の写真）</summary>
    Public ReadOnly Property Photos As List(Of Photo)
        Get
            ' Finds the section form registered under Bui and uses its Part name to pick the list;
            ' the returned list is the live one inside Data, so Add and RemoveAt elsewhere in this
            ' form change the survey data directly.
            Dim part = DirectCast(tgFrmList(Bui), cldBase).Part
            If part.EndsWith("00") Then
                ' A basic-info form (Part "A00" or "B00") keeps its photos in Info, which is
                ' created here with Construction = Type so photos can be attached before the basic
                ' info has been saved.
                If Data.Info Is Nothing Then Data.Info = New InspectionInfo With {.Construction = Type}
                Return Data.Info.Photos
            End If
            ' Late-bound lookup of the Inspection property with the same name, e.g. Part "B10"
            ' reads Data.B10.Photos; every section type inherits Photos from InspectionPart.
            Return CallByName(Data, part, CallType.Get).Photos
        End Get
    End Property

    ''' <summary>部位の写真を一覧にして Insp 番目を表示する</summary>
    Public Sub Display()
        Text = "写真：" & Bui
        lstPhotos.Items.Clear()
        ' Clearing the list leaves SelectedIndex at -1, so the next line is always a change of
        ' selection when Insp is in range.
        lstPhotos.Items.AddRange(Photos.Select(Function(p) p.FileName).ToArray())
        ' An in-range Insp shows its photo through SelectedIndexChanged; otherwise ShowPhoto runs
        ' with nothing selected and only clears the picture, e.g. after deleting the last photo
        ' (Insp 0, Count 0).
        If Insp < lstPhotos.Items.Count Then lstPhotos.SelectedIndex = Insp Else ShowPhoto()
    End Sub

    Private Sub FrmPhotos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Display()
    End Sub

    Private Sub lstPhotos_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstPhotos.SelectedIndexChanged
        ' The -1 raised while the list is cleared is ignored so Display can still select the
        ' remembered index.
        If lstPhotos.SelectedIndex >= 0 Then Insp = lstPhotos.SelectedIndex
        ShowPhoto()
    End Sub

    Private Sub ShowPhoto()
        ' Disposes the previous bitmap before it is replaced.
        If picPhoto.Image IsNot Nothing Then picPhoto.Image.Dispose()
        picPhoto.Image = Nothing
        If lstPhotos.SelectedIndex < 0 Then Return
        ' FileName is relative to the survey folder, e.g. Path & "\UserAddPhotos\a.jpg".
        Dim file = Path & "\" & lstPhotos.SelectedItem.ToString
        If IO.File.Exists(file) Then
            Using stream As New FileStream(file, FileMode.Open, FileAccess.Read)
                ' The decoded image is copied into a new Bitmap so the picture stays valid after
                ' the Using block closes the file stream.
                picPhoto.Image = New Bitmap(Image.FromStream(stream))
            End Using
        End If
    End Sub

    ''' <summary>画像ファイルを調査フォルダにコピーして部位の写真に加える</summary>
    Public Sub AddPhotos(ByVal pFiles() As String)
        ' An unsaved survey has no folder to copy into, so nothing is added.
        If Path = String.Empty Then
            MsgBox("写真を追加する前に保存してください。", MsgBoxStyle.SystemModal)
            Return
        End If
        ' CreateDirectory does nothing if the folder already exists.
        Directory.CreateDirectory(Path & "\" & "UserAddPhotos")
        For Each file In pFiles
            Dim name = "UserAddPhotos" & "\" & IO.Path.GetFileName(file)
            ' Copying overwrites an existing file of the same name, and the check below keeps one
            ' list entry per name, so adding "a.jpg" again replaces the copy without a second
            ' entry.
            IO.File.Copy(file, Path & "\" & name, True)
            If Not Photos.Any(Function(p) p.FileName = name) Then Photos.Add(New Photo With {.FileName = name})
        Next
        ' Shows the last photo in the list after adding.
        Insp = Photos.Count - 1
        Display()
    End Sub

    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        Using dlg As New OpenFileDialog With {.Filter = "画像|*.jpg;*.jpeg;*.png;*.bmp;*.gif", .Multiselect = True}
            If dlg.ShowDialog(Me) = DialogResult.OK Then AddPhotos(dlg.FileNames)
        End Using
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        If lstPhotos.SelectedIndex < 0 Then Return
        ' The file in UserAddPhotos is left on disk; only the list entry goes.
        Photos.RemoveAt(lstPhotos.SelectedIndex)
        ' After a delete the display returns to the first photo, or to an empty picture if none
        ' remain.
        Insp = 0
        Display()
    End Sub

End Class
