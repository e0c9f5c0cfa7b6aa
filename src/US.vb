''' <summary>
''' A form that makes sure the US airport index for the current cycle is in memory, then lets the
''' user open an airport's A/FD web entry, download its A/FD PDF, or open its web pages. On load,
''' the tag at the head of the local index file is compared with the cycle date string. If they
''' match, the file is loaded into the shared Form1.USAirportList; otherwise a fresh copy is
''' downloaded first, and the program ends if neither works. ValidateIDAgainstUSIndex searches that
''' list, and its sign tells the button handlers whether a PDF name is known. US2EFB copies selected
''' slices of Form1.RawString into an HTML file in the airport folder.
''' </summary>
Public Class US

    Public A_FDStr As String 'URL string from FAA
    Public A_FDpdf As String 'PDF name
    Public CommandStr As String 'For running a shell

    Public USDateStr As String 'US airport index string tag
    Public USIndex As String 'Filename for US PFMS Index
    Public ExistingIndexDate As String 'Date of index on local disk
    Private CycleIndex As Integer 'index to cycle being created
    ''' <summary>
    ''' Row into Form1.USAirportList returned by ValidateIDAgainstUSIndex, where 0 means not found.
    ''' </summary>
    Private ListIndex As Integer  'Pointer into an Index array.
    Private FAAIndexInMemory As Boolean ' Self explanatory
    ''' <summary>
    ''' Set only when the tag read from the local index file equals USDateStr.
    ''' </summary>
    Private USIndexFileCurrent As Boolean ' Index file version correct
    Private USIDFound As Boolean ' Set true if ID found in Index
    Private USIndexInMemory As Boolean ' Self explanatory
    Private FAACycleDates(31) As Date ' Effective changes date
    Private FAACurrentDate As Date 'Computed
    Private NextFAADate As Date ' Also
    Private FileInformation As System.IO.FileInfo ' For getting date/time of a file
    Private TempCreated As Date ' For temporary creation date
    Private SelUserAirportID As Form4


    Public Sub US_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CenterToParent()

        USIndex = Form1.IndexPath & "usindex"
        USIndexInMemory = False
        USIndexFileCurrent = False
        ' The invariant culture keeps the month abbreviation the same on every locale (two-digit
        ' day, three-letter month, four-digit year, no separators), so the string can match the
        ' tag stored in the index file.
        USDateStr = Form1.GetCycleDate(Form1.CycleIndex, "US").ToString("ddMMMyyyy", Globalization.CultureInfo.InvariantCulture)

        If My.Computer.FileSystem.FileExists(USIndex) Then
            Using USIndexReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(USIndex)
                USIndexReader.TextFieldType = FileIO.FieldType.Delimited
                USIndexReader.SetDelimiters(vbTab)
                ' Only the first field of the first line is read, which is the cycle tag that
                ' LoadUSIndex also skips past.
                ExistingIndexDate = USIndexReader.ReadFields()(0)
            End Using
        End If
        ' When no index file exists, ExistingIndexDate is still Nothing, which VB compares as an
        ' empty string, so the test fails and a download follows.
        If ExistingIndexDate = USDateStr Then
            USIndexFileCurrent = True
        End If

        If USIndexFileCurrent Then
            LoadUSIndex()
        Else
            GetCurrentUSIndex()
        End If

        ' LoadUSIndex and GetCurrentUSIndex both return after a message box on failure without
        ' setting the flag, and End then stops the whole application, because every button depends
        ' on the list.
        If Not USIndexInMemory Then
            End
        End If

        ' Captions are tailored only when an airport was supplied at startup; otherwise the ID is
        ' chosen through Form4 when a button is clicked.
        If Form1.CommandLineStart Then
            Me.Text = Form1.AirportID & " " & Form1.PFMSAirportName
            Button1.Text = "FAA Airport/Facility Directory for " &
                Form1.AirportID
            Button2.Text = "FAA Airport/Facility Directory PDF for " &
                Form1.AirportID
            'Enable web page if URL exists
            If Not Form1.AirportURL = "????" Then
                ' Button5 is enabled only here, so it stays disabled unless a URL other than
                ' "????" is known.
                Button5.Text = "Web page for " & Form1.AirportID
                Button5.Enabled = True
            Else
                Button5.Text = Form1.AirportID & " doesn't have a Web page"
            End If
        End If
    End Sub

    Public Sub US_FormClosing(ByVal sender As System.Object, ByVal e As _
                System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Cursor = Cursors.Default

    End Sub

    Public Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        If Not Form1.CommandLineStart Then
            Form1.WhoCallsForm4 = "US"
            SelUserAirportID = New Form4()
            SelUserAirportID.ShowDialog()
        End If

        Cursor = Cursors.WaitCursor
        USIDFound = False
        ' The lookup returns a negative row when a PDF name is present, and Math.Abs folds both
        ' signs into "found", so the web entry works with or without a PDF.
        ListIndex = Math.Abs(ValidateIDAgainstUSIndex(Form1.AirportID))
        If Not ListIndex = 0 Then
            USIDFound = True
            Form1.AIPAirportName = Form1.USAirportList(ListIndex, 1)
            A_FDStr = "https://nfdc.faa.gov/nfdcApps/airportLookup/" & _
            "airportDisplay.jsp?category=nasr&airportId=" & Form1.AirportID
            Cursor = Cursors.Default

            Try
                Form1.WhoCallsBrowsa = "US"
                ' A new browser form is created on each click and stored in the shared
                ' Form1.Browsa.
                Form1.Browsa = New Form8

                Form1.Browsa.WebBrowser1.Url = New Uri(A_FDStr)
                Form1.Browsa.WebBrowser1.Refresh()
                Form1.Browsa.Text = "Obtaining A/FD entry for " & _
                        Form1.AIPAirportName

                Form1.Browsa.Show()


            Catch ex As Exception
                MsgBox("Unable to access A/FD.", , "EFB Document Manager")
                Cursor = Cursors.Default
                Exit Sub
            End Try
        Else
            ' An empty ID means nothing was chosen, so no message is shown.
            If Not (Form1.AirportID = "") Then
                MsgBox(Form1.AirportID & " not found in the A/FD database.", , _
                        "EFB Document Manager")
            End If
        End If
        Cursor = Cursors.Default
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        Dim USPdfPath As String 'Path + filename of PDF
        Dim USPdfName As String 'PDF name within the subdirectory
        Dim PDFprocess As New Process   'Used to open a PDF file
        Dim PdfClient As Net.WebClient 'Used to fetch PDF file documents

        If Not Form1.CommandLineStart Then
            Form1.WhoCallsForm4 = "USPDF"
            SelUserAirportID = New Form4()
            SelUserAirportID.ShowDialog()
        End If

        Cursor = Cursors.WaitCursor
        USIDFound = False
        ListIndex = ValidateIDAgainstUSIndex(Form1.AirportID)

        ' Only a negative result goes on, meaning the ID was found and has a PDF name. A 0 (not
        ' found) or a positive row (found without a PDF name) both drop to the message in the Else
        ' branch.
        If Not ListIndex >= 0 Then

            ListIndex = Math.Abs(ListIndex)
            USIDFound = True
            Form1.AIPAirportName = Form1.USAirportList(ListIndex, 1)
            PdfClient = New Net.WebClient()

            Form1.SetupEFBAirportPath()
            ' For ID "ABC" the local file is "ABC_AFD_" plus USDateStr plus ".pdf", so each cycle
            ' gets its own file.
            USPdfName = Form1.AirportID & "_AFD_" & USDateStr & ".pdf"
            USPdfPath = Form1.AirportPath & USPdfName

            Try
                ' Column 2 of the index row holds the PDF file name, which is appended to the
                ' download base path.
                PdfClient.DownloadFile(
                    "http://aeronav.faa.gov/pdfs/" & Form1.USAirportList(ListIndex, 2), USPdfPath)


            Catch ex As Exception
                ' The client is disposed on both the failure path and the success path below.
                PdfClient.Dispose()
                MsgBox("AFD document not found for this airport.", , _
                        "EFB Document Manager")
                Cursor = Cursors.Default
                Exit Sub
            End Try

            PdfClient.Dispose()

            If My.Computer.FileSystem.FileExists(USPdfPath) Then

                ' The path is wrapped in quotes before it is handed to Process.Start, which opens
                ' it through the shell's file association.
                CommandStr = """" & USPdfPath & """"
                Try
                    ' Open a PDF file
                    PDFprocess = System.Diagnostics.Process.Start(CommandStr)


                Catch ex As Exception
                    MsgBox("Unable to open the AFD PDF document.", ,
                           "EFB Document Manager")
                    Cursor = Cursors.Default
                    Exit Sub
                End Try
            Else
                MsgBox("AFD document not found for this airport.", , _
                        "EFB Document Manager")
            End If

        Else
            MsgBox("AFD document not found for this airport.", , _
                        "EFB Document Manager")
        End If

        ' This also runs after the not-found messages, so Form1's buttons reflect any file already
        ' in the airport folder.
        If My.Computer.FileSystem.DirectoryExists(Form1.AirportPath) Then
            If Not (System.IO.Directory.GetFiles(Form1.AirportPath).Length < 1) Then
                'Enable buttons, at least one file added
                Form1.Button3.Enabled = True 'Remove selected file(s)
                Form1.Button4.Enabled = True 'View airport documents
            End If
        End If
        Cursor = Cursors.Default
    End Sub


    Public Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Cursor = Cursors.Default
        Me.Close()
    End Sub

    ''' <summary>
    ''' Each WriteAllText call appends, so the old file is deleted first. Otherwise a second run
    ''' would stack a new copy onto the previous one.
    ''' </summary>
    Public Sub US2EFB()

        ' Parse the US data, extracting the contents of the A/FD for this
        ' airport.

        Dim EndPoint As Double
        Dim StartPoint As Double


        Cursor = Cursors.WaitCursor

        Try
            Form1.SetupEFBAirportPath()

            Form1.EFBDocname = Form1.AirportID & "_AFDdata" & USDateStr & ".htm"

            If My.Computer.FileSystem.FileExists(Form1.AirportPath & Form1.EFBDocname) Then
                Kill(Form1.AirportPath & Form1.EFBDocname)
            End If

            StartPoint = 1

            ' InStr positions are 1-based, and Mid(s, Start, End - Start) copies up to but not
            ' including the marker found, so this slice is everything before the head div.
            EndPoint = InStr(StartPoint, Form1.RawString, "<div id=""head"" >", CompareMethod.Text)

            My.Computer.FileSystem.WriteAllText(Form1.AirportPath & Form1.EFBDocname, Mid(Form1.RawString, StartPoint, EndPoint - StartPoint), True)

            ' Each later slice begins at the "</td>" itself, skipping the text between the
            ' previous marker and it.
            StartPoint = InStr(EndPoint, Form1.RawString, "</td>", CompareMethod.Text)

            EndPoint = InStr(StartPoint, Form1.RawString, "<!-- header", CompareMethod.Text)

            ' The end is found in three steps, the "<!-- header" comment, then the next "<td",
            ' then the next "<div", so the slice stops at that div.
            EndPoint = InStr(EndPoint, Form1.RawString, "<td", CompareMethod.Text)

            EndPoint = InStr(EndPoint, Form1.RawString, "<div", CompareMethod.Text)

            My.Computer.FileSystem.WriteAllText(Form1.AirportPath & Form1.EFBDocname, Mid(Form1.RawString, StartPoint, EndPoint - StartPoint), True)

            StartPoint = InStr(EndPoint, Form1.RawString, "</td>", CompareMethod.Text)

            EndPoint = InStr(StartPoint, Form1.RawString, "<div id=""footer"">", CompareMethod.Text)

            My.Computer.FileSystem.WriteAllText(Form1.AirportPath & Form1.EFBDocname, Mid(Form1.RawString, StartPoint, EndPoint - StartPoint), True)

            StartPoint = InStr(EndPoint, Form1.RawString, "</td>", CompareMethod.Text)

            ' Adding 7, the length of "</html>", keeps the closing tag in the last slice.
            EndPoint = InStr(StartPoint, Form1.RawString, "</html>", CompareMethod.Text) + 7

            My.Computer.FileSystem.WriteAllText(Form1.AirportPath & Form1.EFBDocname, Mid(Form1.RawString, StartPoint, EndPoint - StartPoint), True)


        Catch Exception1 As Exception
            MsgBox("Could not add the document to the EFB.", , "EFB Document Manager")
            Cursor = Cursors.Default
            Exit Sub
        End Try


        If My.Computer.FileSystem.DirectoryExists(Form1.AirportPath) Then
            If Not (System.IO.Directory.GetFiles(Form1.AirportPath).Length < 1) Then
                'Enable buttons, at least one file added
                Form1.Button3.Enabled = True 'Remove selected file(s)
                Form1.Button4.Enabled = True 'View airport documents
                Form1.Button5.Enabled = True 'View the documents of a flight plan
                Form1.RemoveAll.Enabled = True
            End If
        End If

        Cursor = Cursors.Default
    End Sub


    ''' <summary>
    ''' Downloads usindex.txt from the server path over the local index file and then loads it. On a
    ''' download failure it returns without loading, so USIndexInMemory stays False.
    ''' </summary>
    Public Sub GetCurrentUSIndex()
        Dim USIndexClient As New Net.WebClient

        Cursor = Cursors.WaitCursor
        Try
            USIndexClient.DownloadFile(Form1.PFMSServerPath & "usindex.txt", USIndex)
        Catch ex As Exception
            USIndexClient.Dispose()
            MsgBox("Could not obtain the current US airport index. Please try again later", , _
                    "EFB Document Manager")
            Cursor = Cursors.Default

            Exit Sub
        End Try
        USIndexClient.Dispose()
        If My.Computer.FileSystem.FileExists(USIndex) Then
            LoadUSIndex()
        Else
            MsgBox("Could not obtain the US airport index. Please try again later", , _
                    "EFB Document Manager")
            Cursor = Cursors.Default
        End If
    End Sub

    Public Sub LoadUSIndex()
        Dim InxItems() As String
        Dim Cnt As Integer

        ' Rows 0 through 21000 are blanked so that entries from an earlier, longer load cannot
        ' survive past the new ones. ValidateIDAgainstUSIndex stops at the first blank ID.
        For Cnt = 0 To 21000
            Form1.USAirportList(Cnt, 0) = ""
            Form1.USAirportList(Cnt, 1) = ""
            Form1.USAirportList(Cnt, 2) = ""
        Next

        'Parse the US Index
        USIndexInMemory = False

        Using USDocumentIndexReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(USIndex)
            USDocumentIndexReader.TextFieldType = FileIO.FieldType.Delimited
            USDocumentIndexReader.SetDelimiters(vbTab)
            ListIndex = 0
            ' The first line is the cycle tag. After a download, USDateStr takes the tag of the
            ' file actually loaded.
            USDateStr = USDocumentIndexReader.ReadFields()(0)
            Try
                While Not USDocumentIndexReader.EndOfData
                    ' The counter is incremented before each write, so data starts at row 1 and
                    ' row 0 stays blank for the "not found" result.
                    ListIndex = ListIndex + 1
                    ' A line with fewer than three fields raises an index error. The Catch then
                    ' leaves the flag False, and any rows already written stay in the list.
                    InxItems = USDocumentIndexReader.ReadFields()
                    Form1.USAirportList(ListIndex, 0) = Trim(InxItems(0)) ' ID
                    'Full airport name.
                    Form1.USAirportList(ListIndex, 1) = Trim(InxItems(1))
                    Form1.USAirportList(ListIndex, 2) = Trim(InxItems(2)) ' PDF name
                End While
            Catch ex As Exception
                USIndexInMemory = False
                MsgBox("Error loading the US airport index.", ,
                   "EFB Document Manager")
                Cursor = Cursors.Default
                Exit Sub
            End Try


        End Using
        USIndexInMemory = True
        Cursor = Cursors.Default
    End Sub


    Public Function ValidateIDAgainstUSIndex(ByVal Airport) As Integer
        Dim Cnt As Integer


        ' An empty ID returns 0 at once, skipping both the scan and the sign step.
        If Airport = "" Then
            ValidateIDAgainstUSIndex = 0
            Exit Function
        End If

        Dim Done As Boolean = False

        Cnt = 1

        ' A linear scan from row 1 that stops at a match or at the first blank ID.
        While Not (Done Or Form1.USAirportList(Cnt, 0) = "")
            If Airport = Form1.USAirportList(Cnt, 0) Then
                Done = True
            End If
            Cnt = Cnt + 1
        End While
        If Done Then
            ' Cnt was incremented once more after the match, so a match at row 3 leaves Cnt at 4
            ' and gives 3.
            ValidateIDAgainstUSIndex = Cnt - 1
        Else
            ValidateIDAgainstUSIndex = 0
        End If

        ' When nothing was found, this checks row 0, which LoadUSIndex blanks, so 0 stays 0.
        ' Otherwise a non-empty PDF name turns row 3 into -3.
        If Not (Form1.USAirportList(ValidateIDAgainstUSIndex, 2) = "") Then
            ValidateIDAgainstUSIndex = -ValidateIDAgainstUSIndex
        End If

        Return ValidateIDAgainstUSIndex
    End Function

    Public Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click

        Try
            ' Each entry is quoted and opened through the shell. The first failure leaves the loop
            ' and skips any remaining entries.
            For Each Web As Object In Form1.AirportWeb
                CommandStr = """" & Web & """"
                ' open a Web site
                System.Diagnostics.Process.Start(CommandStr)

            Next
        Catch ex As Exception
            ' The message shows the entry that failed, with its added quotes trimmed.
            MsgBox("Unable to open " & Form1.AirportID & " Web page" & vbCr & _
                   "(" & CommandStr.Trim(ControlChars.Quote) & ")", , _
                    "EFB Document Manager")
        End Try
    End Sub

End Class
