Public Class clsDataFilter
End Class
