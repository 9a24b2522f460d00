' Lists operating system, runtime, screen, locale, controller and local network addresses and
' display resolution in a two-column list, and lets the user save that list as text. On load info
' fills the list once, each row through addItem, and moveForm lays out the list and save button,
' again on every resize. The save handler reads the rows back out of the list, so the file matches
' what is shown.
Imports System.Globalization
Imports System.IO

Public Class frmSystem

    Private Sub frmSystem_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ClientSize = New Point(538, 400)
        Text = "System Information"
        Font = New System.Drawing.Font("Arial", fontSize10, FontStyle.Regular)
        info()
        moveForm()
    End Sub

    Private Sub frmSystem_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        moveForm()
    End Sub

    ''' <summary>
    ''' The list fills the client area above the button with 10-pixel margins and the button is
    ''' centered 10 pixels above the bottom edge; at 538 wide a 100-pixel button lands at x = 219.
    ''' </summary>
    Private Sub moveForm()
        Dim x, y As Integer

        ListView1.Location = New Point(10, 10)
        ListView1.Size = New Point(ClientSize.Width - 20, ClientSize.Height - Button1.Height - 20)

        x = CType((ClientSize.Width - Button1.Width) / 2, Integer)
        y = ClientSize.Height - Button1.Height - 10

        Button1.Location = New Point(x, y)

    End Sub

    Private Sub info()

        Dim g As Graphics = Me.CreateGraphics

        ListView1.View = View.Details

        ' Labels are padded with spaces so the saved file, which joins columns with no separator,
        ' lines up in columns.
        ListView1.Columns.Add("Item              ", 200, HorizontalAlignment.Left)
        ListView1.Columns.Add("Value", 300, HorizontalAlignment.Left)

        addItem("OS Name           ", My.Computer.Info.OSFullName.ToString)
        addItem("OS Version        ", My.Computer.Info.OSVersion.ToString)
        addItem("dotNet Version    ", Environment.Version.ToString)
        addItem("Primary Screen    ", Screen.PrimaryScreen.Bounds.Size.ToString)
        addItem("Locale            ", CultureInfo.CurrentCulture.EnglishName.ToString)
        addItem("                  ", " ")
        addItem("ECU Mac Address   ", myMacAddress)
        addItem("ECU IP Address    ", myIpAddress)

        ' One row per address of the local host, so the row count varies with the machine's
        ' network setup.
        For i As Integer = 0 To myIPHost.AddressList.Length - 1
            addItem("Local IP Address  ", myIPHost.AddressList(i).ToString)
        Next

        addItem("                  ", " ")
        ' The Single dpi values are converted implicitly to the String parameter of addItem.
        addItem("dpiX              ", g.DpiX)
        addItem("dpiY              ", g.DpiY)
        g.Dispose()

    End Sub

    ''' <summary>
    ''' The first string becomes the item text and the second its subitem in the Value column.
    ''' </summary>
    Private Sub addItem(ByVal str1 As String, ByVal str2 As String)
        Dim strArray(1) As String
        Dim itemX As ListViewItem

        strArray(0) = str1
        strArray(1) = str2

        itemX = New ListViewItem(strArray)

        ListView1.Items.Add(itemX)

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        'Displays a SaveFileDialog so the user can save the list
        Dim fileName As String
        Dim fileStream As StreamWriter
        Dim myString As String

        Dim saveFileDialog1 As New SaveFileDialog

        'Set the Filter, Save and Loading Directory, and other properties 
        saveFileDialog1.InitialDirectory = startUpDirectory
        saveFileDialog1.Filter = "txt Files (*.txt)|*.txt|All Files (*.*)|*.*"
        saveFileDialog1.AddExtension = True

        If saveFileDialog1.ShowDialog(Me) = DialogResult.OK Then
            fileName = saveFileDialog1.FileName

            ' Append set to False replaces any existing file; each line below concatenates column
            ' texts directly, relying on the padded labels for spacing.
            fileStream = New StreamWriter(fileName, False)

            myString = ""
            For i As Integer = 0 To ListView1.Columns.Count - 1
                myString = myString & ListView1.Columns(i).Text
            Next

            fileStream.WriteLine(myString)

            For i As Integer = 0 To ListView1.Items.Count - 1
                myString = ""
                For j As Integer = 0 To ListView1.Columns.Count - 1
                    myString = myString & ListView1.Items.Item(i).SubItems(j).Text
                Next
                fileStream.WriteLine(myString)
            Next

            fileStream.Close()

        End If

        ' The message appears whether or not the dialog was confirmed.
        frmMain.myMsgBox("Done", myMsgBoxType.Ok)

    End Sub

    Private Sub frmSystem_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd

    End Sub

End Class
