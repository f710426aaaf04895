Public Class clsFieldValList
End Class
