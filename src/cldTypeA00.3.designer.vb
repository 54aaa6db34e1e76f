Partial Class cldTypeA00
    Inherits PM_HIP.cldBase

End Class
