Public Class clsDBList
End Class
