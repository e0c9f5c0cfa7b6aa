Public Class Form10

    ' The second browser window. It carries the NAIPS briefing pages once Form8 has logged on.
    Public Sub WebBrowser1_DocumentCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted

        Form1.RawString = Form1.Browsa2.WebBrowser1.DocumentText

        If Form1.WhoCallsBrowsa2 = "NAIPSLocation" Then
            Form3.AutoCompleteLocationBriefing()
        ElseIf Form1.WhoCallsBrowsa2 = "NAIPSArea" Then
            Form3.AutoCompleteAreaBriefing()
        ElseIf Form1.WhoCallsBrowsa2 = "NAIPSBriefing" Or Form1.WhoCallsBrowsa2 = "NAIPSAreaBriefingResults" Then
            Form3.NAIPSBriefing2EFB()
            Form1.Browsa2.Show()
        End If

    End Sub

End Class
