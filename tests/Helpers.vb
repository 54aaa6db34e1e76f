' Lets tests drive the forms as a user would: controls are found by name, private handlers and
' fields are reached by reflection, and message boxes are answered by a timer. Helpers build a
' frmMain and frmInfo and read the save location from the real settings file. Test parallelization
' is disabled because these helpers and the tests share Application.OpenForms, Config.xml and the
' save folders.
Imports System.IO
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>テストから画面を操作する手段</summary>
Module Helpers

    ''' <summary>
    ''' Covers both public and private instance members, so private event handlers and fields can be
    ''' reached.
    ''' </summary>
    Private Const Flags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    Function Ctl(Of T As Control)(ByVal pForm As Control, ByVal pName As String) As T
        ' Find searches nested children as well; if no control has the name, indexing the empty
        ' result throws, and with several matches the first one is used.
        Return DirectCast(pForm.Controls.Find(pName, True)(0), T)
    End Function

    Function Call_(ByVal pObj As Object, ByVal pMethod As String, ParamArray pArgs() As Object) As Object
        ' An unknown name gives Nothing from GetMethod, so the Invoke call then throws.
        Return pObj.GetType().GetMethod(pMethod, Flags).Invoke(pObj, pArgs)
    End Function

    Function Field(ByVal pObj As Object, ByVal pName As String) As Object
        Return pObj.GetType().GetField(pName, Flags).GetValue(pObj)
    End Function

    ''' <summary>pAction の間に出たメッセージボックスに pResult で（pNext があれば 2 つ目からは pNext で）答え、出た文を返す</summary>
    Function Answer(ByVal pResult As DialogResult, ByVal pAction As Action, Optional ByVal pNext As DialogResult = DialogResult.None) As List(Of String)
        Dim texts As New List(Of String)
        ' A Windows Forms timer ticks on the UI thread while a modal box pumps messages, so the
        ' handler can find and close the box from inside pAction.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.GetType().Name.Contains("MessageBox") Then
                                           ' Joins the captions of the box's controls with its
                                           ' private msgbox_text field, so callers can search for
                                           ' the message text.
                                           texts.Add(String.Join(" ", f.Controls.Cast(Of Control).Select(Function(c) c.Text)) & " " & Field(f, "msgbox_text"))
                                           ' The first box gets pResult, later ones get pNext when
                                           ' given; e.g. Yes then No answers a save prompt Yes and
                                           ' the following overwrite prompt No.
                                           f.DialogResult = If(texts.Count > 1 AndAlso pNext <> DialogResult.None, pNext, pResult)
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            pAction()
        Finally
            ' Stopped in Finally even when pAction throws, so it cannot answer boxes raised by
            ' later tests.
            timer.Stop()
            timer.Dispose()
        End Try
        Return texts
    End Function

    ''' <summary>調査画面を開く（pFolder が空なら新規）</summary>
    Function OpenSurvey(ByVal pType As clsConst.InputType, Optional ByVal pFolder As String = "") As frmInfo
        Dim main As New frmMain
        ' frmMain is only created and passed to frmInfo; it is never shown here.
        Dim info As New frmInfo(main, pType, pFolder)
        info.Show()
        Return info
    End Function

    Function Section(ByVal pInfo As frmInfo, ByVal pKey As String) As cldBase
        ' Reads frmInfo's private frmList dictionary; an unknown key throws KeyNotFoundException.
        Return DirectCast(Field(pInfo, "frmList"), Dictionary(Of String, Form))(pKey)
    End Function

    ''' <summary>左の一覧で pKey の行を選ぶ</summary>
    Sub SelectRow(ByVal pInfo As frmInfo, ByVal pKey As String)
        Dim grid = Ctl(Of DataGridView)(pInfo, "DgvCheckList")
        ' Matches the first cell's text, and First throws when no row has that key.
        Dim row = grid.Rows.Cast(Of DataGridViewRow).First(Function(r) r.Cells(0).Value.ToString = pKey).Index
        ' Calls the private click handler directly, so row selection runs without a real mouse
        ' event.
        Call_(pInfo, "DgvCheckList_CellClick", grid, New DataGridViewCellEventArgs(0, row))
    End Sub

    ''' <summary>保存して保存先のフォルダを返す</summary>
    Function Save(ByVal pInfo As frmInfo) As String
        ' Answers Yes to every box during the save; the SaveFolder field returned stays empty when
        ' the save is refused.
        Answer(DialogResult.Yes, Sub() Call_(pInfo, "btnSave_Click", Nothing, EventArgs.Empty))
        Return Field(pInfo, "SaveFolder")
    End Function

    ''' <summary>建物名称 pName の保存先を空にする</summary>
    Function CleanSave(ByVal pName As String) As String
        ' Builds the same path frmMain uses for saved surveys: SaveFolder, then "SAVE", then the
        ' building name.
        Dim folder = Path.Combine(New clsConfig().Load.FolderInfo.SaveFolder, "SAVE", pName)
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Return folder
    End Function

End Module
