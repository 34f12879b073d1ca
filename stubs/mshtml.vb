' Stand-in for mshtml, the browser's document interfaces. Declarations only: only the web view that
' Outlook hosts hands these in, and there is none here.
Namespace mshtml

    Public Interface IHTMLWindow2
        ReadOnly Property document As IHTMLDocument2
        ReadOnly Property navigator As IOmNavigator
        Function execScript(code As String, language As String) As Object
        Sub navigate(url As String)
    End Interface

    Public Interface IHTMLDocument2
        ReadOnly Property parentWindow As IHTMLWindow2
        ReadOnly Property url As String
        ReadOnly Property readyState As String
        ReadOnly Property Script As Object
    End Interface

    Public Interface IOmNavigator
        ReadOnly Property browserLanguage As String
    End Interface

End Namespace
