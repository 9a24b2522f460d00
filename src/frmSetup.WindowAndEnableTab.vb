' Builds a tabbed setup window, including a page of check boxes that switch individual fuel and
' ignition compensations on or off. The constructor creates the dynamic controls once, and
' SetupWindow later restores the saved placement from frmGlobal.saveWindow(windowNumber), lays out
' the tabs through InitTabs and shows the form. Controls must exist before their Init routine
' positions them: setupEnableTab runs in the constructor, while initEnableTab runs only from
' InitTabs. Focus, closing and resizing handlers keep frmGlobal's focus marker and the saved
' window record in step with the form.
Partial Public Class frmSetup
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Upper bounds are inclusive in Visual Basic, so cylinderTitle(3) holds four labels and each
    ''' cylinder array below holds eight.
    ''' </summary>
    Private cylinderTitle(3) As System.Windows.Forms.Label
    Private cylinderLabel(7) As System.Windows.Forms.Label
    Private cylinderToothText(7) As quateTra.MyTextBox
    Private cylinderAngleText(7) As quateTra.MyTextBox
    ''' <summary>
    ''' Index 0 of each enable array is the master Enable box; the rest are individual
    ''' compensations, 18 for fuel and 13 for ignition.
    ''' </summary>
    Private fuelEnableCheckBox(18) As System.Windows.Forms.CheckBox
    Private ignitionEnableCheckBox(13) As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Three text boxes and five labels, created in the constructor and placed in SyncFrame
    ''' alongside p2sChannel.
    ''' </summary>
    Private p2sTextBox(2) As quateTra.MyTextBox
    Private p2sLabel(4) As System.Windows.Forms.Label

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()


        'Add any initialization after the InitializeComponent() call
        setupFlag = True

        ' windowNumber selects this form's record in frmGlobal.saveWindow; 4 is also the value the
        ' Activated handler writes to windowWithFocus.
        windowNumber = 4
        Me.HelpButton = True
        Me.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)

        'put these in the setup frame
        p2sChannel = New MyComboBox()
        SyncFrame.Controls.Add(p2sChannel)

        For i As Integer = 0 To UBound(p2sLabel)
            p2sLabel(i) = New Label()
            SyncFrame.Controls.Add(p2sLabel(i))
        Next

        For i As Integer = 0 To UBound(p2sTextBox)
            p2sTextBox(i) = New MyTextBox()
            SyncFrame.Controls.Add(p2sTextBox(i))
        Next

        setupTDCFrame()

        ' setupEnableTab only creates, captions and wires the enable check boxes; their positions
        ' and frame sizes are set later by initEnableTab, which would hit Nothing if this call
        ' were skipped.
        setupEnableTab()

    End Sub

#End Region

    '*********************************************************************************************
    'Form Load Routines
    '*********************************************************************************************

    Private Sub frmSetup_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Because Deactivate resets it to 0, windowWithFocus holds 4 only while this form is the
        ' active window.
        frmGlobal.windowWithFocus = 4
    End Sub

    Private Sub frmSetup_Deactivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    Private Sub frmSetup_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Only a close by the user marks the window as closed; other reasons such as application
        ' shutdown leave the saved open flag unchanged, while the window state is recorded in
        ' every case.
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = WindowState
        ' With overrideDisposeFlag set, the close is cancelled and the form is only hidden, so the
        ' instance and its dynamic controls survive and SetupWindow can show it again.
        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        setupFlag = True

        frmGlobal.saveWindow(windowNumber).open = True

        ' Bounds are restored only while the form is Normal and before the saved WindowState is
        ' applied, so a maximized or minimized form keeps its restore bounds; setting ClientSize
        ' also raises Resize, which stretches the tab control.
        If WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.ClientSize = New System.Drawing.Point(770, 241)
        End If
        WindowState = frmGlobal.saveWindow(windowNumber).windowState

        ' setupFlag stays True for the whole tab initialisation and is cleared just before the
        ' form becomes visible.
        InitTabs()
        setupFlag = False
        Me.Visible = True
    End Sub

    Public Sub SaveFormPosition()
        ' Only Normal-state bounds are stored, so maximized or minimized sizes never overwrite the
        ' saved position.
        If WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frmSetup_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        SetupTabControl.Top = 0
        SetupTabControl.Left = 0
        SetupTabControl.Width = Me.ClientRectangle.Width
        SetupTabControl.Height = Me.ClientRectangle.Height
    End Sub

    Private Sub frmSetup_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeEnd
        ' ResizeEnd fires once when the user finishes moving or resizing, so the position is saved
        ' once rather than on every intermediate Resize.
        SaveFormPosition()

    End Sub

    '*******************************************************************************************
    ' Initialize the Tabs
    '*******************************************************************************************

    Public Sub InitTabs()
        SetupTabControl.Appearance = TabAppearance.Normal
        SetupTabControl.DrawMode = TabDrawMode.OwnerDrawFixed
        SetupTabControl.SizeMode = TabSizeMode.Fixed
        SetupTabControl.ItemSize = New System.Drawing.Size(100, 20)

        EngineTab.BackColor = SystemColors.MenuBar
        FuelTab.BackColor = SystemColors.MenuBar
        IgnitionTab.BackColor = SystemColors.MenuBar
        RevLimitTab.BackColor = SystemColors.MenuBar
        tdcTab.BackColor = SystemColors.MenuBar
        EnableTab.BackColor = SystemColors.MenuBar

        InitEngineTab()

        InitFuelTab()

        InitRevLimitTab()

        initTdcTab()

        initEnableTab()

    End Sub

    Private Sub setupEnableTab()

        fuelEnableFrame = New MyFrameBox()

        ' Index 3 is the fourth tab page in designer order, so reordering pages changes where both
        ' enable frames land.
        SetupTabControl.TabPages.Item(3).Controls.Add(fuelEnableFrame)

        For i As Integer = 0 To UBound(fuelEnableCheckBox)

            fuelEnableCheckBox(i) = New System.Windows.Forms.CheckBox()

            ' The master Enable box goes into the designer-created fuelEnableBox rather than the
            ' frame, so it sits apart from the individual compensations.
            If (i = 0) Then
                fuelEnableBox.Controls.Add(fuelEnableCheckBox(i))
            Else
                fuelEnableFrame.Controls.Add(fuelEnableCheckBox(i))
            End If

            ' Tag holds the array index; all fuel boxes share one CheckedChanged handler, so the
            ' sender's Tag is what tells them apart.
            fuelEnableCheckBox(i).Tag = i
            fuelEnableCheckBox(i).AutoSize = True
            fuelEnableCheckBox(i).Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            AddHandler fuelEnableCheckBox(i).CheckedChanged, AddressOf Me.Fuel_CheckedChanged
        Next

        fuelEnableCheckBox(0).Text = "Enable"
        fuelEnableCheckBox(1).Text = "Air Temperature"
        fuelEnableCheckBox(2).Text = "Coolant Temperature "
        fuelEnableCheckBox(3).Text = "MAP "
        fuelEnableCheckBox(4).Text = "Barometer "
        fuelEnableCheckBox(5).Text = "Battery Voltage "
        fuelEnableCheckBox(6).Text = "Starting "
        fuelEnableCheckBox(7).Text = "Accel "
        fuelEnableCheckBox(8).Text = "Decel "
        fuelEnableCheckBox(9).Text = "Lambda Control "
        fuelEnableCheckBox(10).Text = "Cylinder"
        fuelEnableCheckBox(11).Text = "User #1 "
        fuelEnableCheckBox(12).Text = "User #2 "
        fuelEnableCheckBox(13).Text = "User #3 "
        fuelEnableCheckBox(14).Text = "User #4 "
        fuelEnableCheckBox(15).Text = "User #5 "
        fuelEnableCheckBox(16).Text = "User #6 "
        fuelEnableCheckBox(17).Text = "User #7 "
        fuelEnableCheckBox(18).Text = "User #8 "

        ignitionEnableFrame = New MyFrameBox()

        SetupTabControl.TabPages.Item(3).Controls.Add(ignitionEnableFrame)

        For i As Integer = 0 To UBound(ignitionEnableCheckBox)

            ignitionEnableCheckBox(i) = New System.Windows.Forms.CheckBox()

            If (i = 0) Then
                ignitionEnableBox.Controls.Add(ignitionEnableCheckBox(i))
            Else
                ignitionEnableFrame.Controls.Add(ignitionEnableCheckBox(i))
            End If

            ignitionEnableCheckBox(i).Tag = i
            ignitionEnableCheckBox(i).AutoSize = True
            ignitionEnableCheckBox(i).Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            AddHandler ignitionEnableCheckBox(i).CheckedChanged, AddressOf Me.Ignition_CheckedChanged

        Next

        ignitionEnableCheckBox(0).Text = "Enable"
        ignitionEnableCheckBox(1).Text = "Air Temperature "
        ignitionEnableCheckBox(2).Text = "Coolant Temperature "
        ignitionEnableCheckBox(3).Text = "Starting "
        ignitionEnableCheckBox(4).Text = "Cylinder "
        ignitionEnableCheckBox(5).Text = "Traction Control"
        ignitionEnableCheckBox(6).Text = "User #1 "
        ignitionEnableCheckBox(7).Text = "User #2 "
        ignitionEnableCheckBox(8).Text = "User #3 "
        ignitionEnableCheckBox(9).Text = "User #4 "
        ignitionEnableCheckBox(10).Text = "User #5 "
        ignitionEnableCheckBox(11).Text = "User #6 "
        ignitionEnableCheckBox(12).Text = "User #7 "
        ignitionEnableCheckBox(13).Text = "User #8 "

        ' Traction Control is shown only when tractionControlEnableFlag is set, but the hidden box
        ' still keeps its layout slot, the last in the first column.
        ignitionEnableCheckBox(5).Visible = frmGlobal.tractionControlEnableFlag

    End Sub
    Private Sub initEnableTab()

        Dim y As Integer
        Dim i As Integer
        Dim j As Integer

        ' y is the column width: the fuel frame spans three 140-pixel columns (420 wide) and the
        ' ignition frame spans two (280 wide).
        y = 140
        fuelEnableFrame.Location = New System.Drawing.Point(5, 5)
        fuelEnableFrame.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        fuelEnableFrame.Text = "Fuel Compensations (Check to Enable)  "
        fuelEnableFrame.Width = 3 * y
        fuelEnableFrame.Height = 200

        ' For IG_001 or IG_003 daughter boards outside super-user mode, the fuel frame is hidden
        ' and the ignition frame takes its place at (5,5); otherwise ignition sits 10 pixels to
        ' its right, at x = 5 + 420 + 10 = 435.
        If (((frmGlobal.daughterBoardID = frmGlobal.DAUGHTER_BOARD_ID_IG_001) Or _
             (frmGlobal.daughterBoardID = frmGlobal.DAUGHTER_BOARD_ID_IG_003)) And _
              Not frmGlobal.superUserFlag) Then
            ignitionEnableFrame.Location = New System.Drawing.Point(5, 5)
            fuelEnableFrame.Visible = False
        Else
            ignitionEnableFrame.Location = New System.Drawing.Point(fuelEnableFrame.Right + 10, fuelEnableFrame.Top)
        End If

        ignitionEnableFrame.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        ignitionEnableFrame.Text = "Ignition Compensations (Check to Enable)  "
        ignitionEnableFrame.Width = 2 * y
        ignitionEnableFrame.Height = fuelEnableFrame.Height

        fuelEnableCheckBox(0).Location = New System.Drawing.Point(10, 20)

        ' Fuel boxes form three columns, all within the 200-pixel frame height: 1 to 7 at x 10 (y
        ' 25 to 145), 8 to 10 at x 150 (y 25 to 65), and 11 to 18 at x 290 (y 25 to 165).
        For i = 1 To UBound(fuelEnableCheckBox)
            If (i < 8) Then

                fuelEnableCheckBox(i).Location = New System.Drawing.Point(10, 25 + (i - 1) * 20)
            ElseIf (i < 11) Then
                fuelEnableCheckBox(i).Location = New System.Drawing.Point(10 + y, 25 + (i - 8) * 20)

            Else
                fuelEnableCheckBox(i).Location = New System.Drawing.Point(10 + 2 * y, 25 + (i - 11) * 20)

            End If
        Next

        ignitionEnableCheckBox(0).Location = New System.Drawing.Point(10, 20)

        ' j counts only boxes that have a caption, so in the first column (indexes 1 to 5) an
        ' empty caption leaves no gap; indexes 6 to 13 form a second column at x 150, y 25 to 165.
        j = 1
        For i = 1 To UBound(ignitionEnableCheckBox)
            If (i < 6) Then
                If (ignitionEnableCheckBox(i).Text <> "") Then

                    ignitionEnableCheckBox(i).Location = New System.Drawing.Point(10, 25 + (j - 1) * 20)
                    j = j + 1
                End If
            Else
                ignitionEnableCheckBox(i).Location = New System.Drawing.Point(10 + y, 25 + (i - 6) * 20)

            End If
        Next



    End Sub

End Class
