''' <summary>
''' Base of the pages: shows messages in the page's lblError.
''' </summary>
Public Class clsBasePage
    Inherits System.Web.UI.Page
End Class
