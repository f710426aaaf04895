Public Class clsDataFilterList
End Class
