' 印刷画面。調査データの基本情報と、調査の種類(A/B)の各部位の調査結果・備考を印刷プレビューに表示し、
' [印刷] でプリンタに送ります。1 ページに入らない行は次のページに続けます。
Imports System.Drawing.Printing

''' <summary>
''' 印刷画面
''' </summary>
Public Class frmPrint
    Inherits Form

    ''' <summary>
    ''' Indexed by InspectionPart.Result; the constructor maps any value outside 0 to 4 to index 0.
    ''' </summary>
    Private Shared ReadOnly ResultText As String() = {"未選択", "該当あり", "該当なし", "調査できなかった", "対象部位なし"}

    ''' <summary>印刷する行</summary>
    Public ReadOnly Lines As New List(Of String)
    ''' <summary>
    ''' Index of the next line to draw; it carries over between PrintPage calls, so each page
    ''' resumes where the previous one stopped.
    ''' </summary>
    Private m_Line As Integer

    Friend WithEvents Document As New PrintDocument
    Friend WithEvents btnPrint As New Button With {.Text = "印刷", .Dock = DockStyle.Top, .Height = 32}
    Friend WithEvents Preview As New PrintPreviewControl With {.Dock = DockStyle.Fill, .Zoom = 0.75}

    Public Sub New(ByVal pData As Inspection)
        Text = "印刷"
        ClientSize = New Size(700, 800)
        Controls.AddRange(New Control() {Preview, btnPrint})

        ' A null Info is replaced by an empty InspectionInfo so the header lines can still be
        ' built.
        Dim info = If(pData.Info, New InspectionInfo)
        Lines.Add("既存住宅状況調査　様式" & info.Construction.ToString)
        Lines.Add("建物名称：" & info.TatemonoName)
        Lines.Add("所在地：" & info.Location)
        Lines.Add("マンション名：" & info.MansionName & "　" & info.RoomNo)
        Lines.Add("調査日：" & info.InspectionDate & "　" & info.HourFrom & ":" & info.MinuteFrom & "～" & info.HourTo & ":" & info.MinuteTo & "　天候：" & info.Weather)
        Lines.Add("調査依頼主：" & info.TyousaIrainushi & "　立会者：" & info.TyousaTachiaisya)
        Lines.Add("調査者：" & info.EngineerName & "　" & info.OfficeName)
        Lines.Add("書類：" & info.DocumentName)
        Lines.Add(String.Empty)
        ' Picks by reflection the Inspection properties whose names begin with the type letter,
        ' e.g. "B19" for type B, so parts of the other type are skipped and lines follow the order
        ' GetProperties returns.
        For Each prop In GetType(Inspection).GetProperties().Where(Function(p) p.Name.StartsWith(info.Construction.ToString))
            Dim part As InspectionPart = prop.GetValue(pData, Nothing)
            If part Is Nothing Then Continue For
            ' Example: Result 3 prints "調査できなかった", and Result 7 falls back to "未選択".
            Lines.Add(prop.Name & "：" & ResultText(If(part.Result >= 0 And part.Result <= 4, part.Result, 0)) & "　" & part.Remarks)
        Next
        Preview.Document = Document
    End Sub

    Private Sub Document_BeginPrint(sender As Object, e As PrintEventArgs) Handles Document.BeginPrint
        ' Reset at the start of each print job, so the preview and a later real print both begin
        ' at the first line.
        m_Line = 0
    End Sub

    Private Sub Document_PrintPage(sender As Object, e As PrintPageEventArgs) Handles Document.PrintPage
        Using font As New Font("MS Gothic", 10)
            Dim y As Single = e.MarginBounds.Top
            ' A line is drawn only if its whole height fits above the bottom margin; the rest go
            ' to the next page.
            While m_Line < Lines.Count AndAlso y + font.GetHeight(e.Graphics) <= e.MarginBounds.Bottom
                e.Graphics.DrawString(Lines(m_Line), font, Brushes.Black, e.MarginBounds.Left, y)
                y += font.GetHeight(e.Graphics)
                m_Line += 1
            End While
        End Using
        ' Asks for another page while lines remain.
        e.HasMorePages = m_Line < Lines.Count
    End Sub

    Private Sub btnPrint_Click(sender As Object, e As EventArgs) Handles btnPrint.Click
        Using dlg As New PrintDialog With {.Document = Document}
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                ' StandardPrintController sends the pages without showing a status dialog.
                Document.PrintController = New StandardPrintController
                Document.Print()
            End If
        End Using
    End Sub

End Class
