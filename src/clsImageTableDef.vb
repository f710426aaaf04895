' Groups the layout of an image grid: row and column counts, a panel name, the HtmlTable that
' shows it and the Collection of images placed in it. The counts start at 0 and the rest at
' Nothing until set.
Option Strict Off
Option Explicit On

imports System.Web.UI.HtmlControls
Public Class clsImageTableDef
    
    Private g_Rows As Integer = 0
    Private g_Cols As Integer = 0
    Private g_Panel As String = Nothing
    ''' <summary>
    ''' The table and collection are held by reference, so changes made through one holder are seen
    ''' by all.
    ''' </summary>
    Private g_ImageTable As HtmlTable = Nothing
    Private g_ImageCollection As Collection = Nothing

    Public Property Rows() As Integer
        Get
            Rows = g_Rows
        End Get
        Set(ByVal Value As Integer)
            g_Rows = Value
        End Set
    End Property

    Public Property Cols() As Integer
        Get
            Cols = g_Cols
        End Get
        Set(ByVal Value As Integer)
            g_Cols = Value
        End Set
    End Property

    Public Property Panel() As String
        Get
            Panel = g_Panel
        End Get
        Set(ByVal Value As String)
            g_Panel = Value
        End Set
    End Property

    Public Property ImageTable() As HtmlTable
        Get
            ImageTable = g_ImageTable
        End Get
        Set(ByVal Value As HtmlTable)
            g_ImageTable = Value
        End Set
    End Property

    Public Property ImageCollection() As Collection
        Get
            ImageCollection = g_ImageCollection
        End Get
        Set(ByVal Value As Collection)
            g_ImageCollection = Value
        End Set
    End Property

End Class
