Public Class CAMet

    ' The AWWS METAR/TAF browser window. The form page is filled in; the bulletin is saved once.
    Public Sub WebBrowser1_DocumentCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted

        If Form1.WhoCallsCAMet = "CAMetar" Then
            CA.AutoCompleteCAMetarBriefing()
        ElseIf Form1.WhoCallsCAMet = "CAMetarBulletin" Then
            Form1.RawStringCAMet = Form1.CAMetForm.WebBrowser1.DocumentText
            ' SaveDoc is cleared so that a later page in the shown window saves nothing more.
            If Form1.SaveDoc Then
                CA.Met2EFB()
                Form1.SaveDoc = False
            End If
            Form1.CAMetForm.Show()
        End If

    End Sub

End Class
