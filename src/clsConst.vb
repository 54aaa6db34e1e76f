''' <summary>
''' 共通定数
''' </summary>
Public Class clsConst

    ''' <summary>調査の種類（A:共同住宅等の様式 / B:戸建住宅等の様式）</summary>
    Public Enum InputType
        A
        B
    End Enum

End Class
