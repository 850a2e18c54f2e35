' A button that, when clicked, opens NavigateUrl in a new browser window sized and placed by
' WHeight, WWidth, WTop and WLeft. The click posts back, base Click handlers run, then a script
' calling window.open is written straight into the response. An empty or unset URL writes nothing.
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

<DefaultProperty("Text"), _
ToolboxData("<{0}:OpenWeb runat=server></{0}:OpenWeb>")> _
Public Class OpenWeb
    Inherits Web.UI.WebControls.Button

    Dim mNavigateUrl As String

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' 新窗口打开地址。
    ''' </summary>
    Property NavigateUrl() As String
        Get
            Return mNavigateUrl
        End Get
        Set(ByVal Value As String)
            mNavigateUrl = Value
        End Set
    End Property
    ''' <summary>
    ''' The four geometry fields default to 100, and window.open reads these feature values as
    ''' pixels.
    ''' </summary>
    Dim mWHeight As Integer = 100
    ''' <summary>
    ''' 新窗口的高度。
    ''' </summary>
    Property WHeight() As Integer
        Get
            Return mWHeight
        End Get
        Set(ByVal Value As Integer)
            mWHeight = Value
        End Set
    End Property
    Dim mWWidth As Integer = 100
    ''' <summary>
    ''' 新窗口的宽度。
    ''' </summary>
    Property WWidth() As Integer
        Get
            Return mWWidth
        End Get
        Set(ByVal Value As Integer)
            mWWidth = Value
        End Set
    End Property
    Dim mWTop As Integer = 100
    ''' <summary>
    ''' 新窗口的上边距。
    ''' </summary>
    Property WTop() As Integer
        Get
            Return mWTop
        End Get
        Set(ByVal Value As Integer)
            mWTop = Value
        End Set
    End Property
    Dim mWLeft As Integer = 100
    ''' <summary>
    ''' 新窗口的左边距。
    ''' </summary>
    Property WLeft() As Integer
        Get
            Return mWLeft
        End Get
        Set(ByVal Value As Integer)
            mWLeft = Value
        End Set
    End Property
    ''' <summary>
    ''' Delegates unchanged, so the markup is that of an ordinary button.
    ''' </summary>
    Protected Overrides Sub Render(ByVal output As HtmlTextWriter)
        MyBase.Render(output)
    End Sub
    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        ' With the default values this builds 'height=100,width=100,left=100,top=100', quotes
        ' included, as the third window.open argument.
        Dim features As String = "'height=" & WHeight.ToString & ",width=" & WWidth.ToString & ",left=" & WLeft.ToString & ",top=" & WTop.ToString & "'"
        ' Click handlers run here, after features was built, so a handler can still change
        ' NavigateUrl but not the window geometry.
        MyBase.OnClick(e)
        ' In VB, Nothing = "" is True, so a URL that was never set also skips the script.
        If NavigateUrl = "" Then Exit Sub
        Dim s As String = ""
        s &= "<script language=javascript>"
        s &= "window.open('" & NavigateUrl & "','',"
        s &= features & ");"
        s &= "</script>"
        ' This is written during postback event handling, so it lands ahead of the page's rendered
        ' markup.
        Page.Response.Write(s)
    End Sub
End Class
