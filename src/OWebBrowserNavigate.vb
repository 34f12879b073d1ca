Partial Public Class OWebBrowser
    ''' <summary>
    ''' Sends the web view that getHtmlWindowObject finds to the given address.
    ''' </summary>
    Private Sub NavigateToWebPageInternal(ByVal url As String)
        Dim htmlWindow2 As mshtml.IHTMLWindow2 = getHtmlWindowObject()
        Try
            htmlWindow2.navigate(url)
        Finally
            System.Runtime.InteropServices.Marshal.ReleaseComObject(htmlWindow2)
        End Try
    End Sub
End Class
