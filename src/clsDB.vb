Public Class clsDB
End Class
