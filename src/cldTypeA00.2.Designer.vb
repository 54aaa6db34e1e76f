Partial Class cldTypeA00
    Inherits cldBase

End Class
