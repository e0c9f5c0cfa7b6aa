''' <summary>
''' Builds a pick list of airports or weather areas from Form1's tables, chosen by
''' Form1.WhoCallsForm4, then passes the user's choice back through Form1's shared fields and
''' closes. Load first clears AirportID, AIPAirportName and WxAreaID, so a caller reading them after
''' a cancel finds them empty. Each airport entry is written as "Name (ID)", and the selection
''' handler splits that text to recover the name and ID.
''' </summary>
Public Class Form4

    Dim ListIndex As Integer

    Public Sub Form4_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Text = "Select Airport"

        Form1.AirportID = "" : Form1.AIPAirportName = "" : Form1.WxAreaID = ""

        ListBox1.BeginUpdate()

        ' Airport tables are read from row 1, so row 0 is never listed. For AREABRIEF the same
        ' counter runs from 1 to the array length and is shifted down by one, so every WXAreas
        ' element is listed.
        ListIndex = 1

        If Form1.WhoCallsForm4 = "ERSA" Then

            ' Special entries carry a pseudo-ID in parentheses, so the selection parsing returns
            ' *ALL or *BrA as AirportID, just as it would a real ID.
            ListBox1.Items.Add("*All listed airports (*ALL)")
            ListBox1.Items.Add("*Filter by briefing area (*BrA)")

            ' The loop stops at the first row whose ID column is empty; rows after it are not
            ' listed.
            While Not (Form1.ERSAAirportList(ListIndex, 0) = "")
                ListBox1.Items.Add(Form1.ERSAAirportList(ListIndex, 1) & " (" & Form1.ERSAAirportList(ListIndex, 0) & ")")
                ListIndex = ListIndex + 1
            End While

        ElseIf Form1.WhoCallsForm4 = "DAP" Then

            ListBox1.Items.Add("*All listed airports (*ALL)")
            ListBox1.Items.Add("*Filter by briefing area (*BrA)")

            While Not (Form1.DAPAirportList(ListIndex, 0) = "")
                ListBox1.Items.Add(Form1.DAPAirportList(ListIndex, 1) & " (" & Form1.DAPAirportList(ListIndex, 0) & ")")
                ListIndex = ListIndex + 1
            End While

        ElseIf Form1.WhoCallsForm4 = "LOCBRIEF" Then

            ListBox1.Items.Add("*Enter an unlisted location (*UNL)")

            While Not (Form1.ERSAAirportList(ListIndex, 0) = "")
                ListBox1.Items.Add(Form1.ERSAAirportList(ListIndex, 1) & " (" & Form1.ERSAAirportList(ListIndex, 0) & ")")
                ListIndex = ListIndex + 1
            End While


        ElseIf Form1.WhoCallsForm4 = "AREABRIEF" Then

            Me.Text = "Select Area"

            While ListIndex <= Form3.WXAreas.Length
                ListBox1.Items.Add(Form3.WXAreas(ListIndex - 1))
                ListIndex = ListIndex + 1
            End While

        ElseIf Form1.WhoCallsForm4 = "NZAIP" Then

            ListBox1.Items.Add("*Download All Listed Airports (*ALL)")

            While Not (Form1.NZAIPAirportList(ListIndex, 0) = "")
                ListBox1.Items.Add(Form1.NZAIPAirportList(ListIndex, 1) & " (" & Form1.NZAIPAirportList(ListIndex, 0) & ")")
                ListIndex = ListIndex + 1
            End While

        ElseIf Form1.WhoCallsForm4 = "COPA" Then

            While Not (Form1.COPAAirportList(ListIndex, 0) = "")
                ListBox1.Items.Add(Form1.COPAAirportList(ListIndex, 1) & " (" & Form1.COPAAirportList(ListIndex, 0) & ")")
                ListIndex = ListIndex + 1
            End While

        ElseIf Form1.WhoCallsForm4 = "US" Then

            While Not (Form1.USAirportList(ListIndex, 0) = "")
                ListBox1.Items.Add(Form1.USAirportList(ListIndex, 1) & " (" & Form1.USAirportList(ListIndex, 0) & ")")
                ListIndex = ListIndex + 1
            End While

        ElseIf Form1.WhoCallsForm4 = "USPDF" Then

            While Not (Form1.USAirportList(ListIndex, 0) = "")
                ' Only airports with something in column 2 are offered to this caller.
                If Form1.USAirportList(ListIndex, 2) <> "" Then
                    ListBox1.Items.Add(Form1.USAirportList(ListIndex, 1) & " (" & Form1.USAirportList(ListIndex, 0) & ")")
                End If
                ListIndex = ListIndex + 1
            End While


        End If

        ' Nothing is preselected, so the selection handler runs only when the user picks an item.
        ListBox1.ClearSelected()

        ListBox1.EndUpdate()

    End Sub

    Public Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Cancelling closes with the fields still empty from Load.
        Me.Close()
    End Sub


    Public Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged

        ' If SelectedItem is Nothing, ToString throws, the empty Catch swallows it and the form
        ' stays open.
        Try
            If Form1.WhoCallsForm4 = "AREABRIEF" Then
                Form1.WxAreaID = ListBox1.SelectedItem.ToString
            Else
                ' For "Perth (YPPH)" (length 12) the search starts at position 7 and finds "("
                ' there. StartID is 8, EndID is 11, AirportID is "YPPH" and the name is "Perth". A
                ' search this near the end fits four-character IDs.
                Form1.StartID = InStr(ListBox1.SelectedItem.ToString.Length - 5, ListBox1.SelectedItem.ToString, "(") + 1
                Form1.EndID = ListBox1.SelectedItem.ToString.Length - 1
                Form1.AirportID = Mid(ListBox1.SelectedItem.ToString, Form1.StartID, Form1.EndID - Form1.StartID + 1)
                Form1.AIPAirportName = Trim(Microsoft.VisualBasic.Left(ListBox1.SelectedItem.ToString, Form1.StartID - 2))
            End If

            Me.Close()

        Catch

        End Try

    End Sub

End Class
