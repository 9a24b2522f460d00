<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmPwm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes sure the base Dispose runs even if disposing the components throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPwm))
        Me.gridMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.menuSmooth = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuSmoothR = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuSmoothC = New System.Windows.Forms.ToolStripMenuItem()
        Me.gridMenuStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'gridMenuStrip
        '
        Me.gridMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuSmooth, Me.menuSmoothR, Me.menuSmoothC})
        Me.gridMenuStrip.Name = "gridMenuStrip"
        Me.gridMenuStrip.Size = New System.Drawing.Size(289, 92)
        '
        'menuSmooth
        '
        Me.menuSmooth.Name = "menuSmooth"
        Me.menuSmooth.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.H), System.Windows.Forms.Keys)
        Me.menuSmooth.Size = New System.Drawing.Size(288, 22)
        Me.menuSmooth.Text = "Interpolatie by Row and Column"
        '
        'menuSmoothR
        '
        Me.menuSmoothR.Name = "menuSmoothR"
        Me.menuSmoothR.Size = New System.Drawing.Size(288, 22)
        Me.menuSmoothR.Text = "Interpolate by Row"
        '
        'menuSmoothC
        '
        Me.menuSmoothC.Name = "menuSmoothC"
        Me.menuSmoothC.Size = New System.Drawing.Size(288, 22)
        Me.menuSmoothC.Text = "Interpolate by Column"
        '
        'frmPwm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.ContextMenuStrip = Me.gridMenuStrip
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPwm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmPwm"
        Me.gridMenuStrip.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gridMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents menuSmooth As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSmoothR As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSmoothC As System.Windows.Forms.ToolStripMenuItem

#Region "Form Global Variables"
    '------------------------------------------------------------------------------------------
    '+ This section contains Form level variables 
    '-----------------------------------------------------------------------------------------
    Private windowNumber As Integer
    Private setupFlag As Boolean
    Private myIndex As Integer

    ''' <summary>
    ''' No Grid has focus
    ''' </summary>
    Const NO_GRID As Integer = 0

    ''' <summary>
    ''' The main(PWM) Grid currently has focus
    ''' </summary>
    Const MAIN_GRID As Integer = 1

    '''<summary>
    ''' The X Axis Grid currently has focus
    ''' </summary>
    Const X_GRID As Integer = 2

    ''' <summary>
    ''' The Y Axis Grid currently has focus
    ''' </summary>
    Const Y_GRID As Integer = 3

    ''' <summary>
    ''' The Feed Forward Actual Data(PWM) Grid currently has focus
    ''' </summary>
    Const FF_PWM_GRID As Integer = 4

    ''' <summary>
    ''' The Feed Forward Reference Data Grid currently has focus
    ''' </summary>
    Const FF_REF_GRID As Integer = 5


    ''' <summary>
    ''' VB array bounds are upper indexes, so frame(2) holds three elements and typeCombo(1) holds
    ''' two.
    ''' </summary>
    Private frame(2) As MyFrameBox

    Private WithEvents grid As MyOtherDataGridView
    Private WithEvents xGrid As MyOtherDataGridView
    Private WithEvents yGrid As MyOtherDataGridView

    ' Pop up menu selections and their data
    Private typeCombo(1) As MyComboBox

    Private pwmEnable As CheckBox

    ' Selected cells min and max row and column
    Private selectedRowMax As Integer
    Private selectedRowMin As Integer
    Private selectedColMax As Integer
    Private selectedColMin As Integer

    ''' <summary>
    ''' Holds one of the NO_GRID to FF_REF_GRID constants, 0 to 5.
    ''' </summary>
    Private gridWithFocus As Byte

    ' Cursor position at X and Y axis
    Private lookupX1 As Byte
    Private lookupX2 As Byte
    Private lookupY1 As Byte
    Private lookupY2 As Byte
    Private xValue As Single
    Private yValue As Single

    ' X-axis position of the cursor 
    Private cursorDotX As Single
    ' Y-axis position of the cursor 
    Private cursorDotY As Single
    Private PenB2 As New Pen(Color.Blue, 2)
    Private afFrame As MyFrameBox
    Private afButton(2) As Button
    Private afLabel(2) As Label
    Private afText(2) As MyTextBox
    Private dataGrid As simpleGrid

    ' Closed Loop Grid Row References
    Const DATA_ROW_STATE As Integer = 0
    Const DATA_ROW_YAXIS As Integer = 1
    Const DATA_ROW_XAXIS As Integer = 2
    Const DATA_ROW_PWM As Integer = 3
    Const DATA_ROW_FREQ As Integer = 4
    Const DATA_ROW_DESIRED As Integer = 5
    Const DATA_ROW_MEASURED As Integer = 6
    Const DATA_ROW_ERROR As Integer = 7
    Const DATA_ROW_FEED_FORWARD As Integer = 8

    Private ctrlFrame As MyFrameBox
    Private ctrlEnable As CheckBox
    Private ctrlType As MyComboBox
    Private ctrlTypelabel As Label

    ''' <summary>
    ''' The six elements, 0 to 5, are addressed by the CTRL_TEXT_ constants. MAX is 0 and MIN is 1.
    ''' </summary>
    Private ctrlText(5) As MyTextBox
    Private ctrlTextLabel(5) As Label

    Const CTRL_TEXT_MIN As Integer = 1
    Const CTRL_TEXT_MAX As Integer = 0
    Const CTRL_TEXT_GAIN_P As Integer = 2
    Const CTRL_TEXT_GAIN_I As Integer = 3
    Const CTRL_TEXT_GAIN_D As Integer = 4
    Const CTRL_TEXT_DEADBAND As Integer = 5

    Private ctrlComboLabel(1) As Label
    ''' <summary>
    ''' Indexed by CTRL_COMBO_DIR and CTRL_COMBO_FILTER.
    ''' </summary>
    Private ctrlCombo(1) As MyComboBox

    Const CTRL_COMBO_DIR As Integer = 0
    Const CTRL_COMBO_FILTER As Integer = 1


    ' Tab Control to choose between basic, advanced and closed loop tab
    Private WithEvents pwmTabControl As New TabControl
    Private basicTab As TabPage
    Private advancedTab As TabPage
    Private closedLoopTab As TabPage

    ' Text Box to display enable warning information
    Private infoText As TextBox

    ' advanced tab controls
    Private advancedInfo As Label

    Private advancedLabel(1) As Label
    Private advancedChannel(1) As MyComboBox
    Private advancedCondition(1) As MyComboBox
    Private advancedText(1) As MyTextBox

    Private advancedDisableLabel As Label
    Private advancedDisableText As MyTextBox


    ' Default grid color
    Dim gridColor As Color

    ' Default axis color
    Dim axisColor As Color

    ' Closed Loop Grid Color
    Dim myGridColor As Color

    ' Closed Loop Axis Color
    Dim myAxisColor As Color

    Private ffFrame As MyFrameBox

    ' Closed Loop Grid
    Private myGrid(1) As MyOtherDataGridView

    ' Closed Loop Axis
    Private myFrame(1) As MyFrameBox

    ' Run time data label and text box
    Private afFrame1 As MyFrameBox
    Private afButton1(2) As Button
    Private afLabel1(2) As Label
    Private afText1(2) As MyTextBox


    ''' <summary>
    ''' Starts False in the constructor.
    ''' </summary>
    Private doNotChangeDefaultFlag As Boolean

#End Region
#Region "Form Setup"
    ''' <summary>
    ''' Constructor: Update the form
    ''' </summary>
    ''' <param name="typeFlag"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal typeFlag As Byte)
        InitializeComponent()
        doNotChangeDefaultFlag = False
        myIndex = typeFlag
        ' updateForm sets windowNumber from myIndex. It must run before SetupWindow, FormClosing
        ' or SaveFormPosition, because they all index frmGlobal.saveWindow with it.
        updateForm()

        ' Reset the setup flag
        setupFlag = True

        ' Set the Help string for the Window
        frmMain.myHelp.SetHelpString(Me, CStr(10000))

        ' Set to double buffer my custom controls
        Me.DoubleBuffered = True

        Return
    End Sub
    ''' <summary>
    ''' Set or update typeFlag for each binary table form
    ''' </summary>
    ''' <remarks>
    ''' The frmPwm form apperas at 8 differnt locations in the UI depending on which pwm is desired.
    ''' The individual forms are saved with their location and type so that the effect of selecting The 
    ''' different locations appear as if 8 unique individual forms were presented that were capable
    ''' of displaying the same type of data.  Currently only the location in the Engine object that the
    ''' pwm object is stored.
    ''' </remarks>
    Public Sub updateForm()
        ' Each output index maps to window number 37 + index and the title number index + 1. For
        ' example, index 3 gives window 40 and "Digital Output #4". These numbers must match the
        ' ones frmActivated writes to windowWithFocus.
        Select Case myIndex

            Case 0
                windowNumber = 37
                Me.Text = "Digital Output #1 (" & Trim(engineData.digitalOutputName(0).nameString) & ") - PWM Table "

                Exit Select
            Case 1
                windowNumber = 38
                Me.Text = "Digital Output #2 (" & Trim(engineData.digitalOutputName(1).nameString) & ") - PWM Table "

                Exit Select
            Case 2
                windowNumber = 39
                Me.Text = "Digital Output #3 (" & Trim(engineData.digitalOutputName(2).nameString) & ") - PWM Table "

                Exit Select
            Case 3
                windowNumber = 40
                Me.Text = "Digital Output #4 (" & Trim(engineData.digitalOutputName(3).nameString) & ") - PWM Table "

                Exit Select
            Case 4
                windowNumber = 41
                Me.Text = "Digital Output #5 (" & Trim(engineData.digitalOutputName(4).nameString) & ") - PWM Table "

                Exit Select
            Case 5
                windowNumber = 42
                Me.Text = "Digital Output #6 (" & Trim(engineData.digitalOutputName(5).nameString) & ") - PWM Table "
                Exit Select
            Case 6
                windowNumber = 43
                Me.Text = "Digital Output #7 (" & Trim(engineData.digitalOutputName(6).nameString) & ") - PWM Table "
                Exit Select
            Case 7
                windowNumber = 44
                Me.Text = "Digital Output #8 (" & Trim(engineData.digitalOutputName(7).nameString) & ") - PWM Table "
            ' Outside 0 to 7, windowNumber is not assigned and keeps its earlier value, which is
            ' zero on the first call from the constructor.
            Case Else
                Debug.Print("----- Unknown PWM grid -----")
                Me.Text = "Unknow PWM Grid"
        End Select

    End Sub


    ''' <summary>
    ''' 
    '''This subroutine Set the focus based on the active form
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub frmActivated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated

        ' Uses the same 37 to 44 numbering as updateForm, so frmGlobal can match the focused
        ' window to its saveWindow entry.
        Select Case myIndex

            Case 0
                frmGlobal.windowWithFocus = 37
                Exit Select
            Case 1
                frmGlobal.windowWithFocus = 38
                Exit Select
            Case 2
                frmGlobal.windowWithFocus = 39
                Exit Select
            Case 3
                frmGlobal.windowWithFocus = 40
                Exit Select
            Case 4
                frmGlobal.windowWithFocus = 41
                Exit Select
            Case 5
                frmGlobal.windowWithFocus = 42
                Exit Select
            Case 6
                frmGlobal.windowWithFocus = 43
                Exit Select
            Case 7
                frmGlobal.windowWithFocus = 44
                Exit Select
            Case Else
                MsgBox("unknown Case")
        End Select

        ' No grid counts as active until one of the grids takes focus again.
        gridWithFocus = NO_GRID

        ' If graph display open redraw spline over surface
        If (frmGlobal.frm3dGraph.Visible = True) Then
            frmGlobal.frm3dGraph.reDrawSurface()
        End If

        Return

    End Sub
    ''' <summary>
    ''' This subroutine sets the focus flag to 0
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub frmDeactivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Deactivate

        ' Zero means none of the numbered windows has focus.
        frmGlobal.windowWithFocus = 0

    End Sub
    ''' <summary>
    ''' Thsi subroutine saves the form window state of the window when closed
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub frmFormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Only a close by the user marks the window as closed. Windows still open when the
        ' application shuts down stay marked open, so they reopen on the next start.
        If (e.CloseReason = System.Windows.Forms.CloseReason.UserClosing) Then
            frmGlobal.saveWindow(windowNumber).open = (False)
        End If
        frmGlobal.saveWindow(windowNumber).windowState = CInt(Me.WindowState)

        ' Cancelling and hiding keeps this instance alive. setupFlag stays False, so the next
        ' SetupWindow skips SetupFrame and only refreshes the text and colours.
        If (frmGlobal.overrideDisposeFlag = True) Then
            e.Cancel = True
            Me.Visible = False
        End If

        Return
    End Sub

    ''' <summary>
    ''' This subroutine checks to see if the binary form has ever been displayed. If not it calls the function 
    ''' to setup the form. This subroutline will not setup the screen after it has been setup the first time (due to
    ''' performance) constraints. If the screen has ever been setup but is not visibie it make the screen visible
    ''' </summary>
    ''' <remarks>
    ''' This subroutine performs the following tasks:
    '''1)  Checks to see if form has been setup or not
    '''2)  Either does the first time setup of the form or presents And fills the form
    '''3)  Sets a flag to indicate the form has been setup the first time
    ''' </remarks>
    Public Sub SetupWindow()

        ' Set the window parms
        If (myIndex = 0) Then
            ' The debug trace is written only for the first output.
            Debug.Print("setupWindow pwm " & CInt(engineData.pwm(0).yArray(0)) & " " & CInt(engineData.pwm(0).yArray(7)) & setupFlag)
        End If


        ' The window is marked open whenever it is shown, which undoes the flag cleared by a user
        ' close.
        frmGlobal.saveWindow(windowNumber).open = True

        ' The saved top and left are applied only in the normal state and before the saved window
        ' state is restored. Otherwise they would set the restore bounds of a minimised or
        ' maximised window.
        If (Me.WindowState = FormWindowState.Normal) Then

            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left

            ' The client size is always reset to 1000 by 410, so the width and height saved by
            ' SaveFormPosition are not used here.
            Me.ClientSize = New System.Drawing.Point(1000, 410)
        End If
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState

        ' The form is made visible before SetupFrame builds the controls. Layout is suspended only
        ' around the first-time setup.
        Me.Visible = True

        If (setupFlag = True) Then

            Me.SuspendLayout()

            SetupFrame()

            ' The flag is cleared as soon as the frame is built, so no later call rebuilds the
            ' controls.
            setupFlag = False


            UpdateText()

            ' Redraw the screen
            Me.ResumeLayout()

        Else
            If (myIndex = 0) Then
                Debug.Print("setupwindow pwm " & CInt(engineData.pwm(0).yArray(0)) & " " & CInt(engineData.pwm(0).yArray(7)))
            End If

            UpdateText()
            ' Recolours the grids on each reopen, because the output or closed-loop enable may
            ' have changed while the window was hidden.
            setupEnables()
        End If

        Me.Visible = True

        ' Update and set the titles
        updateForm()

        ' The title is rebuilt on every show so that a renamed digital output appears in it.
        updateNames()

        Return
    End Sub

    ''' <summary>
    ''' Save the form window position in the configuration file
    ''' </summary>
    ''' <remarks>
    ''' This subroutine saves windows Top and left and width and height
    ''' to the configuration file only if the form window State is normal and returns without
    ''' doing anything else.
    ''' </remarks>
    Public Sub SaveFormPosition()
        ' Save form details for next execution to the configuration save file
        If (WindowState = FormWindowState.Normal) Then
            ' Bounds are stored only in the normal state, so a minimised or maximised size never
            ' overwrites the saved placement.
            frmGlobal.saveWindow(windowNumber).top = Top
            frmGlobal.saveWindow(windowNumber).left = Left
            frmGlobal.saveWindow(windowNumber).width = Width
            frmGlobal.saveWindow(windowNumber).height = Height
        End If

        Return
    End Sub

    ''' <summary>
    ''' Save foem postion and refresh screen after form is resized
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd

        'save the windows new Top and Left position to the save file
        SaveFormPosition()

        'Force a component wide paint event
        Refresh()

        ' ResizeEnd is also raised when the user finishes moving the form, so a move alone updates
        ' the saved position.
        Return
    End Sub

    ''' <summary>
    ''' Colour the PWM grid and its axes by the enable state
    ''' </summary>
    ''' <remarks>
    ''' Enabled grids get an aquamarine background and enabled axes a sky blue one, disabled ones the disable colour.
    ''' The closed loop grid and axis are coloured the same way when closed loop control is also enabled.
    ''' </remarks>
    Private Sub setupEnables()
        ' Set up grids
        Dim i As Integer
        Dim j As Integer

        Dim colMinLimit As Integer
        Dim colMaxLimit As Integer

        Dim rowMinLimit As Integer
        Dim rowMaxLimit As Integer

        If (myIndex = 0) Then
            Debug.Print("setupwindow Enables in " & CInt(engineData.pwm(0).yArray(0)) & " " & CInt(engineData.pwm(0).yArray(7)))
        End If


        ' Set the enable state indicators
        If (engineData.pwm(myIndex).enable > 0) Then
            gridColor = Color.Aquamarine
            axisColor = Color.SkyBlue
        Else
            gridColor = DISABLE_COLOR
            axisColor = DISABLE_COLOR
        End If

        colMinLimit = 0
        colMaxLimit = grid.ColumnCount - 1

        rowMinLimit = 0
        rowMaxLimit = grid.RowCount - 1

        ' The DataGridView indexer takes the column first, so i runs over columns and j over rows.
        For i = colMinLimit To colMaxLimit
            For j = rowMinLimit To rowMaxLimit
                grid(i, j).Style.BackColor = gridColor
            Next
        Next

        colMinLimit = 0
        colMaxLimit = xGrid.ColumnCount - 1

        rowMinLimit = 0
        rowMaxLimit = xGrid.RowCount - 1

        For i = colMinLimit To colMaxLimit
            For j = rowMinLimit To rowMaxLimit
                xGrid(i, j).Style.BackColor = axisColor
            Next
        Next


        colMinLimit = 0
        colMaxLimit = yGrid.ColumnCount - 1

        rowMinLimit = 0
        rowMaxLimit = yGrid.RowCount - 1

        For i = colMinLimit To colMaxLimit
            For j = rowMinLimit To rowMaxLimit
                yGrid(i, j).Style.BackColor = axisColor
            Next
        Next


        ' Set the closed loop enable indicators

        ' Set the enable state indicators
        If (engineData.pwm(myIndex).enable > 0 And engineData.pwm(myIndex).closedLoopFlag > 0) Then
            myGridColor = Color.Aquamarine
            myAxisColor = Color.SkyBlue
        Else
            myGridColor = DISABLE_COLOR
            myAxisColor = DISABLE_COLOR
        End If

        ' Set up the closed loop grid and axis
        colMinLimit = 0
        ' Both closed-loop grids are walked with the dimensions of myGrid(0). myGrid(1) must have
        ' at least as many rows and columns, or the indexer throws.
        colMaxLimit = myGrid(0).ColumnCount - 1

        rowMinLimit = 0
        rowMaxLimit = myGrid(0).RowCount - 1

        For i = colMinLimit To colMaxLimit
            For j = rowMinLimit To rowMaxLimit
                myGrid(0)(i, j).Style.BackColor = myGridColor
                myGrid(1)(i, j).Style.BackColor = myAxisColor
            Next
        Next

        If (myIndex = 0) Then
            Debug.Print("setupwindow Enables out " & CInt(engineData.pwm(0).yArray(0)) & " " & CInt(engineData.pwm(0).yArray(7)))
        End If

        Return
    End Sub

#End Region
End Class
