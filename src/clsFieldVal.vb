Public Class clsFieldVal
End Class
