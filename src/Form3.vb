Imports System.Net
Imports System.IO
''' <summary>
''' This is the Australian documents window. Its state lives in public fields shared across methods,
''' and most results are written to fields on Form1 (AirportID, WxAreaID, RawString and the airport
''' tables), so the order of calls matters.
''' </summary>
Public Class Form3

    ' Form3 contains the functionality related to Australia airports.
    ' Widely used module-level variables

    Public iCounter, AusTotal As Integer
    Public AIPPath, AreaIndex, AreaIndexName, CommandStr, DAPChartname, DAPIndex, DAPPath, _
    DownloadFilter, ERSADateStr, ERSADocname, ERSAIndex, ERSAPath, ERSAStr, NewAreaIndex, _
    PrevFilename, TmpAreaIndex, TmpAreaIndexName As String
    Public AreaIndexFileCurrent, AreaIndexInMemory, DAPIDFound, DAPIndexFileCurrent, DAPIndexInMemory, _
    ERSAIDFound, ERSACycleInMemory, ERSAIndexFileCurrent, ERSAIndexInMemory, ERSAIndexLegit, _
    LastPage As Boolean
    Public AirportPointer, DocCount, ListIndex, NextAirportPointer, NextChartPointer, _
    UnusedIndex, WxIndex, DAPTotal, ERSATotal As Integer
    Public ERSADate, NextCycleDate As Date
    Public WXAreas() As String = _
       {"20", "21", "22", "24", "30", "32", "40", "41", "43", "44", "45", "50", "51", "52", "53", "60", _
        "61", "62", "63", "64", "65", "66", "68", "69", "70", "80", "83", "84", "85", "86", "87", "88", _
        "98", "99"}
    Public ERSACycleDate(31) As Date
    Public MyProcess, MyProcess2 As New System.Diagnostics.Process
    Public SelUserAirportID As Form4

    ' Form3_Load
    ' Form3 is the window that pops up when you click on Australia in Form1

    Public Sub Form3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim MyWebClient As New WebClient

        Me.CenterToParent()

        ' Define and declare file types and locations, initially assume no data is available (false)

        AIPPath = "http://www.airservicesaustralia.com/aip/"
        AreaIndexName = "areaindex"
        ' Form1.IndexPath is joined without a separator, so it must end with one. The same holds
        ' for the AirportPath and EFBPath joins below.
        AreaIndex = Form1.IndexPath & AreaIndexName
        AreaIndexInMemory = False
        AreaIndexFileCurrent = False
        Form1.AreaURL = "https://www.airservicesaustralia.com/naips/Briefing/Area"
        Form1.LocationURL = "https://www.airservicesaustralia.com/naips/Briefing/Location"
        DAPIndex = Form1.IndexPath & "dapindex"
        DAPIndexInMemory = False
        DAPIndexFileCurrent = False
        DAPPath = AIPPath & "current/dap/"
        DownloadFilter = ""
        ERSACycleInMemory = False
        ERSAIndex = Form1.IndexPath & "ersaindex"
        ERSAIndexInMemory = False
        ERSAIndexFileCurrent = False
        ERSAPath = AIPPath & "current/ersa/"
        Form1.LogonURL = "https://www.airservicesaustralia.com/naips/Account/Logon"
        ' Credentials are cleared on each load, so the first briefing after opening this window
        ' reads them from the registry again.
        Form1.NISUsername = ""
        Form1.NISPassword = ""
        TmpAreaIndexName = "tmpareaindex"
        TmpAreaIndex = Form1.IndexPath & TmpAreaIndexName
        Form1.WxIDFound = False

        ' Get the location of the area index on the server.

        NewAreaIndex = Form1.PFMSServerPath + "areaindex.txt"
        Form1.WxIDFound = False

        ' Check to see if the currently stored copies of some files are up to date.

        If My.Computer.FileSystem.FileExists(ERSAIndex) = True Then
            ' A file is current if it is under 4 for the ERSA and DAP indexes and under 168 for
            ' the area index, in whatever unit Form1.GetFileCurrency returns. An index that isn't
            ' current is downloaded when it is first needed.
            If Form1.GetFileCurrency(ERSAIndex) < 4 Then
                ERSAIndexFileCurrent = True
            End If
        End If

        If My.Computer.FileSystem.FileExists(DAPIndex) = True Then
            If Form1.GetFileCurrency(DAPIndex) < 4 Then
                DAPIndexFileCurrent = True
            End If
        End If

        If My.Computer.FileSystem.FileExists(AreaIndex) = True Then
            If Form1.GetFileCurrency(AreaIndex) < 168 Then
                AreaIndexFileCurrent = True
            End If
        End If

        ' The area index is loaded before the command-line block because GetWXAreaID there reads
        ' Form1.AusAirportList.
        If AreaIndexFileCurrent = True Then
            ' Existing file is current. Open it and start to use it.
            LoadAreaIndex()
            ' Without an area index in memory, the application ends.
            If AreaIndexInMemory = False Then
                End
            End If
        Else
            ' AreaIndex not found or not current
            If My.Computer.FileSystem.FileExists(AreaIndex) = True Then
                ' The old file is renamed aside rather than deleted, so a failed download can
                ' restore it. RenameFile takes a bare name and keeps the folder, which is why
                ' TmpAreaIndexName is passed here and TmpAreaIndex is tested below.
                My.Computer.FileSystem.RenameFile(AreaIndex, TmpAreaIndexName)
            End If

            Try
                MyWebClient.DownloadFile(NewAreaIndex, AreaIndex)
                AreaIndexFileCurrent = True
                If My.Computer.FileSystem.FileExists(TmpAreaIndex) Then
                    ' The backup is removed only after a successful download.
                    Kill(TmpAreaIndex)
                End If
            Catch
                MyWebClient.Dispose()
                If My.Computer.FileSystem.FileExists(TmpAreaIndex) = True Then
                    ' After a failed download, the previous file is restored and loaded even
                    ' though it was not current.
                    My.Computer.FileSystem.RenameFile(TmpAreaIndex, AreaIndexName)
                Else
                    MsgBox("Unable to obtain an area index.", MsgBoxStyle.OkOnly, "EFB Document Manager")
                    ' With no area index at all, the rest of Form3_Load is skipped, including the
                    ' cycle date and the command-line setup.
                    Exit Sub
                End If
            End Try
            MyWebClient.Dispose()
            LoadAreaIndex()
            If AreaIndexInMemory = False Then
                End
            End If
        End If

        ' The next statement gets the current cycle date, making sure we don't get confused
        ' by any ERSA data appearing a second time in another cycle without us knowing it.

        If Form1.CycleIndexAvailable Then
            ' ERSADateStr feeds the index URL, the "</h2>" date check and every FAC file name
            ' (FAC_<ID>_<date>.pdf on the server, <ID>_ERSA_FAC_<date>.pdf locally), so all of
            ' them share this one dd-MMM-yyyy text. MMM is the site's English abbreviated month
            ' name, whatever the user's regional settings.
            ERSADateStr = Form1.GetCycleDate(Form1.CycleIndex, "AS").ToString("dd-MMM-yyyy", Globalization.CultureInfo.InvariantCulture)
        Else
            Button2.Text = "Cycle Index not found. ERSA unavailable"
            Button2.Enabled = False
        End If

        ' We don't know yet who calls Form 3, but we want to determine if it was form1 when
        ' the command line has passed an airportID. If it was, we want to move things forward.

        If Form1.CommandLineStart Then
            Me.Text = Form1.AirportID & " " & Form1.PFMSAirportName
        ' We have an airportID from a previous window, it's AUS, but we don't know yet
        ' which of the documents AUS has are requested.

            Button1.Enabled = False     ' Airservices documents    
            Button2.Enabled = False
            Button5.Enabled = False     ' Airport Web Page
        ' Start by seeing if ERSA's available for this Document.
            If Form1.CycleIndexAvailable Then
                ' ERSADateStr is set above and must be in place before GetCurrentERSAIndex, which
                ' builds its URL from it.
                If ERSAIndexFileCurrent = True Then
                    LoadERSAIndex()
                Else
                    GetCurrentERSAIndex()
                End If
                ValidateIDAgainstERSA(UnusedIndex)
                If ERSAIDFound Then
                    Button2.Text = "ERSA FAC listing for " & Form1.AirportID
                    Button2.Enabled = True
                    Button6.Text = "NAIPS Location Briefing for " & Form1.AirportID
                    Button6.Enabled = True
                Else
                    Button2.Text = Form1.AirportID & " doesn't have an ERSA FAC listing"
                End If
            End If

            If DAPIndexFileCurrent = True Then
                LoadDAPIndex()
            Else
                GetCurrentDAPIndex()
            End If
            ValidateIDAgainstDAP(UnusedIndex)
            If DAPIDFound Then
                Button1.Text = "DAP Aerodrome Chart for " & Form1.AirportID
                Button1.Enabled = True
            Else
                Button1.Text = Form1.AirportID & " doesn't have a DAP Aerodrome Chart"
            End If

            ' Report the status of the airport's web-page
            If Form1.AirportURL = "????" Then
                Button5.Text = "No known Web page for " & Form1.AirportID
            Else
                Button5.Text = "Web page for " & Form1.AirportID
                Button5.Enabled = True
            End If

            ' For Area Briefing, we won't bother validating the ID any further. Instead we'll just grab it 
            ' and pass it on, and let the person get an error message from the server if they want.
            ' However, we do want to get the Areaid for the present airport.

            If Not GetWXAreaID(Form1.AirportID) = "" Then
                Form1.WxAreaID = GetWXAreaID(Form1.AirportID)
                Form1.WxIDFound = True
                Button7.Text = "NAIPS Area " & Form1.WxAreaID & " Briefing"
            Else
                Button7.Text = "NAIPS Area ID unknown at this location. Try a nearby airport."
                Button7.Enabled = False
            End If
        End If

    End Sub
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    ' This sub, triggered by a user clicking the AIP DAP Aerodrome Charts button, downloads a 
    ' DAP Aerodrome Chart to the Form1.airportID folder
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@

    Public Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Store the state of the Page1OnlyCheckbox.
        Form1.Page1OnlyisChecked = Page1Only.Checked
        ' Check to see if we have a DAP index in memory. If not, see if we have a file index we can load.
        ' If not, obtain the index online. If that fails, expire.
        If Not DAPIndexInMemory Then
            If DAPIndexFileCurrent Then
                LoadDAPIndex()
            Else
                GetCurrentDAPIndex()
            End If
            If Not DAPIndexInMemory Then
                Exit Sub
            End If
        End If

        ' At this point, we have a DAP index in memory. If we need an airport ID, get it.

        If Form1.CommandLineStart = False Then
            ' After Form4 closes, Form1.AirportID is tested for "*ALL", "*BrA", a single ID or "".
            ' An empty ID downloads nothing.
            Form1.WhoCallsForm4 = "DAP"
            SelUserAirportID = New Form4
            SelUserAirportID.ShowDialog()
        End If

        ' If the airport from Form1 is a "*ALL" string, we want to collect all docs from the DAP
        ' list, and they will go to different folders. If its a BrA string, we collect all docs 
        ' from a particular area briefing area. Otherwise, just get the doc from the airport from 
        ' Form1.

        If Form1.AirportID = "*ALL" Then
            Form1.AirportID = ""
            DownloadFilter = "ALL"
            GetAllDAP()

        ElseIf Form1.AirportID = "*BrA" Then
            Form1.WhoCallsForm4 = "AREABRIEF"
            ' WxAreaID is cleared first, so an empty value after Form4 means no area, and the
            ' batch is skipped.
            Form1.WxAreaID = ""
            SelUserAirportID = New Form4
            SelUserAirportID.ShowDialog()
            Form1.AirportID = ""
            DownloadFilter = "BrA"
            If Form1.WxAreaID <> "" Then
                GetAllDAP()
            End If

        ElseIf Form1.AirportID <> "" Then
            DownloadFilter = "SINGLE"
            GetSingleDAP()

        End If
        ' If at least one DAP document has been loaded into the directory, enable buttons.

        Me.Cursor = Cursors.Default
        ' Form1's document buttons are enabled only when the airport folder holds at least one
        ' file.
        If My.Computer.FileSystem.DirectoryExists(Form1.AirportPath) Then
            If Directory.GetFiles(Form1.AirportPath).Length > 0 Then
                Form1.Button3.Enabled = True    ' ... Remove Documents
                Form1.Button4.Enabled = True    ' ... View Document
                Form1.Button5.Enabled = True    ' ... View FlightPlan Documents
                Form1.RemoveAll.Enabled = True  ' ... Remove All Docs
            End If
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    ' This sub downloads the Australia DAP index into the Form1.indexpath directory
    ' as the file dapindex and parses it just enough for our purposes.
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@

    Public Sub GetCurrentDAPIndex()
        Dim MyWebClient As New WebClient

        Me.Cursor = Cursors.WaitCursor

        If My.Computer.FileSystem.FileExists(DAPIndex) = True Then
            Kill(DAPIndex)
        End If

        Try
            ' On failure, the wait cursor stays set and DAPIndexInMemory is unchanged. The caller
            ' checks the flag and resets the cursor.
            MyWebClient.DownloadFile(DAPPath & "AeroProcChartsTOC.htm", DAPIndex)
        Catch
            MyWebClient.Dispose()
            MsgBox("Could not obtain the document index.", MsgBoxStyle.OkOnly, "EFB Document Manager")
            Exit Sub
        End Try
        MyWebClient.Dispose()

        ' Open the DAPindex file and store it in RawString

        If My.Computer.FileSystem.FileExists(DAPIndex) Then
            Form1.RawString = My.Computer.FileSystem.ReadAllText(DAPIndex)
            ' The raw page is deleted before ParseDAPIndex appends cleaned lines to the same file.
            ' Without this, the saved index would start with the whole page and LoadDAPIndex would
            ' read it as entries.
            If My.Computer.FileSystem.FileExists(DAPIndex) Then
                Kill(DAPIndex)
            End If
            ParseDAPIndex()
        Else
            MsgBox("Could not obtain the document index.", MsgBoxStyle.OkOnly, "EFB Document Manager")
            DAPIndexInMemory = False
            Button1.Enabled = False
            Exit Sub
        End If

        Me.Cursor = Cursors.Default

    End Sub

    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    ' This sub goes through the RawString DAP index and loads it into a DAP icao look-up table
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    Public Sub ParseDAPIndex()

        Form1.EOFreached = False

        For BlankIndex As Integer = 0 To 1000
            ' The table is cleared because lookups stop at the first empty ID, and rows from a
            ' longer earlier index would otherwise remain reachable.
            Form1.DAPAirportList(BlankIndex, 0) = ""
            Form1.DAPAirportList(BlankIndex, 1) = ""
            Form1.DAPAirportList(BlankIndex, 2) = ""
            Form1.DAPAirportList(BlankIndex, 3) = ""
        Next

        DAPIndexInMemory = False

        ' The airport list starts with "MainSection"

        AirportPointer = InStr(1, Form1.RawString, "MainSection")

        ListIndex = 0

        ' Look for the end of the current entry (start of the next entry)
        NextAirportPointer = InStr(AirportPointer + 10, Form1.RawString, "<h3 style")

        ' If "MainSection" is absent, AirportPointer is 0, the heading search starts at 10 and the
        ' first pass searches from the page's start. If no second "<h3 style" heading exists, the
        ' page is rejected and DAPIndexInMemory stays False.
        If NextAirportPointer <> 0 Then
            ' We haven't reached the last entry in the index yet. Keep going.
            Do Until Form1.EOFreached

                ' Each pass handles one airport, starting at the next "<h3 style" heading.
                AirportPointer = InStr(Math.Max(AirportPointer, 1), Form1.RawString, "<h3 style")
                ' The +2 skips the "'>" that closes the heading tag, so StartName is the first
                ' character of the name.
                Form1.StartName = InStr(AirportPointer, Form1.RawString, "'>") + 2
                ' We've found the start of the current airport entry. Now look for the AIPID
                Form1.EndID = InStr(AirportPointer, Form1.RawString, ")</h3><table") - 1
                ' EndID is the last character of the ID, and the "(" is searched for from five
                ' characters back. For example, with "(" at 100, the ID is at 101–104, EndID is
                ' 104, the search starts at 99, StartID is 101 and the length is 4.
                Form1.StartID = InStr(Form1.EndID - 5, Form1.RawString, "(") + 1
                ' The ID is upper-cased first. It is accepted only if it starts with "Y", is four
                ' characters long and passes IsAirportIDFormat; anything else produces no row.
                Form1.AIPID = UCase(Mid(Form1.RawString, Form1.StartID, Form1.EndID - Form1.StartID + 1))
                ' Check to see if it looks like a valid ID. If not, a comment has slipped through.
                If Microsoft.VisualBasic.Left(Form1.AIPID, 1) = "Y" And Form1.AIPID.Length = 4 And IsAirportIDFormat(Form1.AIPID) Then
                    ' The AirportID is valid, so process the airport
                    NextAirportPointer = InStr(AirportPointer + 10, Form1.RawString, "<h3 style")
                    ' Don't let the end of the list get you down!
                    If NextAirportPointer = 0 Then
                        ' The last airport has no following heading, so "</html>" bounds its
                        ' charts. If that is also missing, the bound is 0 and the loop below
                        ' records no charts for this airport.
                        NextAirportPointer = InStr(AirportPointer, Form1.RawString, "</html>")
                    End If
                    ' Look for the doc of interest in the airport entry
                    NextChartPointer = InStr(AirportPointer, Form1.RawString, "AERODROME CHART")
                    ' Only the first chart label found creates the row, so an airport without an
                    ' "AERODROME CHART" takes no row and does not advance ListIndex.
                    DocCount = 0
                    ' If the doc is not in this airport entry, don't create a database entry
                    Do Until NextChartPointer > NextAirportPointer Or NextChartPointer = 0
                        ' An airport may have more than one DAP doc
                        If DocCount = 0 Then
                            ListIndex = ListIndex + 1
                            ' The name runs from StartName to two characters before the ID start,
                            ' dropping the " (" in front of the ID.
                            Form1.AIPAirportName = Mid(Form1.RawString, Form1.StartName, Form1.StartID - 2 - Form1.StartName)
                            ' Create a database entry for this airport, if one hasn't been created yet
                            Form1.DAPAirportList(ListIndex, 0) = Form1.AIPID
                            Form1.DAPAirportList(ListIndex, 1) = Form1.AIPAirportName
                        End If
                        ' DocCount + 1 puts the first chart in column 2 and the second in column
                        ' 3. Only those two columns are blanked, saved, loaded and downloaded.
                        DocCount += 1
                        ' The link is searched for from 30 characters before the label. The +5
                        ' skips "href=", and the end includes ".pdf" (+4), so the stored value
                        ' ends with the extension and is appended to DAPPath for download.
                        Form1.StartID = InStr(NextChartPointer - 30, Form1.RawString, "href=") + 5
                        Form1.EndID = InStr(Form1.StartID, Form1.RawString, ".pdf") + 4
                        ' Store the relevant string for this doc in the database (usually only 8 or 9 long)
                        Form1.DAPAirportList(ListIndex, DocCount + 1) = _
                          Mid(Form1.RawString, Form1.StartID, Form1.EndID - Form1.StartID)
                        ' See if the airport entry has more than one DAP doc
                        NextChartPointer = InStr(NextChartPointer + 10, Form1.RawString, "AERODROME CHART")
                    Loop
                    If DocCount <> 0 Then
                        ' A newline goes before every line but the first, so the file has no
                        ' trailing blank line. Every line has four fields, even when page 2 is
                        ' empty.
                        If ListIndex > 1 Then
                            ' Write a separator line except for the first line
                            My.Computer.FileSystem.WriteAllText(DAPIndex, vbNewLine, True)
                        End If
                        ' Write each line to the dapindex file
                        My.Computer.FileSystem.WriteAllText(DAPIndex, Form1.AIPID & vbTab & Form1.AIPAirportName & vbTab & _
                                                                                   Form1.DAPAirportList(ListIndex, 2) & vbTab & _
                                                                                   Form1.DAPAirportList(ListIndex, 3), True)
                    End If
                End If
                ' This is recomputed for every heading, including rejected ones, so the loop ends
                ' after the last heading whatever its ID.
                NextAirportPointer = InStr(AirportPointer + 10, Form1.RawString, "<h3 style")
                If NextAirportPointer = 0 Then
                    Form1.EOFreached = True
                End If
                ' The +10 moves past the current "<h3 style" so the next pass finds the following
                ' heading.
                AirportPointer = AirportPointer + 10
            Loop
            Application.UseWaitCursor = False
            DAPTotal = ListIndex    ' The total number of DAP entries is equal to the number of the last entry
            DAPIndexInMemory = True ' The DAP index is now loaded into memory
        Else
            ' Something went wrong with the index
            MsgBox("Error processing DAP airport index.", MsgBoxStyle.OkOnly, "EFB Document Manager")
            Exit Sub
        End If

    End Sub

    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    ' This sub loads a DAP index into memory
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    Public Sub LoadDAPIndex()
        ' Instead of parsing the index each time we do a download, let's save 
        ' some time by loading the DAP index file we saved instead.

        ' First, blank the airport array.
        For BlankIndex As Integer = 0 To 1000
            Form1.DAPAirportList(BlankIndex, 0) = ""
            Form1.DAPAirportList(BlankIndex, 1) = ""
            Form1.DAPAirportList(BlankIndex, 2) = ""
            Form1.DAPAirportList(BlankIndex, 3) = ""
        Next

        ' Then, load the file

        DAPIndexInMemory = False

        ' Each line must have four tab-separated fields: ID, name, page 1 and page 2. A shorter
        ' line throws on Entry(3), and the index is then treated as not loaded, though rows read
        ' before it stay in the table.
        Using objDAPIndexReader As _
        New Microsoft.VisualBasic.FileIO.TextFieldParser(DAPIndex)
            Dim Entry As String()
            objDAPIndexReader.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.Delimited
            objDAPIndexReader.SetDelimiters(vbTab)
            ' Counting line numbers for "look-up table" only starts at 1, not 0.
            ListIndex = 0
            Try
                Do Until objDAPIndexReader.EndOfData
                    ListIndex += 1
                    Entry = objDAPIndexReader.ReadFields()
                    Form1.DAPAirportList(ListIndex, 0) = Trim(Entry(0))
                    Form1.DAPAirportList(ListIndex, 1) = Trim(Entry(1))
                    Form1.DAPAirportList(ListIndex, 2) = Trim(Entry(2))
                    Form1.DAPAirportList(ListIndex, 3) = Trim(Entry(3))
                Loop
                DAPIndexInMemory = True
                DAPTotal = ListIndex
            Catch
                MsgBox(ListIndex.ToString)
                DAPIndexInMemory = False
                MsgBox("Error processing DAP airport index.", MsgBoxStyle.OkOnly, "EFB Document Manager")
                Exit Sub
            End Try
        End Using
    End Sub
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    ' This sub takes in the userID and validates it against the DAP index
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    Public Sub ValidateIDAgainstDAP(ByRef DAPFoundIndex As Integer)
        ' The matching row is returned through DAPFoundIndex, and a match also sets
        ' Form1.AIPAirportName. With no match, the loop stops on the first blank row and the −1
        ' leaves the last filled row (0 for an empty table), so DAPIDFound is the only sign of a
        ' hit.
        DAPIDFound = False
        DAPFoundIndex = 1
        ' Search through the whole list for an ID match, or end of list
        Do Until DAPIDFound = True Or Form1.DAPAirportList(DAPFoundIndex, 0) = ""
            ' Look for an ID match
            If Form1.AirportID = Form1.DAPAirportList(DAPFoundIndex, 0) Then
                ' We have a match. 
                Form1.AIPAirportName = Form1.DAPAirportList(DAPFoundIndex, 1)
                DAPIDFound = True
            End If
            DAPFoundIndex += 1
        Loop
        ' The index accessor is one too high, so subtract one.
        DAPFoundIndex -= 1
    End Sub
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    ' This sub gets all AUS DAP documents
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    Public Sub GetAllDAP()
        Dim MyWebClient As New WebClient

        Me.Cursor = Cursors.WaitCursor

        ' Blank out all buttons until we've got a document
        Button2.Enabled = False
        Button4.Enabled = False
        Button6.Enabled = False
        Button7.Enabled = False

        DocCount = 0
        ListIndex = 1

        ' Rows are walked from 1 until a blank ID. For "BrA", each row also costs a GetWXAreaID
        ' scan of the area table.
        Do Until Form1.DAPAirportList(ListIndex, 0) = ""

            ' Form1.AirportID is overwritten for every row because the file names below use it.
            ' After the loop, it holds the last row's ID.
            Form1.AirportID = Form1.DAPAirportList(ListIndex, 0)
            If DownloadFilter = "ALL" Or _
               (DownloadFilter = "BrA" And Form1.WxAreaID = GetWXAreaID(Form1.AirportID)) Then
                Form1.AIPAirportName = Form1.DAPAirportList(ListIndex, 1)

                ' Now setup the relevant paths in the EFB
                Form1.SetupEFBAirportPath()

                ' Now try for all the docs
                ' The default scenario is to download page one only of each doc. So first we 
                ' try to download the page 1 doc, and then test to see if we need to try page 2.

                If Not Form1.DAPAirportList(ListIndex, 2) = "" Then
                    ' Set up the page 1 filename
                    If Not Form1.DAPAirportList(ListIndex, 3) = "" Then
                        ' It's a 2-page document
                        Form1.EFBDocname = Form1.AirportID & "_AERODROME_CHART_PAGE_1.pdf"
                    Else
                        ' It's a one-page document
                        Form1.EFBDocname = Form1.AirportID & "_AERODROME_CHART.pdf"
                    End If
                    Form1.EFBDoc = Form1.AirportPath & Form1.EFBDocname

                    ' Now go get the file!!!
                    Try
                        ' The first failed download ends the whole batch. Files already saved
                        ' stay, and the buttons disabled above stay disabled.
                        MyWebClient.DownloadFile(DAPPath & Form1.DAPAirportList(ListIndex, 2), Form1.EFBDoc)
                    Catch
                        MyWebClient.Dispose()
                        MsgBox("Unable to obtain DAP Charts at this time.", MsgBoxStyle.OkOnly, "EFB Document Manager")
                        Me.Cursor = Cursors.Default
                        Exit Sub
                    End Try
                End If

                ' Attempt to get the appropriate page 2 only if there is a page 2 && we want it
                If (Not Form1.DAPAirportList(ListIndex, 3) = "") And Not Form1.Page1OnlyisChecked Then
                    Form1.EFBDocname = Form1.AirportID & "_AERODROME_CHART_PAGE_2.pdf"
                    Form1.EFBDoc2 = Form1.AirportPath & Form1.EFBDocname
                    Try
                        MyWebClient.DownloadFile(DAPPath & Form1.DAPAirportList(ListIndex, 3), Form1.EFBDoc2)
                    Catch
                        MyWebClient.Dispose()
                        MsgBox("Unable to obtain DAP Charts at this time.", MsgBoxStyle.OkOnly, "EFB Document Manager")
                        Me.Cursor = Cursors.Default
                        Exit Sub
                    End Try
                End If

                DocCount += 1
                ' Ok, we've got it, so post an update.
                If DownloadFilter = "ALL" Then
                    ' DAPTotal is shown only for "ALL". A briefing-area run has no total in
                    ' advance.
                    Button1.Text = "Downloading to EFB" & vbCr & DocCount.ToString & " of " & DAPTotal.ToString & " - " & Form1.AirportID
                Else
                    Button1.Text = "Downloading to EFB" & vbCr & DocCount.ToString & " - " & Form1.AirportID
                End If
                ' Refresh repaints the progress text now, because the loop keeps the UI thread
                ' busy until it ends.
                Button1.Refresh()

            End If
            ListIndex += 1
        Loop

        'If we got this far, we must have all the relevant docs. Dispose of MyWebClient, clean up windows,
        ' and summarise what we've got
        MyWebClient.Dispose()

        Button1.Text = "AIP DAP Aerodrome Charts"
        Button2.Enabled = True
        Button4.Enabled = True
        Button6.Enabled = True
        Button7.Enabled = True

        If DownloadFilter = "ALL" Then
            MsgBox(DocCount & " Aerodrome Charts have been downloaded to the EFB.", _
                    MsgBoxStyle.OkOnly, "EFB Document Manager")
        Else
            MsgBox(DocCount & " Aerodrome Charts from Briefing Area " & Form1.WxAreaID & " have been downloaded to the EFB.", _
                    MsgBoxStyle.OkOnly, "EFB Document Manager")
        End If
        Me.Cursor = Cursors.Default

    End Sub
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    ' This sub gets a single AUS DAP document
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    Public Sub GetSingleDAP()
        Dim MyWebClient As New WebClient

        Me.Cursor = Cursors.WaitCursor

        ' Find out which index number the selected airportID has
        ValidateIDAgainstDAP(ListIndex)

        ' Set up the path to EFB\airportID
        Form1.SetupEFBAirportPath()
        ' A page 2 from an earlier chart is not this one's.
        Form1.EFBDoc2 = ""

        ' Now try for all the docs
        ' If there is a page 2, and user hasn't checked the page-1-only checkbox, try to get page 2.

        If (Not Form1.DAPAirportList(ListIndex, 3) = "") And Not Form1.Page1OnlyisChecked Then
            ' Page 2 is fetched before page 1 and is also opened before it below.
            Form1.EFBDocname = Form1.AirportID & "_AERODROME_CHART_PAGE_2.pdf"
            Form1.EFBDoc2 = Form1.AirportPath & Form1.EFBDocname
            Try
                MyWebClient.DownloadFile(DAPPath & Form1.DAPAirportList(ListIndex, 3), Form1.EFBDoc2)
            Catch
                MyWebClient.Dispose()
                MsgBox("Unable to obtain the document at this time.", _
                   MsgBoxStyle.OkOnly, "EFB Document Manager")
                Me.Cursor = Cursors.Default
                Exit Sub
            End Try
        End If

        ' Try to get the appropriate page 1 of 2 doc

        If Form1.DAPAirportList(ListIndex, 3) = "" Then
            ' It's a 1-page document
            Form1.EFBDocname = Form1.AirportID & "_AERODROME_CHART.pdf"
            Form1.EFBDoc = Form1.AirportPath & Form1.EFBDocname
        Else
            Form1.EFBDocname = Form1.AirportID & "_AERODROME_CHART_PAGE_1.pdf"
            Form1.EFBDoc = Form1.AirportPath & Form1.EFBDocname
        End If
        Try
            MyWebClient.DownloadFile(DAPPath & Form1.DAPAirportList(ListIndex, 2), Form1.EFBDoc)
        Catch
            MyWebClient.Dispose()
            MsgBox("Unable to obtain the document at this time.", _
                   MsgBoxStyle.OkOnly, "EFB Document Manager")
            Me.Cursor = Cursors.Default
            Exit Sub
        End Try

        MyWebClient.Dispose()
        ' If the second page of a 2-page doc has been obtained, open it now
        If My.Computer.FileSystem.FileExists(Form1.EFBDoc2) Then
            CommandStr = ControlChars.Quote & Form1.EFBDoc2 & ControlChars.Quote
            Try
                MyProcess = Process.Start(CommandStr)
            Catch ex As Exception
                MsgBox("Unable to display the document.", MsgBoxStyle.OkOnly, "EFB Document Manager")
                Me.Cursor = Cursors.Default
                Exit Sub
            End Try
        End If
        ' Normally this will be invoked for the page-1 or only doc
        If My.Computer.FileSystem.FileExists(Form1.EFBDoc) Then
            ' Documents open through their default handler, using a quoted path.
            CommandStr = ControlChars.Quote & Form1.EFBDoc & ControlChars.Quote
            Try
                MyProcess2 = Process.Start(CommandStr)
            Catch ex As Exception
                MsgBox("Unable to display the document.", MsgBoxStyle.OkOnly, "EFB Document Manager")
                Me.Cursor = Cursors.Default
                Exit Sub
            End Try
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    ' This sub downloads an ERSA document to the
    ' Form1.airportID folder.
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@

    Public Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Check to see if we have an ERSA index in memory. If not, see if we have a file index we can load.
        ' If not, obtain the index online. If that fails, expire.

        If Not ERSAIndexInMemory Then
            If ERSAIndexFileCurrent Then
                LoadERSAIndex()
            Else
                GetCurrentERSAIndex()
            End If
            If Not ERSAIndexInMemory Then
                Exit Sub
            End If
        End If

        ' At this point, we have an ERSA index in memory. If we need an airport ID, get it.
        ' If the airport from Form1 is "*ALL", we want to collect all docs from the list
        ' If it is a BrA, we want to collect all docs from the BrA string
        ' ... the dl routine is the same, based on the state of the DownloadFilter. 
        ' Otherwise, just get the doc for the airport from Form1.

        If Form1.CommandLineStart = False Then
            ' The same sentinels as the DAP path apply: "*ALL", "*BrA", a single ID or "".
            Form1.WhoCallsForm4 = "ERSA"
            SelUserAirportID = New Form4
            SelUserAirportID.ShowDialog()
        End If

        If Form1.AirportID = "*ALL" Then
            Form1.AirportID = ""
            DownloadFilter = "ALL"
            GetAllERSA()
        ElseIf Form1.AirportID = "*BrA" Then
            Form1.WhoCallsForm4 = "AREABRIEF"
            SelUserAirportID = New Form4
            SelUserAirportID.ShowDialog()
            Form1.AirportID = ""
            DownloadFilter = "BrA"
            If Form1.WxAreaID <> "" Then
                GetAllERSA()
            End If
        ElseIf Form1.AirportID <> "" Then
            DownloadFilter = "SINGLE"
            GetSingleERSA()
        End If

        ' If at least one ERSA document has been loaded into the directory, enable buttons.

        If My.Computer.FileSystem.DirectoryExists(Form1.AirportPath) Then
            If Directory.GetFiles(Form1.AirportPath).Length > 0 Then
                Form1.Button3.Enabled = True    ' ... Remove Documents
                Form1.Button4.Enabled = True    ' ... View Document
                Form1.Button5.Enabled = True    ' ... View FlightPlan Documents
                Form1.RemoveAll.Enabled = True  ' ... Remove All Docs
            End If
        End If

        ' This also resets the cursor after GetAllERSA stops on a failed download.
        Me.Cursor = Cursors.Default

    End Sub
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    ' This sub downloads the Australia ERSA index 
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@

    Public Sub GetCurrentERSAIndex()
    ' Since ERSA documents are available on the first day of a new cycle (but as pending)
    ' then it'll be important to check the next version if we don't find it in the current
    ' one. If it's found there, the documents are taken from the "pending" directory.
        Dim MyWebClient As New WebClient

        Me.Cursor = Cursors.WaitCursor

        ' This records whether either downloaded page matched the cycle date.
        ERSAIndexLegit = False

        ERSAStr = "aip.asp?pg=40&vdate=" & ERSADateStr & "&ver=1"

        If My.Computer.FileSystem.FileExists(ERSAIndex) = True Then
            Kill(ERSAIndex)
        End If
        ' Download errors are swallowed here. The file was deleted beforehand, so the existence
        ' check below is the only test of success.
        Try
            MyWebClient.DownloadFile(AIPPath & ERSAStr, ERSAIndex)
        Catch
        End Try

        If My.Computer.FileSystem.FileExists(ERSAIndex) Then
            Form1.RawString = My.Computer.FileSystem.ReadAllText(ERSAIndex)
            ' The downloaded HTML is deleted right after it is read, so the rebuilt ersaindex
            ' holds only the path line and the parsed entries.
            If My.Computer.FileSystem.FileExists(ERSAIndex) Then
                Kill(ERSAIndex)
            End If
            ' A page counts as this cycle's index only if ERSADateStr appears directly before
            ' "</h2>". A page for another cycle fails this test, and so does any other page.
            If InStr(1, Form1.RawString, ERSADateStr & "</h2>") <> 0 Then
                ERSAIndexLegit = True
            End If
        End If

        If ERSAIndexLegit = False Then
            ' The ver=2 page is tried only when ver=1 fails the date check. A match there switches
            ' ERSAPath to the pending folder, and that path is saved into the index file and used
            ' for every FAC download.
            ERSAStr = "aip.asp?pg=40&vdate=" & ERSADateStr & "&ver=2"

            If My.Computer.FileSystem.FileExists(ERSAIndex) = True Then
                Kill(ERSAIndex)
            End If
            Try
                MyWebClient.DownloadFile(AIPPath & ERSAStr, ERSAIndex)
            Catch
            End Try

            If My.Computer.FileSystem.FileExists(ERSAIndex) Then
                Form1.RawString = My.Computer.FileSystem.ReadAllText(ERSAIndex)
                If My.Computer.FileSystem.FileExists(ERSAIndex) Then
                    Kill(ERSAIndex)
                End If
                If InStr(1, Form1.RawString, ERSADateStr & "</h2>") <> 0 Then
                    ERSAIndexLegit = True
                    ERSAPath = AIPPath & "pending/ersa/"
                End If
            End If
            If ERSAIndexLegit = False Then
                ' Failed to get ERSA index...
                MsgBox("Could not obtain the ERSA index.", MsgBoxStyle.OkOnly, "EFB Document Manager")
                ERSAIndexInMemory = False
                Button2.Enabled = False
                MyWebClient.Dispose()
                Me.Cursor = Cursors.Default
                Exit Sub
            End If
        End If

        ' Write the ERSAPath to the ERSA Index
        My.Computer.FileSystem.WriteAllText(ERSAIndex, ERSAPath, True)

        ' Parse the index file into a lookup table, ERSAAirportList

        ParseERSAIndex()

        MyWebClient.Dispose()
        Me.Cursor = Cursors.Default
    End Sub
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    ' This sub parses an ERSA index
    ' and loads it in ERSAairportlist for fast
    ' script-free lookup at future airports
    ' without constantly going to the web.
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@

    ' ********************************************************************************
    ' NOTE: In the case of AUS ERSA, the lookup table is only used to validate the ID.
    ' The actual ERSA doc filenames are built from the ID and the date.
    ' ********************************************************************************

    Public Sub ParseERSAIndex()

        ' First, blank the airport array.
        For BlankIndex As Integer = 0 To 1000
            ' Rows past the new list's end must be blank, because lookups stop at the first empty
            ' ID.
            Form1.ERSAAirportList(BlankIndex, 0) = ""
            Form1.ERSAAirportList(BlankIndex, 1) = ""
        Next

        ' Then parse the string
        ERSAIndexInMemory = False
        Form1.EOFreached = False
        ListIndex = 0

        ' Locate the start of the Australian airport list.
        ' AirportPointer always points to the end of the current airport entry.
        AirportPointer = InStr(1, Form1.RawString, "</ul><b>AERODROMES</b>")

        ' Look for the end of the current entry: start of next ERSA ID.
        NextAirportPointer = InStr(AirportPointer + 10, Form1.RawString, "FAC_Y")

        ' If the "AERODROMES" marker or any "FAC_Y" link is missing, the index is reported invalid
        ' and ERSAIndexInMemory stays False.
        If NextAirportPointer <> 0 Then
            ' By brute (dirty) force, start at the start of the airport, find AIPID, and process.
            Do Until Form1.EOFreached
                ' The +4 moves past "FAC_", so AirportPointer sits on the "Y". For example, if
                ' "FAC_YABC_" is found at 500, AirportPointer is 504, the next "_" is at 508, 508
                ' − 504 = 4, and the ID is the four characters from 504.
                AirportPointer = InStr(AirportPointer, Form1.RawString, "FAC_Y") + 4
                ' We've found the start of the current airport entry. Now look for the AIPID 
                ' Make sure we have an aipid, not a comment (which is 5 long, so length <>4 means comment)
                If InStr(AirportPointer, Form1.RawString, "_") - AirportPointer = 4 Then
                    Dim CandidateID As String = UCase(Mid(Form1.RawString, AirportPointer, 4))
                    If IsAirportIDFormat(CandidateID) Then
                        ' The AirportID is valid, so process the airport
                        ListIndex += 1
                        Form1.AIPID = CandidateID
                        ' Now find the airport name and process
                        Form1.StartName = InStrRev(Form1.RawString, "<tr>", AirportPointer) + 10
                        Form1.StartName = InStr(Form1.StartName, Form1.RawString, ">") + 1
                        Form1.AIPAirportName = Mid(Form1.RawString, Form1.StartName, InStr(Form1.StartName, Form1.RawString, "</td") - Form1.StartName)

                        'Now add the airport to the database
                        Form1.ERSAAirportList(ListIndex, 0) = Form1.AIPID
                        Form1.ERSAAirportList(ListIndex, 1) = Form1.AIPAirportName
                        ' Write the current line to the ERSAindexfile
                        My.Computer.FileSystem.WriteAllText(ERSAIndex, vbNewLine & Form1.AIPID & vbTab & Form1.AIPAirportName, True)
                    End If
                End If
                ' Find the next entry (if it exists), also after a rejected one
                NextAirportPointer = InStr(AirportPointer + 10, Form1.RawString, "FAC_Y")
                If NextAirportPointer = 0 Then
                    Form1.EOFreached = True
                End If
                AirportPointer = AirportPointer + 10
            Loop
            ERSATotal = ListIndex   ' The total number of ERSA entries is equal to the last entry number
            ERSAIndexInMemory = True

        Else
            MsgBox("ERSA index is invalid.", MsgBoxStyle.OkOnly, "EFB Document Manager")
            Exit Sub
        End If

    End Sub
    ' An airport ID is made of upper-case letters and digits only.
    Private Function IsAirportIDFormat(ByVal ID As String) As Boolean
        ' Null or empty input fails. Length is not checked here. Only ASCII A–Z and 0–9 pass,
        ' which is why both callers upper-case the candidate first.
        If String.IsNullOrEmpty(ID) Then Return False
        For Each c As Char In ID
            If Not ((c >= "A"c And c <= "Z"c) Or (c >= "0"c And c <= "9"c)) Then Return False
        Next
        Return True
    End Function
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    ' This sub loads an ERSA index into memory
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@

    Public Sub LoadERSAIndex()
        ' Instead of parsing the index each time we do a download, let's save 
        ' some time by loading the ERSA index file we saved instead.

        ' First, blank the airport array.
        For BlankIndex As Integer = 0 To 1000
            Form1.ERSAAirportList(BlankIndex, 0) = ""
            Form1.ERSAAirportList(BlankIndex, 1) = ""
        Next

        ' Then, load the file
        ERSAIndexInMemory = False

        Using objERSAIndexReader As _
                New Microsoft.VisualBasic.FileIO.TextFieldParser(ERSAIndex)
            Dim Entry As String()
            objERSAIndexReader.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.Delimited
            objERSAIndexReader.SetDelimiters(vbTab)
            ' Counting line numbers for "look-up table" only starts at 1, not 0.
            ListIndex = 0
            Try
                ' Line one is the download path written by GetCurrentERSAIndex. An empty file
                ' throws here and is reported by the Catch.
                Entry = objERSAIndexReader.ReadFields()
                ERSAPath = Trim(Entry(0))   'The first line is always the path
                Do Until objERSAIndexReader.EndOfData
                    ListIndex += 1
                    ' Every later line needs two fields, the ID and the name.
                    Entry = objERSAIndexReader.ReadFields()
                    Form1.ERSAAirportList(ListIndex, 0) = Trim(Entry(0))
                    Form1.ERSAAirportList(ListIndex, 1) = Trim(Entry(1))
                Loop
                ERSATotal = ListIndex   ' The total number of ERSA entries is equal to the last entry number
                ERSAIndexInMemory = True
            Catch
                ERSAIndexInMemory = False
                MsgBox("Error processing ERSA airport index.", MsgBoxStyle.OkOnly, "EFB Document Manager")
                Exit Sub
            End Try
        End Using
    End Sub
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    ' This sub takes in the userID and validates it against the ERSA index
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    Public Sub ValidateIDAgainstERSA(ByRef ERSAFoundIndex As Integer)
        ' The same rules as ValidateIDAgainstDAP apply: the row is returned through
        ' ERSAFoundIndex, and only ERSAIDFound tells a hit from a miss.
        ERSAIDFound = False
        ERSAFoundIndex = 1
        ' Search through the whole list for an ID match, or end of list
        Do Until ERSAIDFound = True Or Form1.ERSAAirportList(ERSAFoundIndex, 0) = ""
            ' Look for an ID match
            If Form1.AirportID = Form1.ERSAAirportList(ERSAFoundIndex, 0) Then
                ' We have a match. 
                Form1.AIPAirportName = Form1.ERSAAirportList(ERSAFoundIndex, 1)
                ERSAIDFound = True
            End If
            ERSAFoundIndex += 1
        Loop
        ' The index accessor is +1 after the match, so subtract one to use it as a direct accessor.
        ERSAFoundIndex -= 1
    End Sub
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    ' This sub gets all AUS ERSA documents
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@

    Public Sub GetAllERSA()
        Dim MyWebClient As New WebClient

        Me.Cursor = Cursors.WaitCursor

        'User has pressed button. Blank out all buttons until we've got a document
        Button1.Enabled = False
        Button4.Enabled = False
        Button6.Enabled = False
        Button7.Enabled = False

        DocCount = 0
        ListIndex = 1

        Do Until Form1.ERSAAirportList(ListIndex, 0) = ""

            Form1.AirportID = Form1.ERSAAirportList(ListIndex, 0)
            If DownloadFilter = "ALL" Or _
               (DownloadFilter = "BrA" And Form1.WxAreaID = GetWXAreaID(Form1.AirportID)) Then
                Form1.AIPAirportName = Form1.ERSAAirportList(ListIndex, 1)

                ' Now setup the relevant paths in the EFB
                Form1.SetupEFBAirportPath()

                ' Now try for all the docs

                ERSADocname = "FAC_" & Form1.AirportID & "_" & ERSADateStr & ".pdf"
                ' The server and local names are both built from the ID and ERSADateStr, so the
                ' index only decides which IDs are tried.
                Form1.EFBDocname = Form1.AirportID & "_ERSA_FAC_" & ERSADateStr & ".pdf"
                Form1.EFBDoc = Form1.AirportPath & Form1.EFBDocname

                Try
                    ' The first failure stops the batch, and the message shows how many documents
                    ' succeeded before it.
                    MyWebClient.DownloadFile(ERSAPath & ERSADocname, Form1.EFBDoc)
                Catch
                    MyWebClient.Dispose()
                    MsgBox("Error getting document " & DocCount & " - " & Form1.AirportID)
                    Exit Sub
                End Try

                DocCount += 1
                ' Ok, we've got it, so post an update.
                If DownloadFilter = "ALL" Then
                    Button2.Text = "Downloading to EFB" & vbCr & DocCount.ToString & " of " & ERSATotal.ToString & " - " & Form1.AirportID
                Else
                    Button2.Text = "Downloading to EFB" & vbCr & DocCount.ToString & " - " & Form1.AirportID
                End If
                Button2.Refresh()

            End If
            ListIndex += 1
        Loop

        'If we got this far, we must have all the relevant docs. Dispose of MyWebClient, clean up windows,
        ' and summarise what we've got
        MyWebClient.Dispose()

        Button2.Text = "AIP ERSA FAC"
        Button1.Enabled = True
        Button4.Enabled = True
        Button6.Enabled = True
        Button7.Enabled = True

        If DownloadFilter = "ALL" Then
            MsgBox(DocCount & " documents have been downloaded to the EFB.", _
                    MsgBoxStyle.OkOnly, "EFB Document Manager")
        Else
            MsgBox(DocCount & " documents from Briefing Area " & Form1.WxAreaID & " have been downloaded to the EFB.", _
                    MsgBoxStyle.OkOnly, "EFB Document Manager")
        End If
        Me.Cursor = Cursors.Default

    End Sub
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    ' This sub gets a single AUS ERSA document
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@

    Public Sub GetSingleERSA()
        Dim MyWebClient As New WebClient
        Me.Cursor = Cursors.WaitCursor

        ' Set up path to EFB\AirportID
        Form1.SetupEFBAirportPath()

        ' Now try for all the docs
        ERSADocname = "FAC_" & Form1.AirportID & "_" & ERSADateStr & ".pdf"
        Form1.EFBDocname = Form1.AirportID & "_ERSA_FAC_" & ERSADateStr & ".pdf"
        Form1.EFBDoc = Form1.AirportPath & Form1.EFBDocname

        Try
            MyWebClient.DownloadFile(ERSAPath & ERSADocname, Form1.EFBDoc)
        Catch
            MyWebClient.Dispose()
            MsgBox(ERSAPath & ERSADocname)
            MsgBox("Unable to obtain the document.", MsgBoxStyle.OkOnly, "EFB Document Manager")
            Me.Cursor = Cursors.Default
            Exit Sub
        End Try

        MyWebClient.Dispose()

        ' Let's start it up for the user
        If My.Computer.FileSystem.FileExists(Form1.EFBDoc) Then
            CommandStr = ControlChars.Quote & Form1.EFBDoc & ControlChars.Quote
            Try
                MyProcess = Process.Start(CommandStr)
            Catch ex As Exception
                MsgBox("Unable to open the document.", MsgBoxStyle.OkOnly, "EFB Document Manager")
                Me.Cursor = Cursors.Default
                Exit Sub
            End Try
        End If

        Me.Cursor = Cursors.Default

    End Sub
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    ' This sub launches the Airservices website 
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@

    Public Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

        Me.Cursor = Cursors.WaitCursor

        Try
            Form1.WhoCallsBrowsa = "ASA"
            Form1.Browsa = New Form8
            Form1.Browsa.WebBrowser1.Url = New System.Uri("http://www.airservicesaustralia.com/aip/aip.asp")
            Form1.Browsa.WebBrowser1.Refresh()
            Form1.Browsa.Text = "AIS Publications Conditions of Use"
            Form1.Browsa.Show()

        Catch ex As Exception
            MsgBox("Unable to open the document.", MsgBoxStyle.OkOnly, "EFB Document Manager")
        End Try

        Me.Cursor = Cursors.Default
    End Sub
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    ' This sub closes Form3 (Australian Documents)
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    Public Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Me.Close()
    End Sub
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    ' This sub opens the current airport's web
    ' page if it is known.
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    Public Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Try
            ' Each stored page opens through its default handler. The first failure skips the
            ' rest.
            For Each WebPage As Object In Form1.AirportWeb
                CommandStr = ControlChars.Quote & WebPage & ControlChars.Quote
                Process.Start(CommandStr)
            Next WebPage
        Catch ex As Exception
            MsgBox("Unable to open " & Form1.AirportID & " Web page" & vbCr & _
            "(" & CommandStr.Trim(ControlChars.Quote) & ")", MsgBoxStyle.OkOnly, "EFB Document Manager")
        End Try
    End Sub
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    ' This sub calls the procedure to get the ERSA index and
    ' launches the NAIPS logon page for a Location Briefing.
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@

    Public Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click

        Me.Cursor = Cursors.WaitCursor

        ' First, make sure wx or notam (or both) are checked
        Form1.WXisChecked = GetWX.Checked
        Form1.NOTAMisChecked = GetNOTAM.Checked
        ' With neither box checked, nothing is sent and both boxes are re-checked for the next
        ' try.
        If Not Form1.WXisChecked And Not Form1.NOTAMisChecked Then
            MsgBox("At least one of WX or NOTAM must be requested", MsgBoxStyle.OkOnly, "EFB Document Manager")
            GetWX.Checked = True
            GetNOTAM.Checked = True
            Me.Cursor = Cursors.Default
            Exit Sub
        End If

        ' If we don't have our login credentials, get them now, or expire trying.
        If Form1.NISUsername = "" Then GetNISLogonFromRegistry()

        ' Check to see if we have an ERSA index in memory. If not, see if we have a file index we can load.
        ' If not, obtain the index online. If that fails, expire.

        If Not ERSAIndexInMemory Then
            If ERSAIndexFileCurrent Then
                LoadERSAIndex()
            Else
                GetCurrentERSAIndex()
            End If
            If Not ERSAIndexInMemory Then
                Exit Sub
            End If
        End If

        ' At this point, we have an ERSA index in memory. If we need an airport ID, get it.
        ' If the airport from Form1 is an "*UNL" string, we want to enter a user ID.
        If Form1.CommandLineStart = False Then
            ' Form4 may return "*UNL", in which case the ID is typed into Form6. The ERSA check
            ' that follows only sets ERSAIDFound and AIPAirportName.
            Form1.WhoCallsForm4 = "LOCBRIEF"
            SelUserAirportID = New Form4
            SelUserAirportID.ShowDialog()
        End If

        If Form1.AirportID = "*UNL" Then
            ' Get or Enter the UserID
            Form1.WhoCallsForm6 = "OZLOC"
            Form1.EnterUserAirportID = New Form6
            Form1.EnterUserAirportID.Text = "Enter Location ID"
            Form1.EnterUserAirportID.ShowDialog()

            ' We have a new ID. When user hits "Submit", see if it checks out against ERSA index
            ValidateIDAgainstERSA(UnusedIndex)
        End If

        ' An empty ID opens no logon page.
        If Form1.AirportID = "" Then
            Me.Cursor = Cursors.Default
            Exit Sub
        End If
        ' Having done all of that, we now have a valid ID. We need to log ourselves onto NIS
        ' We pass the the work to another window which will look after everything including calling
        ' the logon page and submitting the response (or returning an error).
        Try
            ' Location and area briefings load the same logon URL in a hidden Form8.
            ' WhoCallsBrowsa ("NAIPSLocation" or "NAIPSArea") is what tells them apart.
            Form1.WhoCallsBrowsa = "NAIPSLocation"
            Form1.Browsa = New Form8
            Form1.Browsa.WebBrowser1.Url = New System.Uri(Form1.LogonURL)
            Form1.Browsa.Width = 1100
            Form1.Browsa.Height = 900
            Form1.Browsa.Hide()

        Catch ex As Exception
            ' After this message, the application ends.
            MsgBox("Unable to access NAIPS at this time", MsgBoxStyle.OkOnly, "EFB Document Manager")
            End
        End Try

        If My.Computer.FileSystem.DirectoryExists(Form1.AirportPath) Then
            If Directory.GetFiles(Form1.AirportPath).Length > 0 Then
                Form1.Button3.Enabled = True    ' ... Remove Documents
                Form1.Button4.Enabled = True    ' ... View Document
            End If
        End If
        Me.Cursor = Cursors.Default
    End Sub
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    '<<<<<<  gets AUS NIS Username & Password from registry or fails >>>>>>>
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    Public Sub GetNISLogonFromRegistry()
        Try
            Dim MemStickLoc As Integer = 0
            Dim sLocationBriefing As String 'set to either laptop or memory stick path for registry.

            ' Note that this is in a different place depending on usb or laptop install
            ' so check both.
            MemStickLoc = InStr(1, UCase(Form1.PFMSFoldername), "POCKETFMSONU3", CompareMethod.Binary)

            ' The folder name is upper-cased before the test, so case is ignored. The result
            ' chooses between the two registry keys.
            If MemStickLoc > 0 Then
                sLocationBriefing = "HKEY_CURRENT_USER\Software\WADMEMSTICK\PocketFMS\AUSWXSettings"
            Else
                sLocationBriefing = "HKEY_CURRENT_USER\Software\WAD\PocketFMS\AUSWXSettings"
            End If

            ' GetValue returns Nothing for a missing key or value. The test below treats Nothing
            ' and "" alike for strings, and either one ends the application.
            Form1.NISUsername = My.Computer.Registry.GetValue(sLocationBriefing, "ASAUsername", Nothing)
            Form1.NISPassword = My.Computer.Registry.GetValue(sLocationBriefing, "ASAPassword", Nothing)
        Catch ex As Exception
            MsgBox("To obtain an Australian location briefing, you must first enter " _
            & "your NIS login credentials in File>Properties>WX", MsgBoxStyle.OkOnly, _
            "EFB Document Manager")
            End
        End Try
        If Form1.NISUsername = Nothing Or Form1.NISPassword = Nothing Then
            MsgBox("To obtain an Australian location briefing, you must first enter " _
            & "your NIS login credentials in File>Properties>WX", MsgBoxStyle.OkOnly, _
            "EFB Document Manager")
            End

        End If
    End Sub
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    ' This sub logs on the user to Airservices Australia NIS
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    Public Sub LogonToNIS()
        Dim inputs As HtmlElementCollection
        Dim attributeValue As String
        Dim item As HtmlElement
        Dim attributeName As String
        Dim newUser, newPassword As HtmlElement
        Try
            ' The logon page must already be loaded in Form1.Browsa, and any exception here ends
            ' the application. Fields are matched on the name attributes "UserName" and
            ' "Password", and the button on the value "Submit".
            inputs = Form1.Browsa.WebBrowser1.Document.GetElementsByTagName("Input")
            For Each item In inputs
                attributeValue = item.GetAttribute("name")
                If attributeValue = "UserName" Then
                    item.SetAttribute("Value", Form1.NISUsername)
                End If
            Next

            inputs = Form1.Browsa.WebBrowser1.Document.GetElementsByTagName("Input")
            For Each newPassword In inputs
                attributeName = newPassword.GetAttribute("name")
                If attributeName = "Password" Then
                    newPassword.SetAttribute("Value", Form1.NISPassword)
                End If
            Next

            inputs = Form1.Browsa.WebBrowser1.Document.GetElementsByTagName("Input")
            For Each newUser In inputs
                ' Every input whose value is "Submit" gets clicked.
                If newUser.GetAttribute("value").Equals("Submit") Then
                    newUser.InvokeMember("click")
                End If
            Next
        Catch ex As Exception
            MsgBox("Unable to login to NIS with the credentials provided.", MsgBoxStyle.OkOnly, "EFB Document Manager")
            End
        End Try
    End Sub
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    ' This sub launches the location briefing page
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    Public Sub BrowseLocationBriefing()
        Form1.WhoCallsBrowsa2 = "NAIPSLocation"
        Try
            Form1.Browsa2 = New Form10
            Form1.Browsa2.WebBrowser1.Url = New System.Uri(Form1.LocationURL)
            Form1.Browsa2.Width = 1100
            Form1.Browsa2.Height = 900
            Form1.Browsa2.Hide()

        Catch ex As Exception
            MsgBox("Unable to access Location Briefing at this time.", MsgBoxStyle.OkOnly, "EFB Document Manager")
            End
        End Try
    End Sub
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    ' This sub autocompletes the location in the location briefing webpage.
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    Public Sub AutoCompleteLocationBriefing()
        Dim inputs As HtmlElementCollection
        Dim attributeValue As String
        Dim item, chkbox, wxbtn, clk As HtmlElement
        Try
            inputs = Form1.Browsa2.WebBrowser1.Document.GetElementsByTagName("input")
            For Each item In inputs
                attributeValue = item.GetAttribute("id")
                If attributeValue = "Locations_0_" Then
                    item.SetAttribute("Value", Form1.AirportID)
                End If
            Next
            ' Deselect NOTAM if not requested
            If Not Form1.NOTAMisChecked Then
                ' InvokeMember("click") toggles the box, so this deselects only when the page
                ' shows it checked. The name matched here is "NOTAM", while the area page uses
                ' "Notam".
                inputs = Form1.Browsa2.WebBrowser1.Document.GetElementsByTagName("Input")
                For Each chkbox In inputs
                    attributeValue = chkbox.GetAttribute("name")
                    If attributeValue = "NOTAM" Then
                        chkbox.InvokeMember("click")
                    End If
                Next
            End If

            ' Deselect WX if not requested
            If Not Form1.WXisChecked Then
                inputs = Form1.Browsa2.WebBrowser1.Document.GetElementsByTagName("Input")
                For Each wxbtn In inputs
                    attributeValue = wxbtn.GetAttribute("name")
                    If attributeValue = "Met" Then
                        wxbtn.InvokeMember("click")
                    End If
                Next
            End If

            ' click the appropriate get briefing button https://www.airservicesaustralia.com/naips/Briefing/Location
            Form1.WhoCallsBrowsa2 = "NAIPSBriefing"

            ' WhoCallsBrowsa2 is set to "NAIPSBriefing" before Submit. NAIPSBriefing2EFB saves a
            ' location briefing only under that value.
            inputs = Form1.Browsa2.WebBrowser1.Document.GetElementsByTagName("Input")
            For Each clk In inputs
                If clk.GetAttribute("value").Equals("Submit") Then
                    clk.InvokeMember("click")
                End If
            Next
        Catch ex As Exception
            MsgBox("Unable to access Location Briefing at this time.", MsgBoxStyle.OkOnly, "EFB Document Manager")
            End
        End Try
    End Sub
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    ' This sub launches the NAIPS logon page for an area briefing.
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@

    Public Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        Me.Cursor = Cursors.WaitCursor
        ' See if at least one document has been requested
        Form1.WXisChecked = GetWX.Checked
        Form1.NOTAMisChecked = GetNOTAM.Checked
        If Not Form1.WXisChecked And Not Form1.NOTAMisChecked Then
            MsgBox("At least one of WX or NOTAM must be requested", MsgBoxStyle.OkOnly, "EFB Document Manager")
            GetWX.Checked = True
            GetNOTAM.Checked = True
            Me.Cursor = Cursors.Default
            Exit Sub
        End If

        ' If we don't have our login credentials, get them now, or expire trying.
        If Form1.NISUsername = "" Then GetNISLogonFromRegistry()

        ' At this point you may want the ability to select an airportID, so we have a WxArea. If it 
        ' came from the command line, the WxID was already transferred from Form1.
        ' We have done all of the prep - let's log on to the NAIPS site.

        If Not Form1.CommandLineStart Then
            ' In interactive use, WxIDFound becomes True only if Form4 leaves a non-empty
            ' WxAreaID. On command-line start, Form3_Load has already set it.
            Form1.WxIDFound = False
            Form1.WhoCallsForm4 = "AREABRIEF"
            SelUserAirportID = New Form4
            SelUserAirportID.ShowDialog()
            If (Form1.WxAreaID <> "") Then
                Form1.WxIDFound = True
            End If

        End If

        ' Without an area ID, no logon page is opened. Only a command-line start shows a message.
        If Form1.WxIDFound Then

            Try
                Form1.WhoCallsBrowsa = "NAIPSArea"
                Form1.Browsa = New Form8
                Form1.Browsa.WebBrowser1.Url = New System.Uri(Form1.LogonURL)
                Form1.Browsa.Width = 1020
                Form1.Browsa.Height = 900
                Form1.Browsa.Hide()

            Catch ex As Exception
                MsgBox("Unable to access NAIPS at this time", MsgBoxStyle.OkOnly, "EFB Document Manager")
                End
            End Try
        ElseIf Form1.CommandLineStart Then
            ' unknown AreaID
            MsgBox("WxArea ID not known at this airport. Try nearby.", MsgBoxStyle.OkOnly, "EFB Document Manager")
        End If
        ' Unblock the buttons for save etc
        If My.Computer.FileSystem.DirectoryExists(Form1.AirportPath) Then
            If Directory.GetFiles(Form1.AirportPath).Length > 0 Then
                Form1.Button3.Enabled = True    ' ... Remove Documents
                Form1.Button4.Enabled = True    ' ... View Document
            End If
        End If

        Me.Cursor = Cursors.Default
    End Sub
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    ' This sub loads the AU ID area index into memory
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    Public Sub LoadAreaIndex()
        Dim EOFbool As Boolean
        Dim AreaListIndex As Integer = 0

        ' First, blank out the first 1500 entries.
        For AreaListIndex = 0 To 1500
            Form1.AusAirportList(AreaListIndex, 0) = ""
            Form1.AusAirportList(AreaListIndex, 1) = ""
        Next

        AreaIndexInMemory = False
        EOFbool = False

        Using objWXAreaReader As _
                New Microsoft.VisualBasic.FileIO.TextFieldParser(AreaIndex)
            Dim Entry As String()
            objWXAreaReader.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.Delimited
            objWXAreaReader.SetDelimiters(vbTab)

            ' Skip the header lines up to the "***" marker.
            Try
                Do Until objWXAreaReader.EndOfData Or EOFbool
                    Entry = objWXAreaReader.ReadFields()
                    ' Rows up to and including the first one whose first field starts with "***"
                    ' are header. If no such row exists, the reader ends here, no rows load, and
                    ' the index is still marked in memory with AusTotal 0.
                    If Microsoft.VisualBasic.Left(Entry(0), 3) = "***" Then EOFbool = True
                Loop
            Catch
                ERSACycleInMemory = False
                MsgBox("Error processing Airport Area index.", MsgBoxStyle.OkOnly, "EFB Document Manager")
                Exit Sub
            End Try
            ' The AirportID is the [0] value, and return the last 2 characters of the Areaid.

            AreaListIndex = 0

            Try
                Do Until objWXAreaReader.EndOfData
                    AreaListIndex += 1
                    Entry = objWXAreaReader.ReadFields()
                    Form1.AusAirportList(AreaListIndex, 0) = Trim(Entry(0))
                    ' Only the last two characters of the area field are kept. GetWXAreaID returns
                    ' these, and they become WxAreaID.
                    Form1.AusAirportList(AreaListIndex, 1) = Microsoft.VisualBasic.Right(Trim(Entry(1)), 2)
                Loop
                AreaIndexInMemory = True
                AusTotal = AreaListIndex
            Catch
                AreaIndexInMemory = False
                MsgBox("Error processing Airport Area index.", MsgBoxStyle.OkOnly, "EFB Document Manager")
                Exit Sub
            End Try
        End Using
    End Sub
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    ' This sub launches the NAIPS area briefing webpage
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    Public Sub BrowseAreaBriefing()
        Form1.WhoCallsBrowsa2 = "NAIPSArea"
        Try
            Form1.Browsa2 = New Form10
            Form1.Browsa2.WebBrowser1.Url = New System.Uri(Form1.AreaURL)
            Form1.Browsa2.WebBrowser1.Refresh()
            Form1.Browsa2.Hide()

        Catch ex As Exception
            MsgBox("Unable to access NAIPS at this time.", MsgBoxStyle.OkOnly, "EFB Document Manager")
            End
        End Try
    End Sub
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    ' This sub autocompletes the area in the area briefing webpage.
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    Public Sub AutoCompleteAreaBriefing()
        Dim Inputs As HtmlElementCollection
        Dim attributeValue As String
        Dim item, chkbox, wxbtn, clk As HtmlElement
        Try
            iCounter = 0 ' for area combobox
            Inputs = Form1.Browsa2.WebBrowser1.Document.GetElementsByTagName("input")
            For Each item In Inputs
                attributeValue = item.GetAttribute("name")
                If attributeValue = "BriefingArea1" Then
                    ' The field gets "9", then the two-character area, then "0". Area "20" becomes
                    ' "9200".
                    item.SetAttribute("Value", "9" & Form1.WxAreaID & "0")
                End If
            Next

            ' Deselect NOTAM if not requested
            If Not Form1.NOTAMisChecked Then
                Inputs = Form1.Browsa2.WebBrowser1.Document.GetElementsByTagName("Input")
                For Each chkbox In Inputs
                    attributeValue = chkbox.GetAttribute("name")
                    If attributeValue = "Notam" Then
                        chkbox.InvokeMember("click")
                    End If
                Next
            End If

            ' Deselect WX if not requested
            If Not Form1.WXisChecked Then
                Inputs = Form1.Browsa2.WebBrowser1.Document.GetElementsByTagName("Input")
                For Each wxbtn In Inputs
                    attributeValue = wxbtn.GetAttribute("name")
                    If attributeValue = "Met" Then
                        wxbtn.InvokeMember("click")
                    End If
                Next
            End If

            ' click the appropriate get briefing button
            Form1.WhoCallsBrowsa2 = "NAIPSAreaBriefingResults"
            ' The same applies here: NAIPSBriefing2EFB saves an area briefing only under
            ' "NAIPSAreaBriefingResults".
            Inputs = Form1.Browsa2.WebBrowser1.Document.GetElementsByTagName("Input")
            For Each clk In Inputs
                If clk.GetAttribute("value").Equals("Submit") Then
                    clk.InvokeMember("click")
                End If
            Next
        Catch ex As Exception
            MsgBox("Unable to access NAIPS at this time.", MsgBoxStyle.OkOnly, "EFB Document Manager")
            End
        End Try
    End Sub
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    ' This sub saves a NAIPS briefing to the EFB
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    Public Sub NAIPSBriefing2EFB()
        ' The briefing is read from Form1.RawString. WhoCallsBrowsa2 and marker text in the page
        ' together decide whether it is saved as a location or an area briefing. Any exception
        ' ends the application.
        Dim startpointer, endpointer As Integer
        Dim yyyymmddStr, DocStr2 As String
        Me.Cursor = Cursors.WaitCursor
        Try
            ' The +22 is the length of <pre class="briefing">, so the text starts right after the
            ' tag. If the tag is missing, InStr gives 0 and the start becomes 22.
            startpointer = InStr(1, Form1.RawString, "<pre class=""briefing"">") + 22
            ' Note, the endpointer may get modified if necessary once the DocStr has been parsed into
            ' a single string (like a Location Briefing) or into multiple strings (like area briefing)
            endpointer = InStr(startpointer, Form1.RawString, "</pre>") - 1
            ' This takes everything from the start up to the character before "</pre>".
            DocStr2 = Mid(Form1.RawString, startpointer, endpointer - startpointer + 1)
            ' Each LF becomes CRLF, so the saved text file has Windows line ends.
            DocStr2 = Replace(DocStr2, vbLf, vbNewLine)
            ' The last line contained in the notams section contains the filing date and time.
            ' Use this to create the EFB doc name - yyyymmdd only. Time not unique.
            yyyymmddStr = Mid(DocStr2, 16, 2) & Mid(DocStr2, 13, 2) & Mid(DocStr2, 10, 2)
            ' An area briefing with no airport has no airport folder to set up.
            If Form1.AirportID <> "" Then Form1.SetupEFBAirportPath()
            ' This runs on every save. CreateDirectory does nothing if the folder already exists.
            My.Computer.FileSystem.CreateDirectory(Form1.EFBPath & "_Area Briefings\")

            ' Now do the dirty work to get rid of any previous files before
            ' we write a new one for the current date. Because Airservices's backend only
            ' seems to give us the latest ERSA FAC doc & NOTAMs & WX, we don't have to look
            ' too many files back in the folder for a match. If we get the NOTAM, we should 
            ' delete the old NOTAM file. Same for WX. If we get a both, we need to delete the last 2.

            ' First, check to make sure that we're not deleting the location briefing doc if
            ' it's the briefing that we're doing again. If the area and location filenames
            ' are the same, both checks below will fail to find a match. You're OK.
            ' An Area briefing will be done in both the EFB 'region' directory and in the 
            ' airport directory. Delete both appropriately.

            If Form1.WhoCallsBrowsa2 = "NAIPSBriefing" And Not InStr(1, Form1.RawString, "LocationResults") = 0 Then
                ' delete from airport path
                ' It looks for the next sequentially-named file that matches the pattern.
                PrevFilename = Form1.AirportPath & Dir(Form1.AirportPath & Form1.AirportID & "_Location Briefing" & "*.txt", _
                    Microsoft.VisualBasic.FileAttribute.Normal)

                ' Dir returns the first matching name, or "" when there is none. In the empty case
                ' PrevFilename is just the folder, FileExists is False for a folder, and nothing
                ' is deleted. At most one earlier file per pattern is removed on each save.
                If My.Computer.FileSystem.FileExists(PrevFilename) = True Then
                    My.Computer.FileSystem.DeleteFile(PrevFilename)
                End If

            ElseIf Form1.WhoCallsBrowsa2 = "NAIPSAreaBriefingResults" And Not InStr(1, Form1.RawString, "Area Briefing Results") = 0 Then

                ' delete from EFB\_airportBYregion
                PrevFilename = Form1.EFBPath & "_Area Briefings\" & Dir(Form1.EFBPath & _
                    "_Area Briefings\Area" & Form1.WxAreaID & " Briefing*.txt", Microsoft.VisualBasic.FileAttribute.Normal)
                ' The same rule as above applies to the shared area folder. The airport folder
                ' copy is handled next.
                If My.Computer.FileSystem.FileExists(PrevFilename) = True Then
                    My.Computer.FileSystem.DeleteFile(PrevFilename)
                End If

                ' delete from airport path
                PrevFilename = Form1.AirportPath & Dir(Form1.AirportPath & "Area" & Form1.WxAreaID & " Briefing*.txt", _
                    Microsoft.VisualBasic.FileAttribute.Normal)

                If Form1.AirportID <> "" And My.Computer.FileSystem.FileExists(PrevFilename) = True Then
                    My.Computer.FileSystem.DeleteFile(PrevFilename)
                End If
            End If

            ' Now write the new file...
            If Form1.WhoCallsBrowsa2 = "NAIPSBriefing" And Not InStr(1, Form1.RawString, "LocationResults") = 0 Then
                ' A file is written only when the page text confirms the result type
                ' ("LocationResults" or "Area Briefing Results"). Any other page saves nothing and
                ' deletes nothing.
                Form1.EFBDocname = Form1.AirportID & "_Location Briefing " & yyyymmddStr & ".txt"
                ' Write to airport path only for location briefings.
                My.Computer.FileSystem.WriteAllText(Form1.AirportPath & Form1.EFBDocname, DocStr2, True, System.Text.Encoding.ASCII)

            ElseIf Form1.WhoCallsBrowsa2 = "NAIPSAreaBriefingResults" And Not InStr(1, Form1.RawString, "Area Briefing Results") = 0 Then
                Form1.EFBDocname = "Area" & Form1.WxAreaID & " Briefing " & yyyymmddStr & ".txt"
                ' Area briefings go to both the shared "_Area Briefings" folder and, when there is an
                ' airport, its folder, matching the two deletions above. WriteAllText appends, so a
                ' same-named file that survived the deletions grows instead of being replaced.
                My.Computer.FileSystem.WriteAllText(Form1.EFBPath & "_Area Briefings\" & Form1.EFBDocname, DocStr2, True, System.Text.Encoding.ASCII)
                If Form1.AirportID <> "" Then My.Computer.FileSystem.WriteAllText(Form1.AirportPath & Form1.EFBDocname, DocStr2, True, System.Text.Encoding.ASCII)
            End If

        Catch ex As Exception
            MsgBox("Unable to save briefing.", MsgBoxStyle.OkOnly, "EFB Document Manager")
            End
        End Try
        Me.Cursor = Cursors.Default
    End Sub
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    '<<<<<<  returns AU AreaID for ID  >>>>>>
    ' @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
    ' Search the airport list for the ID and return the area ID stored beside it.
    Public Function GetWXAreaID(ByVal Airport As String) As String
        ' This is a linear scan from row 1 that stops at the first blank ID. It returns "" when
        ' the airport is absent, and callers treat "" as no area.
        Dim Index As Integer
        Dim foundbool As Boolean
        GetWXAreaID = ""
        Index = 1
        foundbool = False

        Do Until foundbool = True Or Form1.AusAirportList(Index, 0) = ""
            If Airport = Form1.AusAirportList(Index, 0) Then
                ' We have a match, so we want the ID value associated with this index.
                foundbool = True
            End If
            Index = Index + 1
        Loop
        ' Index has already moved one past the match, hence Index − 1.
        If foundbool = True Then
            ' We've got a winner! Subtract 1 from the Index and we have the ID string.
            GetWXAreaID = Form1.AusAirportList(Index - 1, 1)
        End If

    End Function
End Class
