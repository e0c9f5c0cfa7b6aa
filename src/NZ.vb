' Keeps a list of New Zealand AIP aerodromes (ID, name, chart type "I" or "V") in rows 1 onward of
' Form1.NZAIPAirportList. Load fills it from a tab-delimited cache file when that file is under 4
' hours old; otherwise it downloads the AIP CHARTS page and parses it, and the parse rewrites the
' cache. ValidateIDAgainstNZAIP looks up Form1.AirportID in the list and sets AIPChartType, which
' CreateNZAIPChartname then needs, so those two always run in that order. GetSingleNZChart and
' GetAllNZChart both build Form1.EFBDoc from that lookup. Fields such as ListIndex and NZAIPTotal
' are shared by the parse, load and bulk-download routines.
Imports System.IO
Imports Microsoft.VisualBasic.FileIO


Public Class NZ
    Dim NZAIPIndex, CommandStr As String
    ''' <summary>
    ''' NZAIPIndexInMemory becomes True only after a parse or load runs to its end, and Load stops
    ''' early while it is False.
    ''' </summary>
    Dim NZAIPIDFound, NZAIPIndexFileCurrent, NZAIPIndexInMemory As Boolean
    Dim PrevFilename, AIPPath, AIPChartname, AIPChartType As String
    ''' <summary>
    ''' ListIndex counts entries while parsing or loading, and GetAllNZChart reuses it as its row
    ''' cursor; row 0 of the list is never filled.
    ''' </summary>
    Dim ListIndex, EndName, StartName, validateCount, AirportPointer, NextAirportPointer As Integer
    Dim NextChartPointer, StartID, NZAIPTotal, DocCount As Integer
    ''' <summary>
    ''' Handles for the airport folder window and the AIP web page that GetSingleNZChart opens.
    ''' </summary>
    Dim MyProcess1 As New Process()
    Dim MyProcess2 As New Process()
    Dim SelUserAirportID As Form4

    Public Sub NZ_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        CenterToParent()
        Me.Text = "NZ Documents"
        NZAIPIndex = Form1.IndexPath & "nzindex"

        NZAIPIndexFileCurrent = False
        NZAIPIndexInMemory = False
        AIPPath = "http://www.aip.net.nz/"

        If My.Computer.FileSystem.FileExists(NZAIPIndex) Then
            Dim NZAIPIndexInfo As FileInfo
            NZAIPIndexInfo = My.Computer.FileSystem.GetFileInfo(NZAIPIndex)
            Dim NZAIPIndexLastMod As Date
            NZAIPIndexLastMod = NZAIPIndexInfo.LastWriteTime
            ' index is current if rebuilt in the last 4 hours
            If DateDiff(DateInterval.Hour, NZAIPIndexLastMod, Now()) < 4 Then
                NZAIPIndexFileCurrent = True
            End If
        End If

        If Not NZAIPIndexInMemory Then
            If NZAIPIndexFileCurrent Then
                LoadNZAIPIndex()
            Else
                GetCurrentNZAIPIndex()
            End If
            ' If neither the cache nor the download produced a list, the command-line checks below
            ' are skipped and the buttons keep their designer state.
            If Not NZAIPIndexInMemory Then Exit Sub
        End If

        ' check to see if called from commandline start or via shortcut
        If Form1.CommandLineStart Then
            Me.Text = Form1.AirportID & " " & Form1.PFMSAirportName
            Button1.Enabled = False          ' Make NZAIP Aerodrom Button inactive
            ' Sets NZAIPIDFound and Form1.AIPAirportName for the ID passed at start-up.
            ValidateIDAgainstNZAIP()

            If NZAIPIDFound Then
                Button1.Text = "NZAIP Aerodrome Chart for " & Form1.AirportID
                Button1.Enabled = True
            Else
                Button1.Text = Form1.AirportID & " doesn't have an NZAIP Aerodrome Chart"
            End If

            ' "????" in Form1.AirportURL means the airport has no web page.
            If Form1.AirportURL <> "????" Then
                Button5.Text = "Web page for " & Form1.AirportID
                Button5.Enabled = True
            Else
                Button5.Text = Form1.AirportID & " doesn't have a Web page"
            End If

        End If

    End Sub
    Public Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Me.Cursor = Cursors.WaitCursor
        ' In interactive mode the cursor is reset before Form4 is shown modally, with
        ' WhoCallsForm4 set to "NZAIP", and AirportID is read only after the dialog closes.
        If Form1.CommandLineStart = False Then
            Me.Cursor = Cursors.Default
            Form1.WhoCallsForm4 = "NZAIP"
            SelUserAirportID = New Form4
            SelUserAirportID.ShowDialog()
        End If
        If Form1.AirportID = "*ALL" Then
            MsgBox("ALL option is not available for New Zealand charts.", _
                MsgBoxStyle.OkOnly, "EFB Document Manager")
        Else
            ' An empty ID skips the fetch.
            If Form1.AirportID = "" Then
            Else
                GetSingleNZChart()
            End If
        End If
        ' Enables Form1's buttons once the airport folder holds at least one file.
        If My.Computer.FileSystem.DirectoryExists(Form1.AirportPath) Then
            If Directory.GetFiles(Form1.AirportPath).Length > 0 Then
                Form1.Button3.Enabled = True
                Form1.Button4.Enabled = True
                Form1.Button5.Enabled = True
                Form1.RemoveAll.Enabled = True
            End If
        End If
        Me.Cursor = Cursors.Default

    End Sub
    ''' <summary>
    ''' Looks for every input element named btnAgree in the page of Form1's browser form and clicks
    ''' it; any exception while reaching the page or its elements ends in the generic access error.
    ''' </summary>
    Public Sub AgreeToConditions()
        Try
            ' Will try to agree to the terms and conditions and get the document automatically.

            Dim elColInputs As HtmlElementCollection = Form1.Browsa.WebBrowser1.Document.GetElementsByTagName("input")
            For Each InputElem As HtmlElement In elColInputs

                ' GetAttribute returns an empty string when the attribute is absent, so unnamed
                ' inputs simply don't match.
                If InputElem.GetAttribute("name").Equals("btnAgree") Then
                    InputElem.InvokeMember("click")
                End If
            Next

        Catch ex As Exception
            MsgBox("ERROR - Unable to access NZ AIP at this time.", _
                    MsgBoxStyle.OkOnly, "EFB Document Manager")
        End Try
    End Sub
    ''' <summary>
    ''' Downloads nothing. It looks up the ID, builds the chart name, prepares the airport folder
    ''' and sets Form1.EFBDoc to "&lt;ID&gt;_AERODROME_CHART.pdf" in it, then opens the folder and
    ''' the AIP home page.
    ''' </summary>
    Public Sub GetSingleNZChart()

        ValidateIDAgainstNZAIP()
        CreateNZAIPChartname()
        Form1.SetupEFBAirportPath()
        Form1.EFBDoc = Form1.AirportPath & Form1.AirportID & "_AERODROME_CHART.pdf"

        ' Starting a process on a folder path opens it in the shell's file browser.
        MyProcess1 = Process.Start(Form1.AirportPath)
        Try
            ' URLAvailable guards the launch; a false result and an exception both give the same
            ' message.
            If Form1.URLAvailable(AIPPath) Then
                MyProcess2 = Process.Start(AIPPath)
            Else
                MsgBox("ERROR - Unable to access NZ AIP at this time.", _
                       MsgBoxStyle.OkOnly, "EFB Document Manager")
            End If
        Catch ex As Exception
            MsgBox("ERROR - Unable to access NZ AIP at this time.", _
                   MsgBoxStyle.OkOnly, "EFB Document Manager")
        End Try

    End Sub
    ''' <summary>
    ''' Walks the list from row 1 until it reaches an empty ID, downloading each chart to its EFB
    ''' path. It overwrites Form1.AirportID as it goes and stops at the first failed download. For
    ''' example, with 3 entries and a failure on the second, the message reads "Error getting
    ''' document 1 - &lt;ID&gt;", because DocCount counts only completed downloads.
    ''' </summary>
    Public Sub GetAllNZChart()

        Dim wclient As New Net.WebClient

        Me.Cursor = Cursors.WaitCursor
        DocCount = 0
        ListIndex = 1

        Do While Form1.NZAIPAirportList(ListIndex, 0) <> ""
            Form1.AirportID = Form1.NZAIPAirportList(ListIndex, 0)
            ' Run for its side effect of setting AIPChartType, which the chart name depends on.
            ValidateIDAgainstNZAIP()
            CreateNZAIPChartname()
            Form1.SetupEFBAirportPath()
            Form1.EFBDoc = Form1.AirportPath & Form1.AirportID & "_AERODROME_CHART.pdf"
            ' With the old copy removed first, a failed download leaves no earlier chart in place.
            If My.Computer.FileSystem.FileExists(Form1.EFBDoc) Then
                My.Computer.FileSystem.DeleteFile(Form1.EFBDoc)
            End If

            Try
                wclient.DownloadFile(AIPPath & "pdf/" & AIPChartname, Form1.EFBDoc)
            Catch
                wclient.Dispose()
                MsgBox("Error getting document " & DocCount & " - " & Form1.AirportID)
                Me.Cursor = Cursors.Default
                Exit Sub
            End Try
            DocCount = DocCount + 1
            ListIndex = ListIndex + 1
            ' vbCr splits the button text across two lines.
            Button1.Text = "Downloading to EFB" & vbCr & DocCount.ToString & " of " & NZAIPTotal.ToString & " - " & Form1.AirportID
            Button1.Refresh()
        Loop
        wclient.Dispose()
        ' Restores the caption that the loop replaced with progress text.
        Button1.Text = "NZAIP Aerodrome Charts"
        MsgBox(DocCount & " documents have been downloaded to the EFB.", _
            MsgBoxStyle.OkOnly, "EFB Document Manager")
        Me.Cursor = Cursors.Default

    End Sub
    Public Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' close
        Close()
    End Sub
    ''' <summary>
    ''' Confirms the AIP site is reachable and points a hidden browser form (Form8) at it. It then
    ''' downloads the CHARTS navigation page into the cache path, reads that page into
    ''' Form1.RawString, deletes the file and lets ParseNZAIPIndex write the real cache to the same
    ''' path.
    ''' </summary>
    Public Sub GetCurrentNZAIPIndex()

        Dim wclient As New Net.WebClient
        Me.Cursor = Cursors.WaitCursor
        Form1.WhoCallsBrowsa = "NZAIP"

        Try
            If Form1.URLAvailable(AIPPath) Then
                Form1.Browsa = New Form8
                Form1.Browsa.WebBrowser1.Url = New System.Uri(AIPPath)
                Form1.Browsa.WebBrowser1.Hide()
            Else
                MsgBox("ERROR - Unable to access NZ AIP at this time.", _
                       MsgBoxStyle.OkOnly, "EFB Document Manager")
                wclient.Dispose()
                Me.Cursor = Cursors.Default
                Exit Sub
            End If
        Catch ex As Exception
            MsgBox("ERROR - Unable to access NZ AIP at this time.", _
                   MsgBoxStyle.OkOnly, "EFB Document Manager")
            wclient.Dispose()
            Me.Cursor = Cursors.Default
            Exit Sub
        End Try

        ' Get the Index file
        If My.Computer.FileSystem.FileExists(NZAIPIndex) Then
            ' The old cache is cleared before the page is downloaded to the same path.
            Kill(NZAIPIndex)
        End If

        Try
            wclient.DownloadFile(AIPPath & "NavWalk.aspx?section=CHARTS", NZAIPIndex)
        Catch
            wclient.Dispose()
            MsgBox("Could not obtain the AIP index.", _
                MsgBoxStyle.OkOnly, "EFB Document Manager")
            Me.Cursor = Cursors.Default
            Exit Sub
        End Try


        If My.Computer.FileSystem.FileExists(NZAIPIndex) Then
            ' read the downloaded page, then rebuild the index from it
            Form1.RawString = My.Computer.FileSystem.ReadAllText(NZAIPIndex)
            ' The downloaded page must be removed before parsing, because ParseNZAIPIndex appends
            ' cache lines to this path and would otherwise append them after the HTML.
            If My.Computer.FileSystem.FileExists(NZAIPIndex) Then
                Kill(NZAIPIndex)
            End If
            'Load NZAIP Index into memory
            ParseNZAIPIndex()
        Else
            MsgBox("Could not obtain the AIP index.", _
                MsgBoxStyle.OkOnly, "EFB Document Manager")
        End If

        wclient.Dispose()
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Clears rows 0 to 1000 of the list, then scans Form1.RawString from the first `&lt;h2
    ''' class="home"&gt;`. At each step it jumps to the nearer of the next "pdf/" or "tree=" marker,
    ''' reads a name and a 4-character ID, and appends one tab-separated line per entry to the cache
    ''' file.
    ''' </summary>
    Public Sub ParseNZAIPIndex()
        Me.Cursor = Cursors.WaitCursor
        For i As Integer = 0 To 1000
            Form1.NZAIPAirportList(i, 0) = ""
            Form1.NZAIPAirportList(i, 1) = ""
            Form1.NZAIPAirportList(i, 2) = ""
        Next
        NZAIPIndexInMemory = False

        ' Start by looking for the string <h2 class="home">
        ' Then look for the next instance of pdf/  AerodromeID   AirportName></a>
        ListIndex = 0

        AirportPointer = InStr(1, Form1.RawString, "<h2 class=""home"">", CompareMethod.Binary)

        ' Takes "pdf/" if it occurs and comes before "tree=", or if "tree=" doesn't occur at all;
        ' otherwise it takes "tree=". For example, pdf/ at 500 and tree= at 300 gives 300. When
        ' neither occurs the result is 0, which is reported below as an invalid index.
        If (InStr(AirportPointer, Form1.RawString, "pdf/", CompareMethod.Binary) < InStr(AirportPointer, Form1.RawString, _
            "tree=", CompareMethod.Binary) And InStr(AirportPointer, Form1.RawString, "pdf/", CompareMethod.Binary) <> 0) _
            Or InStr(AirportPointer, Form1.RawString, "tree=", CompareMethod.Binary) = 0 Then
            AirportPointer = InStr(AirportPointer, Form1.RawString, "pdf/", CompareMethod.Binary)
        Else
            AirportPointer = InStr(AirportPointer, Form1.RawString, "tree=", CompareMethod.Binary)
        End If

        NextAirportPointer = AirportPointer


        If AirportPointer <> 0 Then
            While NextAirportPointer <> 0
                ListIndex = ListIndex + 1
                AirportPointer = NextAirportPointer

                ' pdf/   AerodromeID   AirportName></a>

                StartName = InStr(AirportPointer, Form1.RawString, """>", CompareMethod.Binary) + 2
                EndName = InStr(StartName, Form1.RawString, "</a>", CompareMethod.Binary) - 1
                StartID = EndName + 7

                Form1.AIPID = UCase(Mid(Form1.RawString, StartID, 4))
                Form1.AIPAirportName = UCase(Mid(Form1.RawString, StartName, EndName - StartName + 1))
                Form1.NZAIPAirportList(ListIndex, 0) = Form1.AIPID

                ' if the name ends in a space
                If Microsoft.VisualBasic.Right(Form1.AIPAirportName, 1) = " " Then
                    ' A trailing space on the name marks a type "I" entry; the space is trimmed
                    ' before storing. Every other entry is type "V".
                    AIPChartType = "I"
                    Form1.AIPAirportName = Trim(Form1.AIPAirportName)
                Else
                    AIPChartType = "V"
                End If

                Form1.NZAIPAirportList(ListIndex, 1) = Form1.AIPAirportName
                Form1.NZAIPAirportList(ListIndex, 2) = AIPChartType

                ' get next one
                AirportPointer = AirportPointer + 10
                ' If I find pdf/ but it is before tree= then use it, otherwise start looking for tree=
                If (InStr(AirportPointer, Form1.RawString, "pdf/", CompareMethod.Binary) <= InStr(AirportPointer, Form1.RawString, _
                    "tree=", CompareMethod.Binary) And InStr(AirportPointer, Form1.RawString, "pdf/", CompareMethod.Binary) <> 0) _
                    Or InStr(AirportPointer, Form1.RawString, "tree=", CompareMethod.Binary) = 0 Then
                    NextAirportPointer = InStr(AirportPointer, Form1.RawString, "pdf/", CompareMethod.Binary)
                Else
                    NextAirportPointer = InStr(AirportPointer, Form1.RawString, "tree=", CompareMethod.Binary)
                End If

                ' The newline goes before every entry except the first, so the cache file has no
                ' trailing line break; each WriteAllText call reopens the file in append mode.
                If ListIndex > 1 Then
                    My.Computer.FileSystem.WriteAllText(NZAIPIndex, vbCrLf, True)
                End If
                My.Computer.FileSystem.WriteAllText(NZAIPIndex, Form1.AIPID & vbTab & Form1.AIPAirportName & vbTab & AIPChartType, True)
            End While
            ' Entries occupy rows 1 to NZAIPTotal.
            NZAIPTotal = ListIndex
            NZAIPIndexInMemory = True

        Else
            MsgBox("NZAIP Index is invalid.", MsgBoxStyle.OkOnly, "EFB Document Manager")
        End If

        Me.Cursor = Cursors.Default

    End Sub
    ''' <summary>
    ''' Rebuilds the list from the cache file, trimming three tab-delimited fields per line into
    ''' rows 1 onward. A line with fewer than three fields throws inside the Try. The message then
    ''' shows the row number that failed (for example "5"), rows already read stay filled, and
    ''' NZAIPIndexInMemory stays False.
    ''' </summary>
    Public Sub LoadNZAIPIndex()
        Me.Cursor = Cursors.WaitCursor

        ' Initialize the airport array
        For i As Integer = 0 To 1000
            Form1.NZAIPAirportList(i, 0) = ""
            Form1.NZAIPAirportList(i, 1) = ""
            Form1.NZAIPAirportList(i, 2) = ""
        Next
        NZAIPIndexInMemory = False

        Using MyReader As New TextFieldParser(NZAIPIndex)
            MyReader.TextFieldType = FieldType.Delimited
            MyReader.SetDelimiters(vbTab)
            Dim currentRow As String()

            ' Loop through each field in the file. 
            ' If any lines are corrupt, report an error and stop parsing. 
            ListIndex = 0
            Try
                While Not MyReader.EndOfData
                    ListIndex = ListIndex + 1
                    currentRow = MyReader.ReadFields()
                    Form1.NZAIPAirportList(ListIndex, 0) = Trim(currentRow(0))
                    Form1.NZAIPAirportList(ListIndex, 1) = Trim(currentRow(1))
                    Form1.NZAIPAirportList(ListIndex, 2) = Trim(currentRow(2))
                End While
                NZAIPTotal = ListIndex
                NZAIPIndexInMemory = True
            Catch
                MsgBox(ListIndex.ToString())
                MsgBox("Error processing NZAIP airport index.", _
                    MsgBoxStyle.OkOnly, "EFB Document Manager")
                Me.Cursor = Cursors.Default
                Exit Sub
            End Try
        End Using
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Searches linearly from row 1 until it finds a match or an empty ID. A match sets
    ''' AIPAirportName and AIPChartType; with no match the name is cleared and AIPChartType is left
    ''' as it was.
    ''' </summary>
    Public Sub ValidateIDAgainstNZAIP()
        ' uses the standard 4 letter ICAO ID
        ' needs to be uc

        Me.Cursor = Cursors.WaitCursor
        NZAIPIDFound = False
        Form1.AIPAirportName = ""
        validateCount = 1

        Do While Not (NZAIPIDFound Or Form1.NZAIPAirportList(validateCount, 0) = "")
            If Form1.AirportID = Form1.NZAIPAirportList(validateCount, 0) Then
                NZAIPIDFound = True
                Form1.AIPAirportName = Form1.NZAIPAirportList(validateCount, 1)
                AIPChartType = Form1.NZAIPAirportList(validateCount, 2)
            End If
            validateCount = validateCount + 1
        Loop
        Me.Cursor = Cursors.Default

    End Sub
    ''' <summary>
    ''' For type "I" the name is "&lt;ID&gt;_51.1_52.1.pdf", except that the listed IDs use
    ''' "_51.1_51.2" (for example NZWN gives NZWN_51.1_51.2.pdf) and NZAA uses its own name. Any
    ''' other type, including empty, gives "&lt;ID&gt;.pdf"; so NZAA with type "V" gives NZAA.pdf.
    ''' </summary>
    Public Sub CreateNZAIPChartname()

        If AIPChartType = "I" Then
            AIPChartname = Form1.AirportID & "_51.1_52.1.pdf"
            If Form1.AirportID = "NZAR" Or Form1.AirportID = "NZCH" Or Form1.AirportID = "NZHN" _
                Or Form1.AirportID = "NZHS" Or Form1.AirportID = "NZMS" Or Form1.AirportID = "NZNS" _
                    Or Form1.AirportID = "NZNP" Or Form1.AirportID = "NZNE" Or Form1.AirportID = "NZOH" _
                        Or Form1.AirportID = "NZPP" Or Form1.AirportID = "NZQN" Or Form1.AirportID = "NZRO" _
                            Or Form1.AirportID = "NZAP" Or Form1.AirportID = "NZTG" _
                                Or Form1.AirportID = "NZWN" Or Form1.AirportID = "NZWP" Or Form1.AirportID = "NZWB" Then
                ' flipped Aerodrome chart
                AIPChartname = Form1.AirportID & "_51.1_51.2.pdf"
            ElseIf Form1.AirportID = "NZAA" Then
                AIPChartname = "NZAA_70.10Y_70.11Y.pdf"
            End If
        Else
            AIPChartname = Form1.AirportID & ".pdf"
        End If

    End Sub

    ''' <summary>
    ''' Opens each entry of Form1.AirportWeb with the shell's default handler, wrapped in quotes.
    ''' The first failure stops the loop and reports that entry with its quotes stripped, which is
    ''' why CommandStr is a class field that the Catch block can read.
    ''' </summary>
    Public Sub Button5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button5.Click

        Try
            Dim DefaultWeb As Object
            For Each DefaultWeb In Form1.AirportWeb
                CommandStr = ControlChars.Quote & DefaultWeb & ControlChars.Quote
                System.Diagnostics.Process.Start(CommandStr)
            Next
        Catch ex As Exception
            MsgBox("Unable to open " & Form1.AirportID & " Web page" & vbCr & "(" & CommandStr.Trim(ControlChars.Quote) & ")", _
            MsgBoxStyle.OkOnly, "EFB Document Manager")
        End Try
    End Sub
End Class
