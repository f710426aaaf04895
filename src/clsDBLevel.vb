Public Class clsDBLevel
End Class
