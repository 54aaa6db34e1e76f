' Turns an Inspection into UTF-8 XML and back with XmlSerializer. Load returns a freshly built
' Inspection or throws, and Save replaces the whole file at pPath.
Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' 保存ファイル(SAVE.xml)の読み書き
''' </summary>
Public Class clsSaveFile

    ''' <summary>
    ''' 保存ファイルを読み込む。ファイルが無い・壊れている場合は例外になります。
    ''' </summary>
    Public Function Load(ByVal pPath As String) As Inspection
        Dim serializer As New XmlSerializer(GetType(Inspection))
        Using sr As New StreamReader(pPath, System.Text.Encoding.UTF8)
            Return DirectCast(serializer.Deserialize(sr), Inspection)
        End Using
    End Function

    ''' <summary>
    ''' 保存ファイルを書き込む
    ''' </summary>
    Public Sub Save(ByVal pPath As String, ByVal pData As Inspection)
        Dim serializer As New XmlSerializer(GetType(Inspection))
        ' Passing False for append truncates any existing file before writing.
        Using sw As New StreamWriter(pPath, False, System.Text.Encoding.UTF8)
            serializer.Serialize(sw, pData)
        End Using
    End Sub

End Class
