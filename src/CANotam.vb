Public Class CANotam

    ' The AWWS NOTAM browser window. The form page is filled in; the bulletin is saved once.
    Public Sub WebBrowser1_DocumentCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted

        If Form1.WhoCallsCANotam = "CANotam" Then
            CA.AutoCompleteCAnotamBriefing()
        ElseIf Form1.WhoCallsCANotam = "CANotamBulletin" Then
            Form1.RawStringCANotam = Form1.CANotamForm.WebBrowser1.DocumentText
            ' SaveDoc is cleared so that a later page in the shown window saves nothing more.
            If Form1.SaveDoc Then
                CA.NOTAM2EFBtxt()
                CA.NOTAM2EFBhtm()
                Form1.SaveDoc = False
            End If
            Form1.CANotamForm.Show()
        End If

    End Sub

End Class
