Partial Public Class ValrefenPropertyGrid

End Class
