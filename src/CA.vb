Imports System.Net
Imports System.IO
Imports Microsoft.VisualBasic.FileIO

Public Class CA

    Public COPAStr As String            'URL on the COPA server to get the "Place to Fly" entry using current Airport ID
    Public ButtText As String           'temporary variable used to save the button text
    Public CommandStr As String         'used in the URL when opening the airport web sites
    Public COPAIndex As String          ' file path + name for the local copa index file (C:\Documents and Settings\FLT_Info\copaindex)
    Public COPAIndexName As String      'last part of the local copa index file path (copaindex)
    Public TmpCOPAIndex As String       ' file path + name for a temporary copa index file  (C:\Documents and Settings\FLT_Info\tmpcopaindex)
    Public TmpCOPAIndexName As String   'last part of the temporary local copa index file path (tmpcopaindex)
    Public UserAirportNum As String     'Numeric part of the Airport ID used in the COPA "place to fly" URL (i.e.the 695 part of CPH2-695
    Public UserAirportProv As String    ' 'CPH2' part of the Airport ID used in the COPA "place to fly" URL

    Dim ListIndex As Integer
    Dim COPAIndexFileCurrent As Boolean 'TRUE, if file has last modified date < 24 hrs 
    Dim CAIDFound As Boolean            'TRUE when Searched or command line Airport ID found in COPAIndex
    Dim CAIndexInMemory As Boolean      'TRUE, if airport index is currently loaded in memory
    Dim SelUserAirportID As Form4       ' instance of the form to select a duplicate Airport ID
    Dim EnterUserAirportID As Form6     ' instance of the form to enter new Airport ID

    Public Sub CA_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        CenterToParent()

        '******************************
        ' for COPA processing
        ' set file path + name & web page URL
        COPAIndexName = "copaindex"
        ' IndexPath is joined without a separator, so it must already end in one.
        COPAIndex = Form1.IndexPath + COPAIndexName

        CAIndexInMemory = False
        '******************************
        Form1.CAnotamURL = "http://www.flightplanning.navcanada.ca/cgi-bin/CreePage.pl?Langue=anglais&NoSession=NS_Inconnu&Page=Fore-obs%2Fnotam&TypeDoc=html"
        Form1.CAmetarURL = "http://www.flightplanning.navcanada.ca/cgi-bin/CreePage.pl?Langue=anglais&NoSession=NS_Inconnu&Page=Fore-obs%2Fmetar-taf-map&TypeDoc=html"

        COPAIndexFileCurrent = False
        Form1.SaveDoc = True

        TmpCOPAIndexName = "tmpcopaindex"
        TmpCOPAIndex = Form1.IndexPath + TmpCOPAIndexName

        ' vbCr splits the button text over two lines.
        Button1.Text = "COPA" + vbCr + "'Places to Fly'"

        ' check if command line start 
        If Form1.CommandLineStart = True Then
            ' change "Search" to reflect the current Airport ID
            ' Set the form title to the current Airport ID
            Me.Text = Form1.AirportID + " " + Form1.PFMSAirportName
            Button1.Text = "COPA 'Places to Fly' for " + Form1.AirportID
            Button2.Text = "AWWS NOTAM for " + Form1.AirportID
            Button4.Text = "AWWS METAR/TAF for " + Form1.AirportID
            ' "????" means no web page is known, and Button5 stays disabled.
            If Form1.AirportURL <> "????" Then
                Button5.Text = "Web page for " + Form1.AirportID
                Button5.Enabled = True
            End If
        End If

        ' A currency of 0 is treated as not current, the same as 24 or more.
        If Not Form1.GetFileCurrency(COPAIndex) = 0 And Form1.GetFileCurrency(COPAIndex) < 24 Then
            COPAIndexFileCurrent = True
        End If
    End Sub

    Public Sub CA_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Resets a wait cursor that may have been left on when the form closes.
        Me.Cursor = Cursors.Default
    End Sub

    Public Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Form1.SaveDoc = True

        'Exit if the local copa index cannot be obtained (either by loading from disk or downloading)
        If Not CAIndexInMemory Then

            ' get current copa index if file is not current 
            If COPAIndexFileCurrent = True Then
                LoadCOPAIndex()
            Else
                ' The text is saved and restored around the download. Refresh repaints the button,
                ' because the download blocks the UI thread.
                ButtText = Button1.Text
                ' verifying or building message for the button
                If Form1.CommandLineStart = True Then
                    Button1.Text = "Verifying Availability"
                Else
                    Button1.Text = "Building Airport Index"
                End If
                Button1.Refresh()
                GetCurrentCOPAIndex()
                Button1.Text = ButtText
                Button1.Refresh()
            End If
            ' Checked again because loading or downloading may have failed. Those routines already
            ' show their own message.
            If Not CAIndexInMemory Then
                Exit Sub
            End If
        End If

        ' ask User for airport if not a command line start
        If Not Form1.CommandLineStart Then
            Form1.WhoCallsForm4 = "COPA"
            SelUserAirportID = New Form4
            SelUserAirportID.ShowDialog()
        End If
        Me.Cursor = Cursors.WaitCursor

        ' check if the Airport ID in the Copa Index.
        CAIDFound = False
        ' With an empty Airport ID, the lookup is skipped, CAIDFound stays False, and no "not in"
        ' message is shown.
        If Not Form1.AirportID = "" Then
            ValidateIDAgainstCOPAIndex()
        End If

        Me.Cursor = Cursors.Default

        ' if CA Airport ID found then 
        ' show COPA "Places to Fly" entry
        If CAIDFound = True Then

            ' The province and number come from the matched index row.
            COPAStr = "http://archive.copanational.org/PlacesToFly/airport_view.php?pr_id=" + UserAirportProv + "&ap_id=" + UserAirportNum
            Me.Cursor = Cursors.WaitCursor

            Try
                Form1.WhoCallsBrowsa = "COPA"
                Form1.Browsa = New Form8
                ' set Airport "Places To Fly" URL
                Form1.Browsa.WebBrowser1.Url = New Uri(COPAStr)
                Form1.Browsa.WebBrowser1.Refresh()
                Form1.Browsa.Text = "Obtaining COPA 'Places to Fly' entry for " + Form1.AIPAirportName
                Form1.Browsa.Show()
            Catch ex As Exception
                MsgBox("Unable to access COPA 'Places to Fly'.", , "EFB Document Manager")
                Exit Sub
            End Try
            Me.Cursor = Cursors.Default
        Else
            If Not Form1.AirportID = "" Then
                MsgBox(Form1.AirportID + " is not in the COPA 'Places to Fly'.", , "EFB Document Manager")
            End If
        End If
    End Sub

    Public Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Me.Cursor = Cursors.Default
        Close()
    End Sub
    Public Sub COPA2EFB()

        Me.Cursor = Cursors.WaitCursor
        Try
            ' "NOID" prompts for an ID. An empty entry cancels the save.
            If Form1.AirportID = "NOID" Then
                ' not in the Location index in the config file
                ' ask User for airport.
                Form1.WhoCallsForm6 = "COPA"
                EnterUserAirportID = New Form6
                EnterUserAirportID.Text = "Enter Airport ID"
                EnterUserAirportID.ShowDialog()
                If Form1.AirportID = "" Then
                    Me.Cursor = Cursors.Default
                    Exit Sub
                End If
            End If
            Dim P1, P2 As Integer
            Form1.SetupEFBAirportPath()

            Form1.EFBDocname = Form1.AirportID + "_COPA.htm"
            ' Every write below appends, so any earlier file with this name is removed first to
            ' keep it from being added to.
            If My.Computer.FileSystem.FileExists(Form1.AirportPath + Form1.EFBDocname) Then
                Kill(Form1.AirportPath + Form1.EFBDocname)
            End If

            P1 = 1
            P2 = InStr(P1, Form1.RawString, "<p><a href=", CompareMethod.Binary)
            ' Mid(s, P1, P2 - P1) copies from P1 up to the marker at P2, without the marker. If a
            ' marker is missing, the start or length becomes invalid, Mid raises, and the Catch
            ' shows the message.
            My.Computer.FileSystem.WriteAllText(Form1.AirportPath + Form1.EFBDocname, Mid(Form1.RawString, P1, P2 - P1), True)

            ' The three slices keep the page top, the table block up to "<p>Help us keep", and the
            ' closing tags, and drop everything in between.
            P1 = InStr(P2, Form1.RawString, "<table width=""600", CompareMethod.Binary)
            P2 = InStr(P1, Form1.RawString, "<p>Help us keep", CompareMethod.Binary)
            My.Computer.FileSystem.WriteAllText(Form1.AirportPath + Form1.EFBDocname, Mid(Form1.RawString, P1, P2 - P1), True)

            P1 = InStr(P2, Form1.RawString, "</body>", CompareMethod.Binary)
            P2 = InStr(P1, Form1.RawString, "</html>", CompareMethod.Binary) + 7
            ' The +7 is the length of "</html>", so that tag is included in the last slice.
            My.Computer.FileSystem.WriteAllText(Form1.AirportPath + Form1.EFBDocname, Mid(Form1.RawString, P1, P2 - P1), True)
        Catch ex As Exception
            MsgBox("Could not add the document to the EFB.", , "EFB Document Manager")
            Exit Sub
        End Try
        Me.Cursor = Cursors.Default
    End Sub
    Public Sub GetCurrentCOPAIndex()

        ' create new web client instance
        Dim client As New System.Net.WebClient
        Me.Cursor = Cursors.WaitCursor

        ' if current copa index exists then rename the old file to temporary file
        If My.Computer.FileSystem.FileExists(COPAIndex) Then
            ' RenameFile takes only the new name, not a path, so the old index becomes the
            ' temporary file in the same folder. It stays there as a fallback if the download
            ' fails.
            My.Computer.FileSystem.RenameFile(COPAIndex, TmpCOPAIndexName)
        End If

        ' download file from the server by giving the current server path, the file name and the local path 
        ' where to save it to (creates a new file) 
        Try
            ' A failed download is not reported here. The file checks below decide between the new
            ' index, the previous one, or the error message.
            client.DownloadFile(Form1.PFMSServerPath + "COPA_ARPT.txt", COPAIndex)
        Catch
            client.Dispose()
        End Try

        ' make sure the downloaded file exists, else use the previous file
        client.Dispose()
        ' When the new index exists, the fallback copy is no longer needed.
        If My.Computer.FileSystem.FileExists(COPAIndex) Then
            If My.Computer.FileSystem.FileExists(TmpCOPAIndex) Then
                Kill(TmpCOPAIndex)
            End If
            LoadCOPAIndex()
        ElseIf My.Computer.FileSystem.FileExists(TmpCOPAIndex) Then
            ' If no new index was downloaded, the previous index is restored under its normal name
            ' and loaded.
            My.Computer.FileSystem.RenameFile(TmpCOPAIndex, COPAIndexName)
            LoadCOPAIndex()
        Else
            MsgBox("Could not obtain the COPA airport index.", , "EFB Document Manager")
            Me.Cursor = Cursors.Default
            Exit Sub
        End If
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Loads the tab-separated index into Form1.COPAAirportList. Columns are: 0 location code
    ''' (trimmed, uppercased), 1 airport name, 2 province part, 3 airport number.
    ''' </summary>
    Public Sub LoadCOPAIndex()

        Dim i As Integer

        ' clear current copa index from memory
        For i = 0 To 2000
            Form1.COPAAirportList(i, 0) = ""
            Form1.COPAAirportList(i, 1) = ""
            Form1.COPAAirportList(i, 2) = ""
            Form1.COPAAirportList(i, 3) = ""
        Next

        CAIndexInMemory = False

        Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(COPAIndex)

            MyReader.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.Delimited
            MyReader.SetDelimiters(vbTab)
            Dim currentRow As String()

            ' loop through all rows and insert the four columns (Location code, airport name,
            ' province and airport number) into a list.

            ListIndex = 0
            Try
                Do While Not MyReader.EndOfData
                    ' Filling starts at row 1, and row 0 stays empty. ValidateIDAgainstCOPAIndex
                    ' also starts at row 1.
                    ListIndex = ListIndex + 1
                    ' A row with fewer than four fields raises. The whole index is then marked as
                    ' not in memory.
                    currentRow = MyReader.ReadFields()
                    Form1.COPAAirportList(ListIndex, 0) = UCase(Trim(currentRow(0)))
                    Form1.COPAAirportList(ListIndex, 1) = Trim(currentRow(1))
                    Form1.COPAAirportList(ListIndex, 2) = Trim(currentRow(2))
                    Form1.COPAAirportList(ListIndex, 3) = Trim(currentRow(3))
                Loop
                CAIndexInMemory = True

            Catch ex As Exception
                CAIndexInMemory = False
                MsgBox("Error processing COPA airport index.", , "EFB Document Manager")

            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Scans from row 1 until a match or an empty code. The first matching row wins. A command-line
    ''' start matches on the code alone; otherwise the airport name in column 1 must also equal
    ''' AIPAirportName.
    ''' </summary>
    Public Sub ValidateIDAgainstCOPAIndex()

        CAIDFound = False
        ListIndex = 1
        Do Until (CAIDFound Or Form1.COPAAirportList(ListIndex, 0) = "")

            If Form1.CommandLineStart = True Then
                If Form1.AirportID = Form1.COPAAirportList(ListIndex, 0) Then
                    CAIDFound = True
                    UserAirportProv = Form1.COPAAirportList(ListIndex, 2)
                    UserAirportNum = Form1.COPAAirportList(ListIndex, 3)
                End If
            Else
                If Form1.AirportID = Form1.COPAAirportList(ListIndex, 0) And Form1.AIPAirportName = Form1.COPAAirportList(ListIndex, 1) Then
                    CAIDFound = True
                    UserAirportProv = Form1.COPAAirportList(ListIndex, 2)
                    UserAirportNum = Form1.COPAAirportList(ListIndex, 3)
                End If
            End If

            ListIndex = ListIndex + 1
        Loop
    End Sub

    Public Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click

        Try
            For Each Web As Object In Form1.AirportWeb
                ' Each entry is quoted and opened with Process.Start. The first failure stops the
                ' remaining entries.
                CommandStr = ControlChars.Quote & Web & ControlChars.Quote
                Process.Start(CommandStr)
            Next
        Catch ex As Exception
            MsgBox("Unable to open " + Form1.AirportID + " Web page" + vbCr + "(" & CommandStr.Trim(ControlChars.Quote) & ")", , "EFB Document Manager")
            Exit Sub

        End Try
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        Me.Cursor = Cursors.WaitCursor

        Form1.SaveDoc = True

        ' enter airport id if the the form is started from the FLT_Info.exe.lnk
        If Form1.CommandLineStart = False Then
            Form1.WhoCallsForm6 = "CABrief"
            Form1.EnterUserAirportID = New Form6
            Form1.EnterUserAirportID.Text = "Enter Location ID"
            Form1.EnterUserAirportID.ShowDialog()
        End If
        ' if AirportID = "" return
        If Form1.AirportID = "" Then
            Me.Cursor = Cursors.Default
            Exit Sub
        End If

        Try
            Form1.WhoCallsCANotam = "CANotam"
            Form1.CANotamForm = New CANotam
            Form1.CANotamForm.WebBrowser1.Url = New Uri(Form1.CAnotamURL)
            Form1.CANotamForm.Width = 800
            Form1.CANotamForm.Height = 900
            ' The form stays hidden while its browser loads the AWWS page. The briefing is then
            ' filled in through AutoCompleteCAnotamBriefing.
            Form1.CANotamForm.Hide()
        Catch ex As Exception
            MsgBox("Unable to access AWWS at this time", , "EFB Document Manager")
            End
        End Try

        Me.Cursor = Cursors.Default
    End Sub

    Public Sub AutoCompleteCAnotamBriefing()

        Dim collection As HtmlElementCollection
        Dim attribute As String
        Dim element As HtmlElement

        Try

            Dim sVal As String
            Dim el As HtmlElement

            ' enter airportid
            collection = Form1.CANotamForm.WebBrowser1.Document.GetElementsByTagName("input")

            ' The station must be entered and the options clicked before "get-bulletin" submits
            ' the form.
            For Each element In collection
                attribute = element.GetAttribute("name")
                If attribute = "Stations" Then
                    element.SetAttribute("Value", Form1.AirportID)
                End If
            Next

            ' click request option
            collection = Form1.CANotamForm.WebBrowser1.Document.GetElementsByTagName("Input")
            For Each element In collection
                sVal = element.GetAttribute("name")

                If sVal = "ni_File" Then
                    element.InvokeMember("click")
                End If
            Next

            ' click Bulletin request option
            collection = Form1.CANotamForm.WebBrowser1.Document.GetElementsByTagName("Input")
            For Each el In collection
                sVal = el.GetAttribute("name")

                If sVal = "ni_FIR" Then
                    el.InvokeMember("click")
                End If
            Next

            ' click Bulletin get-bulletin
            Form1.WhoCallsCANotam = "CANotamBulletin"
            collection = Form1.CANotamForm.WebBrowser1.Document.GetElementsByTagName("Input")
            Dim input As HtmlElement
            For Each input In collection
                If input.GetAttribute("name").Equals("get-bulletin") Then
                    input.InvokeMember("click")
                End If
            Next

        Catch ex As Exception
            MsgBox("Unable to access AWWS NOTAM at this time.", , "EFB Document Manager")
            End

        End Try

    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

        ' The choice is stored before any dialog opens, so AutoCompleteCAMetarBriefing can read it
        ' after the page loads.
        Form1.StandardLangisChecked = RadioButton1.Checked
        Me.Cursor = Cursors.WaitCursor

        Form1.SaveDoc = True

        ' enter airport id if the the form is started from the FLT_Info.exe.lnk
        If Form1.CommandLineStart = False Then
            Form1.WhoCallsForm6 = "CABrief"
            Form1.EnterUserAirportID = New Form6
            Form1.EnterUserAirportID.Text = "Enter Location ID"
            Form1.EnterUserAirportID.ShowDialog()
        End If
        ' if AirportID = "" return
        If Form1.AirportID = "" Then
            Me.Cursor = Cursors.Default
            Exit Sub
        End If

        Try
            Form1.WhoCallsCAMet = "CAMetar"
            Form1.CAMetForm = New CAMet
            Form1.CAMetForm.WebBrowser1.Url = New Uri(Form1.CAmetarURL)
            Form1.CAMetForm.Width = 800
            Form1.CAMetForm.Height = 900
            Form1.CAMetForm.Hide()

        Catch ex As Exception
            MsgBox("Unable to access AWWS at this time", , "EFB Document Manager")
            End
        End Try
        Me.Cursor = Cursors.Default
    End Sub
    Public Sub AutoCompleteCAMetarBriefing()

        Dim collection As HtmlElementCollection
        Dim attribute As String
        Dim element As HtmlElement
        Try

            Dim sVal As String
            Dim el As HtmlElement

            ' enter airportid
            collection = Form1.CAMetForm.WebBrowser1.Document.GetElementsByTagName("input")

            For Each element In collection
                attribute = element.GetAttribute("name")
                If attribute = "Stations" Then
                    element.SetAttribute("Value", Form1.AirportID)
                End If
            Next

            ' Only the "plain" choice clicks the input whose value is "dcd". "standard" leaves the
            ' page default.
            If Not Form1.StandardLangisChecked Then
                ' click none down-N/A option
                collection = Form1.CAMetForm.WebBrowser1.Document.GetElementsByTagName("Input")
                For Each el In collection
                    sVal = el.GetAttribute("value")

                    If sVal = "dcd" Then
                        el.InvokeMember("click")
                    End If
                Next
            End If

            ' click Bulletin get-metar-taf
            Form1.WhoCallsCAMet = "CAMetarBulletin"
            collection = Form1.CAMetForm.WebBrowser1.Document.GetElementsByTagName("Input")
            Dim input As HtmlElement
            For Each input In collection
                If input.GetAttribute("name").Equals("get-metar-taf") Then
                    input.InvokeMember("click")
                End If
            Next

        Catch ex As Exception
            MsgBox("Unable to access AWWS METAR/TAF at this time.", , "EFB Document Manager")
            End

        End Try

    End Sub
    Public Sub NOTAM2EFBtxt()

        Me.Cursor = Cursors.WaitCursor

        Try
            Dim P1, P2 As Integer
            Dim NotamStr, DocnameStr, DocPath As String
            ' The +1 starts the second search one character into the first "&nbsp;&nbsp;", so it
            ' finds the next occurrence rather than the same one.
            P1 = InStr(1, Form1.RawStringCANotam, "&nbsp;&nbsp;", CompareMethod.Binary) + 1
            P1 = InStr(P1, Form1.RawStringCANotam, "&nbsp;&nbsp;", CompareMethod.Binary) + 15
            P2 = InStr(P1, Form1.RawStringCANotam, "<!-- #EndEditable -->", CompareMethod.Binary)
            NotamStr = Mid(Form1.RawStringCANotam, P1, P2 - P1)
            NotamStr = Replace(NotamStr, vbLf, vbCrLf)

            Form1.SetupEFBAirportPath()

            ' Dir returns only the first matching name, or "" if none. With "" the path is the
            ' folder itself, FileExists is False for it, and nothing is deleted.
            DocPath = Form1.AirportPath + Dir(Form1.AirportPath + Form1.AirportID + "_NOTAM Bulletin*.txt")
            If My.Computer.FileSystem.FileExists(DocPath) Then
                My.Computer.FileSystem.DeleteFile(DocPath)
            End If
            ' The file name carries the UTC day as 8 digits. The heading written below carries 12
            ' digits, down to the minute.
            Dim MyDate As Date = Date.UtcNow    ' needs to be a Zulu date/time
            DocnameStr = MyDate.ToString("yyyyMMdd")
            Form1.EFBDocname = Form1.AirportID + "_NOTAM Bulletin " + DocnameStr + ".txt"

            ' Write heading in file 
            DocnameStr = MyDate.ToString("yyyyMMddHHmm")
            My.Computer.FileSystem.WriteAllText(Form1.AirportPath + Form1.EFBDocname, DocnameStr, True)
            My.Computer.FileSystem.WriteAllText(Form1.AirportPath + Form1.EFBDocname, vbCrLf, True)

            ' extract NOTAM
            P1 = 1
            ' The markers are matched case-sensitively, so "</b>" and "</B>" are different
            ' delimiters here.
            P2 = InStr(P1, NotamStr, "</b>", CompareMethod.Binary)
            My.Computer.FileSystem.WriteAllText(Form1.AirportPath + Form1.EFBDocname, Mid(NotamStr, P1, P2 - P1), True)

            My.Computer.FileSystem.WriteAllText(Form1.AirportPath + Form1.EFBDocname, vbCrLf, True)
            P1 = InStr(P2, NotamStr, "&nbsp;&nbsp;", CompareMethod.Binary) + 15
            P2 = InStr(P1, NotamStr, "</B>", CompareMethod.Binary)
            My.Computer.FileSystem.WriteAllText(Form1.AirportPath + Form1.EFBDocname, Mid(NotamStr, P1, P2 - P1), True)
            My.Computer.FileSystem.WriteAllText(Form1.AirportPath + Form1.EFBDocname, vbCrLf, True)
            My.Computer.FileSystem.WriteAllText(Form1.AirportPath + Form1.EFBDocname, vbCrLf, True)

            P1 = InStr(P2, NotamStr, "&nbsp;", CompareMethod.Binary) + 6

            ' The loop ends when no further "&nbsp;" is found: InStr then returns 0, and adding 6
            ' (the length of "&nbsp;") leaves P1 at exactly 6.
            Do Until P1 = 6
                ' A block that starts with "&nbsp;" right at P1 is a heading. Its two parts are
                ' written before the body text that follows.
                If InStr(P1, NotamStr, "&nbsp;", CompareMethod.Binary) = P1 Then
                    P1 = P1 + 9
                    P2 = InStr(P1, NotamStr, "</b>", CompareMethod.Binary)
                    My.Computer.FileSystem.WriteAllText(Form1.AirportPath + Form1.EFBDocname, vbCrLf, True)
                    My.Computer.FileSystem.WriteAllText(Form1.AirportPath + Form1.EFBDocname, Mid(NotamStr, P1, P2 - P1), True)
                    My.Computer.FileSystem.WriteAllText(Form1.AirportPath + Form1.EFBDocname, vbCrLf, True)

                    P1 = InStr(P2, NotamStr, "&nbsp;&nbsp;", CompareMethod.Binary) + 15
                    P2 = InStr(P1, NotamStr, "</B>", CompareMethod.Binary)
                    My.Computer.FileSystem.WriteAllText(Form1.AirportPath + Form1.EFBDocname, Mid(NotamStr, P1, P2 - P1), True)
                    My.Computer.FileSystem.WriteAllText(Form1.AirportPath + Form1.EFBDocname, vbCrLf, True)
                    My.Computer.FileSystem.WriteAllText(Form1.AirportPath + Form1.EFBDocname, vbCrLf, True)
                    P1 = InStr(P2, NotamStr, "&nbsp;", CompareMethod.Binary) + 6
                End If
                ' Each body runs from P1 up to, but not including, the next "</pre>".
                P2 = InStr(P1, NotamStr, "</pre>", CompareMethod.Binary)
                My.Computer.FileSystem.WriteAllText(Form1.AirportPath + Form1.EFBDocname, Mid(NotamStr, P1, P2 - P1), True)
                My.Computer.FileSystem.WriteAllText(Form1.AirportPath + Form1.EFBDocname, vbCrLf, True)

                P1 = InStr(P2, NotamStr, "&nbsp;", CompareMethod.Binary) + 6
            Loop

        Catch ex As Exception
            MsgBox("Could not add the document to the EFB.", , "EFB Document Manager")
            Exit Sub
        End Try
        Me.Cursor = Cursors.Default
    End Sub

    Public Sub Met2EFB()

        Me.Cursor = Cursors.WaitCursor
        Try
            ' create Bulletin file name
            Dim P1, P2 As Integer
            Dim DocnameStr, MetStr, DocPath As String

            'get the metar taf information string  "Request Generated on" to "</table>"
            P1 = InStr(1, Form1.RawStringCAMet, "Request Generated", CompareMethod.Binary)

            ' The text ends 13 characters before "Horloge". The search is case-sensitive.
            P2 = InStr(P1, Form1.RawStringCAMet, "Horloge", CompareMethod.Binary) - 13
            MetStr = Mid(Form1.RawStringCAMet, P1, P2 - P1)

            MetStr = Replace(MetStr, vbLf, vbCrLf)

            ' The name joins fixed character positions of the extracted text in this order: 4 from
            ' 60, then 2 from 54, then 2 from 57. A change in the page layout changes the file
            ' name.
            DocnameStr = Mid(MetStr, 60, 4) + Mid(MetStr, 54, 2) + Mid(MetStr, 57, 2)
            '***********************************************************************************
            ' need to create a new path where the document will be saved
            ' else this will go into the root folder - the file is used when copying EFB to the PC
            ' also, helps keep files better organized.
            ' use "Form1.AirportID"  for Zulu airport id
            '***********************************************************************************
            Form1.SetupEFBAirportPath()

            Form1.EFBDocname = Form1.AirportID + "_MET Bulletin " + DocnameStr + ".htm"
            ' Any earlier MET bulletin for this airport is removed, whatever its date, so only one
            ' stays in the folder.
            DocPath = Form1.AirportPath + Dir(Form1.AirportPath + Form1.AirportID + "_MET Bulletin*.htm")
            If My.Computer.FileSystem.FileExists(DocPath) Then
                My.Computer.FileSystem.DeleteFile(DocPath)
            End If
            My.Computer.FileSystem.WriteAllText(Form1.AirportPath + Form1.EFBDocname, MetStr, True)

        Catch ex As Exception
            MsgBox("Could not add the document to the EFB.", , "EFB Document Manager")
            Exit Sub
        End Try

        ' Form1's document buttons are enabled only once the airport folder holds at least one
        ' file.
        If My.Computer.FileSystem.DirectoryExists(Form1.AirportPath) Then
            If Not System.IO.Directory.GetFiles(Form1.AirportPath).Length = 0 Then
                Form1.Button3.Enabled = True
                Form1.Button4.Enabled = True
                Form1.Button5.Enabled = True
                Form1.RemoveAll.Enabled = True
            End If
        End If
        Me.Cursor = Cursors.Default
    End Sub
    Public Sub NOTAM2EFBhtm()

        Me.Cursor = Cursors.WaitCursor

        Try
            Dim P1, P2 As Integer
            Dim NotamStr, DocnameStr, DocPath As String
            P1 = InStr(1, Form1.RawStringCANotam, "&nbsp;&nbsp;", CompareMethod.Binary) + 1
            ' "<br><br>" is 8 characters. Adding 4 skips only the first "<br>", so the second one
            ' starts the saved text.
            P1 = InStr(P1, Form1.RawStringCANotam, "<br><br>", CompareMethod.Binary) + 4
            P2 = InStr(P1, Form1.RawStringCANotam, "<!-- #EndEditable -->", CompareMethod.Binary) - 209
            NotamStr = Mid(Form1.RawStringCANotam, P1, P2 - P1)
            NotamStr = Replace(NotamStr, vbLf, vbCrLf)

            Form1.SetupEFBAirportPath()

            DocPath = Form1.AirportPath + Dir(Form1.AirportPath + Form1.AirportID + "_NOTAM Bulletin*.htm")
            If My.Computer.FileSystem.FileExists(DocPath) Then
                My.Computer.FileSystem.DeleteFile(DocPath)
            End If
            Dim MyDate As Date = Date.UtcNow    ' needs to be a Zulu date/time
            DocnameStr = MyDate.ToString("yyyyMMdd")
            Form1.EFBDocname = Form1.AirportID + "_NOTAM Bulletin " + DocnameStr + ".htm"
            DocnameStr = MyDate.ToString("yyyyMMddHHmm")
            ' The heading is written before the body because both writes append. The "Z" marks the
            ' time as UTC.
            My.Computer.FileSystem.WriteAllText(Form1.AirportPath + Form1.EFBDocname, "<p>Briefing issued: " + DocnameStr + "Z</p>", True)
            My.Computer.FileSystem.WriteAllText(Form1.AirportPath + Form1.EFBDocname, NotamStr, True)

        Catch ex As Exception
            MsgBox("Could not add the document to the EFB.", , "EFB Document Manager")
            Exit Sub
        End Try

        If My.Computer.FileSystem.DirectoryExists(Form1.AirportPath) Then
            If Not System.IO.Directory.GetFiles(Form1.AirportPath).Length = 0 Then
                Form1.Button3.Enabled = True
                Form1.Button4.Enabled = True
                Form1.Button5.Enabled = True
                Form1.RemoveAll.Enabled = True
            End If
        End If
        Me.Cursor = Cursors.Default
    End Sub
End Class
