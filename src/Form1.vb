Imports System
Imports System.Data
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Globalization
Partial Public Class Form1
    Public AIPID, AirportFIR, AirportID, AirportName, AirportURL, AIPAirportName, AirportPath As String
    Public AreaURL, CAnotamURL, CAmetarURL As String
    Public CommandStr, CycleIndex, CycleIndexName, DeleteFile, DeleteFolder, EFBDoc, EFBDoc2, EFBDocname, EFBPath As String
    Public Err_txt, FPFile As String
    Public FPObjectID(100) As String
    Public HTMFilename, IndexPath, LocationURL, LogonURL, NISPassword, NISUsername As String
    Public PFMSAirportName, PFMSFoldername, PFMSOldServerPath, PFMSServerPath As String
    Public RawString, RawStringCANotam, RawStringCAMet, RawString3 As String
    Public TmpCycleIndex, TmpCycleIndexName As String
    Public UserMyDocsPath, WhoCallsCANotam, WhoCallsCAMet, WhoCallsBrowsa, WhoCallsBrowsa2, WhoCallsBrowsa3, WhoCallsForm4, WhoCallsForm6, WxAreaID As String
    Public CycleIndexAvailable, EOFreached, WXisChecked, NOTAMisChecked, Page1OnlyisChecked, StandardLangisChecked, RemoveArptFolder, SaveDoc, WxIDFound As Boolean
    Public CommandLineStart As Boolean
    Public RemoveAllisChecked As Boolean
    Public hwnd, MainHwnd As Long
    Public EndID, StartID, Returncode, StartName As Integer
    Public AusAirportList(1500, 1), COPAAirportList(2000, 3), DAPAirportList(1000, 3), ERSAAirportList(1000, 1), NZAIPAirportList(1000, 2) As String
    Public USAirportList(21000, 2), DocList() As String
    Public count As Integer
    Public AirportWeb As New Collection
    Public dtfi As New Globalization.DateTimeFormatInfo
    Public Countries As Form2
    Public DLAust As Form3
    Public DLNZ As NZ
    Public EnterUserAirportID As Form6
    Public DLUS As US
    Public Browsa As Form8
    Public DLCA As CA
    Public Browsa2 As Form10
    Public CAMetForm As CAMet
    Public CANotamForm As CANotam

    Public Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) _
           Handles Me.FormClosing
        Try
            ' Errors such as a preview still open in a viewer are ignored so closing is never
            ' blocked.
            If My.Computer.FileSystem.FileExists(IndexPath & "Preview.pdf") Then
                Kill(IndexPath & "Preview.pdf")
            End If
            If My.Computer.FileSystem.FileExists(IndexPath & "PreviewP2.pdf") Then
                Kill(IndexPath & "PreviewP2.pdf")
            End If
        Catch
        End Try
    End Sub

    Public Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Text = "EFB Document Manager v4.0"
        AirportID = ""
        AirportName = ""
        PFMSAirportName = ""

        WhoCallsBrowsa = ""
        dtfi.ShortDatePattern = "M/d/yyyy"
        PFMSOldServerPath = "http://navfarm.pocketfms.com/"

        PFMSServerPath = "http://navfarm.pocketfms.com/EFBManager/"

        Try
            PFMSFoldername = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\PocketFMS", "PocketFMSUserStorageRoot", Nothing).ToString & "PocketFMS"
        Catch
            'No paths available indicates to us that the PocketFMS program is not installed...
            MsgBox("Unable to retrieve PocketFMS Registry values." & vbCr & vbCr & "EFB Document Manager cannot continue.", , "EFB Document Manager")
            End
        End Try

        'Get My Documents path...
        UserMyDocsPath = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        'Setup the index path.
        IndexPath = PFMSFoldername + "\ExternalAppStorage\EFBManager\"
        ' CreateDirectory does nothing when the folder already exists, so this runs safely on
        ' every start.
        My.Computer.FileSystem.CreateDirectory(IndexPath)

        'Setup the EFB path.
        EFBPath = PFMSFoldername & "\EFB-Documents\"
        My.Computer.FileSystem.CreateDirectory(EFBPath)

        Button3.Width = 175

        ' Only subfolders are counted. Loose files in EFBPath do not enable the buttons.
        Dim EFBItems As ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetDirectories(EFBPath)
        If EFBItems.Count = 0 Then
            Button3.Enabled = False
            Button4.Enabled = False
            Button5.Enabled = False
            RemoveAll.Enabled = False
        End If

        CommandLineStart = False
        If My.Application.CommandLineArgs.Count > 0 Then
            CommandLineStart = True
            'Get the airport ID entered in the command-line...
            AirportID = UCase(My.Application.CommandLineArgs(0))

            ' A four-letter ID starting with K loses the K, so "KABC" becomes "ABC" and matches
            ' the folder names.
            If Strings.Left(AirportID, 1) = "K" And Len(AirportID) = 4 Then
                AirportID = Strings.Right(AirportID, 3)  'Strip off leading K
                'This happens when PFMS EFBManager is set to the FAA AIP as the source...
            End If

            'Get the Name of the selected airport...
            If My.Application.CommandLineArgs.Count > 1 Then
                PFMSAirportName = UCase(My.Application.CommandLineArgs(1))
                AirportName = PFMSAirportName
            Else
                PFMSAirportName = "????"
            End If

            'Get the FIR of the selected airport...
            If My.Application.CommandLineArgs.Count > 2 Then
                AirportFIR = UCase(My.Application.CommandLineArgs(2))
            Else
                AirportFIR = "????"
            End If

            If My.Application.CommandLineArgs.Count > 3 Then
                AirportURL = My.Application.CommandLineArgs(3)
                'Get the Web Url of the selected airport...
                If AirportURL <> "????" Then
                    'Read the Addresses into our Location Collection
                    count = 3


                    ' Every argument from index 3 on is a web address. The Collection key is the
                    ' argument index minus one, so the third argument gets key "2" and each key is
                    ' unique.
                    Do Until count = My.Application.CommandLineArgs.Count
                        AirportURL = My.Application.CommandLineArgs(count)
                        AirportWeb.Add(AirportURL, count - 1)
                        count = count + 1

                    Loop
                End If
            Else
                AirportURL = "????"
            End If

            'Set the Current Airport Folder Path
            SetupEFBAirportPath()

            Text = AirportID & " " & PFMSAirportName & ""
            Button1.Text = AirportID & " Online Documents ..."
            Button2.Text = "Copy a " & AirportID & " Document to the EFB"
            Button3.Width = 260
            Button3.Text = "Remove a " & AirportID & " EFB Document"
            Button4.Text = "View a " & AirportID & " EFB Document"
            RemoveAll.Visible = False

            ' View and Remove stay off when the airport folder is missing or empty.
            If My.Computer.FileSystem.DirectoryExists(AirportPath) Then
                If Directory.GetFiles(AirportPath).Length = 0 Then
                    Button3.Enabled = False
                    Button4.Enabled = False
                End If
            Else
                Button3.Enabled = False
                Button4.Enabled = False
            End If


            ' Button1 is disabled only when the FIR is outside the regions Button1_Click opens a
            ' form for and no web address was passed. This list must match the dispatch there.
            If Not ((Strings.Left(AirportFIR, 1) = "Y") Or _
            (Strings.Left(AirportFIR, 1) = "N") Or _
            (Strings.Left(AirportFIR, 1) = "C") Or _
            (Strings.Left(AirportFIR, 1) = "K") Or _
            (Strings.Left(AirportFIR, 1) = "P") Or _
            (AirportFIR = "MYNN") Or _
            (AirportFIR = "TJZS") Or _
            (AirportFIR = "????")) And _
            (AirportURL = "????") Then
                Button1.Enabled = False
            End If
        End If
    End Sub
    Public Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        'Note this is a Vb.NET application...

        'Check age of CYcleIndex file itself... If it too old, try to download an updated file.
        CycleIndexName = "cycleindex"
        CycleIndex = IndexPath + CycleIndexName
        CycleIndexAvailable = True

        TmpCycleIndexName = "tmpcycleindex"
        TmpCycleIndex = IndexPath + TmpCycleIndexName
        ' GetFileCurrency returns 0 only when the file is missing. 504 hours is 21 days × 24
        ' hours, so an index 505 hours old is downloaded again.
        If GetFileCurrency(CycleIndex) = 0 Or GetFileCurrency(CycleIndex) > 504 Then 'C'est trois semaines
            If My.Computer.FileSystem.FileExists(CycleIndex) Then
                ' The old index is kept as tmpcycleindex so a failed download can put it back.
                ' RenameFile takes a bare name, which stays in the same folder.
                My.Computer.FileSystem.RenameFile(CycleIndex, TmpCycleIndexName)
            End If

            Dim client As New System.Net.WebClient
            Try
                client.DownloadFile(PFMSServerPath & "cycledates.txt", CycleIndex)
                CycleIndexAvailable = True
            Catch
                client.Dispose()
                If My.Computer.FileSystem.FileExists(TmpCycleIndex) = True Then
                    My.Computer.FileSystem.RenameFile(TmpCycleIndex, CycleIndexName)
                    CycleIndexAvailable = True
                Else
                    CycleIndexAvailable = False
                End If
            End Try

            ' After a good download the kept copy is deleted. After a failed one it has already
            ' been renamed back, so nothing is deleted.
            If My.Computer.FileSystem.FileExists(TmpCycleIndex) Then
                Kill(TmpCycleIndex)
            End If
            client.Dispose()
        End If

        If CommandLineStart Then
            If Strings.Left(AirportFIR, 1) = "Y" Then
                DLAust = New Form3
                DLAust.Text = AirportID & " Documents"
                DLAust.ShowDialog()

            ElseIf Strings.Left(AirportFIR, 1) = "N" Then
                DLNZ = New NZ
                DLNZ.Text = AirportID & " Documents"
                DLNZ.ShowDialog()

            ElseIf Strings.Left(AirportFIR, 1) = "C" Then
                DLCA = New CA
                DLCA.Text = AirportID & " Documents"
                DLCA.ShowDialog()

            ElseIf (Strings.Left(AirportFIR, 1) = "K") Or (Strings.Left(AirportFIR, 1) = "P") Or (AirportFIR = "MYNN") Or (AirportFIR = "TJZS") Or (AirportFIR = "????") Then

                DLUS = New US
                DLUS.Text = AirportID & " Documents"
                DLUS.ShowDialog()
            Else          'Read the Addresses from our Location Collection
                If AirportURL <> "????" Then
                    Dim CurrentURL As Object = Nothing
                    Try
                        ' One Try covers the whole loop, so the first address that fails to open
                        ' stops the rest.
                        For Each item In AirportWeb
                            CurrentURL = item
                            ' Open a link to indicated Web Page
                            CommandStr = """" & item & """"
                            ' The quotes keep a target that contains spaces as a single argument.
                            Process.Start(CommandStr)
                        Next
                    Catch ex As Exception
                        MsgBox("Unable to open " & AirportID & " Web page" & vbCr & "(" & CurrentURL & ")", , "EFB Document Manager")
                    End Try
                End If
            End If
        Else
            Countries = New Form2
            ' Without a command-line airport, Form2 is shown to pick the region.
            Countries.ShowDialog()
        End If

    End Sub

    Public Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        'This section is used to copy any document into the EFB folder - requires user to select previously.

        'Get the document that is to be copied
        OpenFileDialog1.InitialDirectory = UserMyDocsPath
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Title = "Open a document to add to the EFB"
        OpenFileDialog1.Filter = "All Files (*.*)|*.*"
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If My.Computer.FileSystem.FileExists(OpenFileDialog1.FileName) Then
                EFBDocname = System.IO.Path.GetFileName(OpenFileDialog1.FileName)

                'Do this if the command line was not used...
                If CommandLineStart = False Then
                    WhoCallsForm6 = "COPY"
                    EnterUserAirportID = New Form6
                    EnterUserAirportID.Text = "Enter Airport ID"
                    EnterUserAirportID.ShowDialog()
                End If

                'Has a Valid AirportID been provided
                If AirportID <> "" Then

                    SetupEFBAirportPath()

                    ' A document with the same name in the airport folder is overwritten.
                    My.Computer.FileSystem.CopyFile(OpenFileDialog1.FileName, AirportPath & EFBDocname, True)
                    MsgBox("The document has been copied to " & AirportID & " in the EFB.", , "EFB Document Manager")
                    Button3.Enabled = True
                    Button4.Enabled = True

                End If

            Else
                MsgBox(OpenFileDialog1.FileName & vbCr & vbCr & " could not be found!", , "EFB Document Manager")
            End If
        Else
            OpenFileDialog1.Dispose()
        End If

        ' Buttons are re-enabled from whatever AirportPath holds now, which may have been set by
        ' an earlier action.
        If My.Computer.FileSystem.DirectoryExists(AirportPath) = True AndAlso Directory.GetFiles(AirportPath).Length > 0 Then
            Button3.Enabled = True
            Button4.Enabled = True
            Button5.Enabled = True
            RemoveAll.Enabled = True

        End If

    End Sub
    Public Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        'This section is used to remove the copied document that is currently in the EFB.
        'The user need only select the document to be removed.
        'If the document happens to be the last one in a folder, the folder will
        'be removed in addition to the document.

        Dim SourceDocument As String
        Dim SourceItemCount As Integer

        'This is an airport specific version...
        If CommandLineStart Then
            'Check if Exists
            If My.Computer.FileSystem.DirectoryExists(AirportPath) = False Then
                MsgBox("There are no EFB documents for " & AirportID, , "EFB Document Manager")
                Exit Sub
            Else
                'Go to the Airport Folder
                OpenFileDialog1.InitialDirectory = AirportPath
            End If
            'This version does not limit the Remove to a single airport. But rather the whole folder.
        Else
            'Go to the Airport Folder
            OpenFileDialog1.InitialDirectory = EFBPath
        End If

        RemoveAllisChecked = RemoveAll.Checked

        'Get the document to be removed from the file system...
        If RemoveAllisChecked = False Then
            OpenFileDialog1.FileName = ""
            DeleteFile = ""
            OpenFileDialog1.Title = "Open the document(s) to remove from the EFB"
            OpenFileDialog1.Filter = "All Files (*.*)|*.*"
            OpenFileDialog1.Multiselect = True

            If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                SourceItemCount = OpenFileDialog1.FileNames.Length
                For Each SourceDocument In OpenFileDialog1.FileNames
                    'Confirm Delete File exists before proceeding
                    If My.Computer.FileSystem.FileExists(SourceDocument) Then
                        'Delete the document
                        My.Computer.FileSystem.DeleteFile(SourceDocument)
                        'get Folder name where document was stored prior to its removal for checking if empty
                        DeleteFolder = System.IO.Path.GetDirectoryName(SourceDocument)
                        'If no files remain in an airport folder (and not on Windows NT 5), remove the folder as well.
                        'The EFB folder itself, which holds every airport folder, is never removed.
                        If (Directory.GetFiles(DeleteFolder).Length = 0) And (InStr(System.Environment.OSVersion.ToString, "NT 5") = 0) _
                            And (Path.GetFullPath(DeleteFolder & "\") <> Path.GetFullPath(EFBPath)) Then
                            My.Computer.FileSystem.DeleteDirectory(DeleteFolder, FileIO.DeleteDirectoryOption.DeleteAllContents)
                            MsgBox("The document(s) & airport folder have been removed from the EFB.", , "EFB Document Manager")
                            'The airport folder is gone, so there is nothing left to view or remove for this airport
                            If CommandLineStart Then
                                Button3.Enabled = False
                                Button4.Enabled = False
                            End If
                        Else
                            ' With several files picked, no per-file message is shown. A message
                            ' appears only when a folder is removed.
                            If SourceItemCount = 1 Then
                                'Advise User that file has been deleted
                                MsgBox("The document has been removed from the EFB.", , "EFB Document Manager")
                            End If
                        End If
                    Else
                        MsgBox(SourceDocument & vbCr & vbCr & " could not be found!", , "EFB Document Manager")
                    End If
                Next
            Else
                OpenFileDialog1.Dispose()
            End If
        Else  'removeAll is checked
            'This is the original version... Removes all
            If MsgBox("All documents & folders will be removed from the EFB?", MsgBoxStyle.OkCancel, "EFB Document Manager") = MsgBoxResult.Ok Then
                Dim DeleteDirectory As String
                ' Only subfolders of EFBPath are deleted. Loose files directly in EFBPath stay.
                For Each DeleteDirectory In My.Computer.FileSystem.GetDirectories(EFBPath)
                    My.Computer.FileSystem.DeleteDirectory(DeleteDirectory, FileIO.DeleteDirectoryOption.DeleteAllContents)
                Next
                Button3.Enabled = False
                Button4.Enabled = False
                Button5.Enabled = False
                RemoveAll.Enabled = False
                MsgBox("All documents and folders have been removed from the EFB.", , "EFB Document Manager")
            End If
            ' The box is cleared after every remove-all attempt, confirmed or cancelled, so the
            ' next click removes single files.
            RemoveAll.Checked = False
        End If
    End Sub

    Public Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        'This section is used to open and view any document that has been copied in the EFB.
        'The user need only select the document to be viewed.
        'If this version, its all airport specific...

        If CommandLineStart Then
            'Check if Exists
            If My.Computer.FileSystem.DirectoryExists(AirportPath) = False Then
                MsgBox("There are no EFB documents for " & AirportID, , "EFB Document Manager")
                Exit Sub
            Else
                'Go to the Airport Folder
                OpenFileDialog1.InitialDirectory = AirportPath
            End If
        Else
            'Go to the Airport Folder
            OpenFileDialog1.InitialDirectory = EFBPath
        End If

        'Get the document that is to be viewed
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Title = "Open an EFB document to view"
        OpenFileDialog1.Filter = "All Files (*.*)|*.*"
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If My.Computer.FileSystem.FileExists(OpenFileDialog1.FileName) Then
                Try
                    CommandStr = """" + OpenFileDialog1.FileName & """"
                    Process.Start(CommandStr)
                Catch ex As Exception
                    MsgBox("Unable to open document.", , "EFB Document Manager")
                End Try
            Else
                MsgBox(OpenFileDialog1.FileName & vbCr & vbCr & " could not be found!", , "EFB Document Manager")
            End If
        Else
            OpenFileDialog1.Dispose()
        End If
    End Sub
    Public Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        End
    End Sub
    Public Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        'This section is used to open all EFB documents that have been copied in the 
        'EFB belonging to a particular FlightPlan.
        'The user need only select the FlightPlan from its xml file.

        'Where do we start?
        OpenFileDialog1.InitialDirectory = PFMSFoldername + "\FlightPlans\"
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Title = "Open a FlightPlan XML file"
        OpenFileDialog1.Filter = "PocketFMS FlightPlans|*.xml"
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            FPFile = OpenFileDialog1.FileName
            If My.Computer.FileSystem.FileExists(FPFile) Then
                'Get all ICAO code from FlightPlan file
                Dim XmlDoc As New Xml.XmlDocument        'Gives us access to all commands and procedures available in Dim
                ' With no resolver, Load does not fetch external DTDs or entities named in the
                ' file.
                XmlDoc.XmlResolver = Nothing
                Try
                    ' A file that is not XML throws here into the Catch, which reports an invalid
                    ' plan.
                    XmlDoc.Load(FPFile)
                    Dim Node As Xml.XmlNode
                    ' A plan with no departure node gives Nothing here. Reading InnerText then
                    ' throws into the Catch, which reports an invalid plan.
                    Node = XmlDoc.DocumentElement.SelectSingleNode("META/Departure/FriendlyShortname")
                    FPObjectID(1) = Node.InnerText
                    Dim Nodes As Xml.XmlNodeList
                    Nodes = XmlDoc.DocumentElement.SelectNodes("LIB/ToPoint/FriendlyShortname")
                    count = 2
                    Dim n As Object
                    For Each n In Nodes
                        ' FPObjectID holds indices 0 to 100. Index 1 is the departure and
                        ' waypoints start at 2, so more than 99 ToPoint entries overflow the array
                        ' and end in the Catch below.
                        FPObjectID(count) = n.InnerText
                        count = count + 1
                    Next n
                    Dim Index As Integer
                    ' Points are opened from the last one back to the departure, so the
                    ' departure's documents are started last.
                    For Index = count - 1 To 1 Step -1
                        OpenEFBDocs(FPObjectID(Index))
                    Next

                Catch
                    'Error...
                    MsgBox("Selected file is not a valid PocketFMS FlightPlan", , "EFB Document Manager")
                End Try
            Else
                MsgBox("Unable to open the FlightPlan XML file", , "EFB Document Manager")
            End If
        End If
    End Sub
    Public Sub OpenEFBDocs(ByVal id As String)
        'Get all the EFB documents that apply to this airportID... 

        ' Only ID_Name folders match, so a longer ID that starts with this one is not taken.
        Dim CurrentFolder As String = Dir(EFBPath & id & "_*", FileAttribute.Directory)

        If CurrentFolder = "" Then
            AirportPath = EFBPath & id
        Else
            AirportPath = EFBPath & CurrentFolder & "\"
        End If

        'Can we still find the Airport's path in the EFB. Depending upon the format of the underlying source -FAA or ICAO airport nomenclature, the path may not have been found.
        If My.Computer.FileSystem.DirectoryExists(AirportPath) Then
            'Terminate if Airport EFB folder has no files
            DocList = Directory.GetFiles(AirportPath)
            Array.Sort(DocList)
            If DocList.Length > 0 Then
                ' The sorted names are walked backwards, so documents open in descending name
                ' order.
                For DocIndex As Integer = DocList.Length - 1 To 0 Step -1
                    If My.Computer.FileSystem.FileExists(DocList(DocIndex)) Then
                        Try
                            CommandStr = """" + DocList(DocIndex) & """"
                            Process.Start(CommandStr)
                        Catch
                        End Try
                    End If
                Next
            End If
        End If
    End Sub


    Public Sub SetupEFBAirportPath()
        'This section cleans up the Airport Name to avoid illegal filesystem characters
        'It also checks the consistency between the EFB folder name and the airport name passed
        'and if more than one folder exists for the same airportid, it would be really bad.

        Dim CleanedAirportName, CurrentFolder As String

        ' The name passed on the command line takes priority over the AIP name. With neither, the
        ' folder name ends in a bare underscore.
        If PFMSAirportName <> "" Then
            AirportName = PFMSAirportName
            'Try the AIP raw data if no PFMS Name exists
        ElseIf AIPAirportName <> "" Then
            AirportName = AIPAirportName
        Else
            AirportName = ""
        End If

        CleanedAirportName = CleanFilename(AirportName, "_")
        'This is the correct path to apply.
        Dim PathToAssignTo As String = EFBPath & AirportID & "\"
        ' With ID "ABC" and the name "Foo/Bar, West" this gives EFBPath\ABC_Foo_Bar\. An empty
        ' name gives ABC_\.
        AirportPath = EFBPath & AirportID & "_" & CleanedAirportName & "\"


        'We must have a single Airport ID mapped to a single airport Name path
        ' Only the bare ID folder and ID_Name folders belong to this ID; a longer ID that starts
        ' with it does not.
        CurrentFolder = Dir(EFBPath & AirportID & "_*", FileAttribute.Directory)
        If CurrentFolder = "" And My.Computer.FileSystem.DirectoryExists(PathToAssignTo) Then CurrentFolder = AirportID
        If CurrentFolder = "" Then
            'Create it since it is not there
            My.Computer.FileSystem.CreateDirectory(AirportPath)
            'So the folder exists, let see what name is has. We will rename it if necessary to what is being passed if necessary
        Else
            ' A folder named only by the ID is renamed to ID_Name. AirportPath already holds that
            ' new path.
            If (EFBPath & CurrentFolder & "\") = PathToAssignTo Then
                'The folder carries only the Airport ID, so rename it to include the airport name.
                My.Computer.FileSystem.RenameDirectory(PathToAssignTo, AirportID & "_" & CleanedAirportName)
            Else
                ' A folder that already carries a name is reused as it is, even when the passed
                ' name differs, so one ID keeps one folder.
                AirportPath = EFBPath & CurrentFolder & "\"
            End If
        End If

    End Sub

    'The CleanFileName preserves the base folder name used in the EFB
    Public Function CleanFilename(ByVal sFileName As String, ByVal sReplaceInvalidWith As String) As String
        'Replaces illegal filesystem characters and strips any additional info after a comma
        'from the airport name.

        Const sInvalidChars As String = ":\/?*<>|" & ControlChars.Quote
        Dim sReturnString As String = sFileName
        Dim i As Integer

        ' Each of : \ / ? * < > | and the double quote is replaced one at a time.
        For i = 1 To Len(sInvalidChars)
            sReturnString = Replace(sReturnString, Mid(sInvalidChars, i, 1), sReplaceInvalidWith)
        Next i

        'AIP decided to add unique IDentifiers in some cases to resolve airport name uniqueness
        If InStr(sReturnString, ",") Then
            ' InStr returns 0 when there is no comma, so the name is kept whole. A leading comma
            ' leaves an empty name.
            sReturnString = Strings.Left(sReturnString, InStr(sReturnString, ",") - 1)
        End If

        'This is the cleaned up name of an airport.
        CleanFilename = sReturnString

    End Function
    Public Function GetCycleDate(ByVal CycleFile As String, ByVal Country As String) As Date
        Dim TmpDateTime As DateTime
        Dim TmpArray() As String = Nothing
        Dim Done As Boolean = False
        Dim df As New Globalization.DateTimeFormatInfo
        df.ShortDatePattern = "M/d/yyyy"
        Dim Old As New DateTime
        Dim NextDate As DateTime
        Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser( _
                CycleFile)
            MyReader.TextFieldType = FileIO.FieldType.Delimited
            MyReader.SetDelimiters(ControlChars.Tab)
            Try
                Do
                    TmpArray = MyReader.ReadFields
                Loop Until _
                 MyReader.EndOfData Or _
                 Strings.Left(TmpArray(0), 5) = "***" & Country


                If MyReader.EndOfData Then
                    'This sould not be
                    MsgBox("*** Error processing Cycle Dates ***")
                    End
                End If

                TmpArray = MyReader.ReadFields
                ' Dates are parsed with the fixed M/d/yyyy pattern in df, so the user's regional
                ' settings do not change how they are read.
                Old = Date.Parse(TmpArray(0), df)
                ' This returns the last date in the section that is not after today, so the
                ' section must list dates in ascending order. For example, with dates A, B and C
                ' and today between B and C, the result is B; with today after C, it is C.
                Do Until (MyReader.EndOfData = True) Or (Done = True)
                    TmpArray = MyReader.ReadFields
                    ' The next section's header ends this one, whose last date is still in force.
                    If Strings.Left(TmpArray(0), 3) = "***" Then Return Old
                    NextDate = Date.Parse(TmpArray(0), df)
                    If NextDate > Date.Today Then
                        Done = True
                        TmpDateTime = Old
                    End If
                    Old = NextDate
                Loop
            Catch
                'This sould not happen
                MsgBox("*** Error processing Cycle Dates ***")
                End
            End Try
            ' The date found must not sit on the last line of the file, because reaching the end
            ' here ends the program.
            If MyReader.EndOfData Then
                MsgBox("*** Error processing Cycle Dates ***")
                End
            End If
        End Using
        Return TmpDateTime
    End Function

    Public Function GetFileCurrency(ByVal Filename As String) As Integer
        'This function returns the number of hours that exist since the file was last modified.
        'If there is no file, it returns a zero

        Dim FileLastModified As Date
        GetFileCurrency = 0

        If My.Computer.FileSystem.FileExists(Filename) Then
            Dim oFileInfo As System.IO.FileInfo
            oFileInfo = My.Computer.FileSystem.GetFileInfo(Filename)
            FileLastModified = oFileInfo.LastWriteTime

            'Calculate the number of hours between the two dates
            GetFileCurrency = DateDiff(DateInterval.Hour, FileLastModified, Now)
            ' A file changed less than an hour ago would give 0, which is kept to mean "no file",
            ' so it reports 1 instead.
            If GetFileCurrency = 0 Then GetFileCurrency = 1
        End If
    End Function
    Public Function URLAvailable(ByVal URL As String) As Boolean
        Try
            Dim Request As System.Net.WebRequest
            Request = System.Net.WebRequest.Create(URL)
            Dim Response As System.Net.WebResponse
            ' Any exception, including an HTTP error status raised by GetResponse, gives False.
            Response = Request.GetResponse()
            ' Closing the response frees its connection for the next request.
            Response.Close()
            Return True
        Catch ex As Exception
            URLAvailable = False
            Exit Function
        End Try
    End Function

End Class
