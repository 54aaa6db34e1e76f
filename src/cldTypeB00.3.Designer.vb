Partial Class cldTypeB00
    Inherits PM_HIP.cldBase

End Class
