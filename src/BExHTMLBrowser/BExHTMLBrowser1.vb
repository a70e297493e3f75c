Namespace BExHTMLBrowser
''' <summary>
''' The browser control. Mono's WebBrowser has no page engine on these machines, so pages are not
''' rendered there.
''' </summary>
Public Class BExHTMLBrowser1
    Inherits WebBrowser
End Class
End Namespace
