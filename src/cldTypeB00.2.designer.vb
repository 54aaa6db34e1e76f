Partial Public Class cldTypeB00
    Inherits cldBase

End Class
