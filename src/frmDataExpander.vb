''' <summary>
''' Edits the name, scale and offset of each data expander channel and shows its live volts, all
''' held in the shared dataExpander array. SetupWindow restores the saved placement from saveWindow,
''' builds the row controls on its first call only, then loads the stored values and volts;
''' updateValues can be called again later to refresh just the volts. When a name, scale or offset
''' box loses focus, its handler copies the edit into dataExpander, rebuilds the matching byte array
''' and calls WriteDataExpander, but only if the value changed. Closing with overrideDisposeFlag set
''' hides the form instead of disposing it.
''' </summary>
Public Class frmDataExpander
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Index into saveWindow for this form's stored position, state and open flag.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' While True, the lost-focus handlers also do nothing, because their controls have not been
    ''' built yet.
    ''' </summary>
    Private setupFlag As Boolean 'setup flag causes the form to be setup first time it opens
    ''' <summary>
    ''' Five headings, indexes 0 to 4, matched one to one with columnX and headText in SetupFrame.
    ''' </summary>
    Private headLabel(4) As Label
    ''' <summary>
    ''' One row per channel, indexes 0 to EXPANDER_ARRAY_INDEX_MAX. Each box's Tag holds its row,
    ''' which the handlers use to address dataExpander.
    ''' </summary>
    Private channelLabel(EXPANDER_ARRAY_INDEX_MAX) As Label
    Private nameText(EXPANDER_ARRAY_INDEX_MAX) As MyStringBox
    Private scaleText(EXPANDER_ARRAY_INDEX_MAX) As MyTextBox
    Private offsetText(EXPANDER_ARRAY_INDEX_MAX) As MyTextBox
    Private voltLabel(EXPANDER_ARRAY_INDEX_MAX) As Label

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = "Data Expander Setup/Calibration"

        windowNumber = DATA_EXPANDER_WINDOW
        setupFlag = True

    End Sub

    ''' <summary>
    ''' Records this window in the shared windowWithFocus. Deactivation resets it to 0.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = DATA_EXPANDER_WINDOW
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close clears the open flag. Closes for any other reason leave the stored
        ' flag as it was.
        If (e.CloseReason = CloseReason.UserClosing) Then
            saveWindow(windowNumber).open = False 'window is not open
        End If

        ' Stored as an integer and cast back to FormWindowState in SetupWindow.
        saveWindow(windowNumber).windowState = CInt(WindowState)

        ' The form and its built controls survive, so setupFlag stays False and the next
        ' SetupWindow skips SetupFrame.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False 'just makes window invisible
        End If

    End Sub

    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True 'window is being opened

        ' The saved position is applied only while the form is currently Normal, before the saved
        ' state is restored below.
        If WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
        End If

        WindowState = CType(saveWindow(windowNumber).windowState, FormWindowState)

        ' Fixed each time, so the saved width and height are not used here.
        Me.ClientSize = New System.Drawing.Point(390, 415)

        If setupFlag Then 'only setup the form configuration the first time the window is opened
            ' Layout is suspended while the controls are added, so it runs once at ResumeLayout.
            Me.SuspendLayout()
            SetupFrame()
            setupFlag = False
            Me.ResumeLayout()
        End If
        ' loadData and updateValues write into the controls SetupFrame creates, so they must come
        ' after it.
        loadData()
        updateValues()
        Me.Visible = True

    End Sub

    Public Sub SaveFormPosition()

        ' Minimized or maximized bounds are never saved, so the restored position stays a Normal
        ' one.
        If WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Top
            saveWindow(windowNumber).left = Left
            saveWindow(windowNumber).width = Width
            saveWindow(windowNumber).height = Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd

        SaveFormPosition()
        Refresh()

    End Sub

    Private Sub SetupFrame()

        Dim i As Integer
        ' Rows are 30 pixels apart, boxes from y 35 and labels from y 38. For example, row index 2
        ' puts its boxes at y 95 and its labels at y 98.
        Dim columnX() As Integer = {10, 60, 150, 240, 330}
        Dim headText() As String = {"Channel", "Name", "Scale", "Offset", "Volts"}

        Me.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        For i = 0 To UBound(headLabel)
            headLabel(i) = New Label
            Me.Controls.Add(headLabel(i))
            headLabel(i).Text = headText(i)
            headLabel(i).AutoSize = True
            headLabel(i).Location = New Point(columnX(i), 10)
        Next

        For i = 0 To UBound(nameText)
            channelLabel(i) = New Label
            Me.Controls.Add(channelLabel(i))
            ' Labels are 1-based: row index 0 shows "#1".
            channelLabel(i).Text = "#" + CStr(i + 1)
            channelLabel(i).AutoSize = True
            channelLabel(i).Location = New Point(columnX(0) + 10, 38 + i * 30)

            nameText(i) = New MyStringBox
            Me.Controls.Add(nameText(i))
            nameText(i).Location = New Point(columnX(1), 35 + i * 30)
            nameText(i).Width = 80
            nameText(i).TextAlign = HorizontalAlignment.Center
            nameText(i).Tag = i
            AddHandler nameText(i).LostFocus, AddressOf nameTextLostFocus

            scaleText(i) = New MyTextBox
            Me.Controls.Add(scaleText(i))
            scaleText(i).Location = New Point(columnX(2), 35 + i * 30)
            scaleText(i).Width = 80
            scaleText(i).TextAlign = HorizontalAlignment.Center
            scaleText(i).Tag = i
            ' These limits and the F3 format match the three decimals that loadData writes into
            ' the text.
            scaleText(i).myMaxValue = 1000
            scaleText(i).myMinValue = -1000
            scaleText(i).myFormat = "F3"
            AddHandler scaleText(i).LostFocus, AddressOf scaleTextLostFocus

            offsetText(i) = New MyTextBox
            Me.Controls.Add(offsetText(i))
            offsetText(i).Location = New Point(columnX(3), 35 + i * 30)
            offsetText(i).Width = 80
            offsetText(i).TextAlign = HorizontalAlignment.Center
            offsetText(i).Tag = i
            offsetText(i).myMaxValue = 1000
            offsetText(i).myMinValue = -1000
            offsetText(i).myFormat = "F3"
            AddHandler offsetText(i).LostFocus, AddressOf offsetTextLostFocus

            voltLabel(i) = New Label
            Me.Controls.Add(voltLabel(i))
            voltLabel(i).AutoSize = True
            voltLabel(i).Location = New Point(columnX(4), 38 + i * 30)
        Next

    End Sub

    Private Sub loadData()

        Dim i As Integer

        For i = 0 To UBound(nameText)
            nameText(i).Text = Trim(dataExpander(i).nameString)
            ' Setting myValue as well as Text makes the handlers' comparison equal the stored
            ' value, so leaving an untouched box writes nothing.
            scaleText(i).myValue = dataExpander(i).scaleValue
            scaleText(i).Text = Format(dataExpander(i).scaleValue, "F3")
            offsetText(i).myValue = dataExpander(i).offsetValue
            offsetText(i).Text = Format(dataExpander(i).offsetValue, "F3")
        Next

    End Sub

    ''' <summary>
    ''' Shows the live volts that readDataExpanderData last read.
    ''' </summary>
    Public Sub updateValues()

        Dim i As Integer

        For i = 0 To UBound(voltLabel)
            ' Only these labels change. They exist only after SetupFrame, so this must not run
            ' before the first SetupWindow.
            voltLabel(i).Text = dataExpander(i).volts.ToString("F3")
        Next

    End Sub

    Private Sub nameTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim myIndex As Integer
        Dim myString As String

        If setupFlag = False Then
            myIndex = CInt(CType(sender, MyStringBox).Tag)
            ' For example, a ten-character entry keeps only its first eight characters.
            myString = Trim(nameText(myIndex).Text)
            ' Names are stored as eight characters.
            If Len(myString) < 8 Then
                myString = pad(myString, 8)
            Else
                myString = Strings.Left(myString, 8)
            End If

            ' The string and the byte array that WriteDataExpander sends change together.
            If dataExpander(myIndex).nameString <> myString Then
                dataExpander(myIndex).nameString = myString
                dataExpander(myIndex).nameArray = StringToByteArray(myString)
                WriteDataExpander()
            End If
            ' The box shows the trimmed stored form, so any truncation is visible at once.
            nameText(myIndex).Text = Trim(myString)
        End If
    End Sub

    Private Sub scaleTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim myIndex As Integer

        If setupFlag = False Then
            myIndex = CInt(CType(sender, MyTextBox).Tag)
            ' myValue is compared, not Text. The Single byte form is rebuilt before the write so
            ' both forms match what is sent.
            If dataExpander(myIndex).scaleValue <> scaleText(myIndex).myValue Then
                dataExpander(myIndex).scaleValue = scaleText(myIndex).myValue
                dataExpander(myIndex).scaleArray = SingleToByteArray(dataExpander(myIndex).scaleValue)
                WriteDataExpander()
            End If
        End If
    End Sub

    Private Sub offsetTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim myIndex As Integer

        If setupFlag = False Then
            myIndex = CInt(CType(sender, MyTextBox).Tag)
            If dataExpander(myIndex).offsetValue <> offsetText(myIndex).myValue Then
                dataExpander(myIndex).offsetValue = offsetText(myIndex).myValue
                dataExpander(myIndex).offsetArray = SingleToByteArray(dataExpander(myIndex).offsetValue)
                WriteDataExpander()
            End If
        End If
    End Sub

End Class
