' Shows a two-dimensional table of values as a rotatable wireframe surface in a borderless window
' with rounded corners. The type flag chooses the table: fuel, ignition, lambda, compensation, PWM
' or traction-control data. DrawSurface is the recompute path: setupLables picks the texts for the
' type, ComputeRotationMatrix builds the view matrix from the x and z angles, LoadTheData copies
' and scales the table into homogeneous points, TransformTheData rotates and centres them, and
' drawBoundry reshapes the window. Painting only reads the transformed points, so any change to
' data, angles or zoom must run DrawSurface before Refresh. Zoom, angles and the marker flag are
' copied to shared per-type globals on deactivation and read back on load. Window position and
' state live in the shared saveWindow entry chosen by WindowNumber.
#Region " Imports "

Imports System.Drawing.Drawing2D

#End Region
Public Class frm3dPlot

#Region " Declarations "
    ' RotateMap

    Private Const InitialHeigthWidth = 400
    ' zoom rates for the axix and per mouse click
    Private Const ZoomAxisFactor As Double = 1.1        ' 10 percent
    Private Const ZoomFrameFactor As Double = 1.05       ' 5 percent
    ''' <summary>
    ''' Multiplies xScale, yScale and zScale in LoadTheData, so it enlarges the plotted surface
    ''' inside an unchanged window; zoomFrame instead multiplies the 400-pixel window width and
    ''' height.
    ''' </summary>
    Private zoomAxis As Single      ' current axis zoom
    Private zoomFrame As Single     ' current frame zoom

    ' for save windows
    Private WindowNumber As Integer

    ' window frame
    Private mypath As New GraphicsPath

    ' array size
    Private iMax, jMax As UShort

    ' center of the figure to be transformed and transformed value
    Private centerPoint As Point3D

    ' coordinates of the corners of the x, y, z axes and transformed value
    Private Axes(5) As Point3D

    ' coordinates of the function to be plotted and transformed value
    Private Points(,) As Point3D

    ' translations
    Private xTranslation, yTranslation, zTranslation As Single
    ' rotation angles
    Private xRotationAngle, yRotationAngle, zRotationAngle As Double
    ' transformation matrices
    Dim rotationMatrix(3, 3) As Double
    Dim translationMatrix(3, 3) As Double

    ' scale for making things fit on screen and zoom
    Private xScale, yScale, zScale As Single

    ' max and min values in data for each axes
    Private xMin, xMax, yMax, yMin, zMax, zMin As Single

    ' true if mouse button is down
    Private mouseDownFlag As Boolean

    ' distance of point (0, 0) form centerPoint along the view direction
    Private distanceToCenter As Single

    ''' <summary>
    ''' Set once by the constructor; the Select blocks in this class branch on it to choose the data
    ''' source, labels, saved view state and marker colours.
    ''' </summary>
    Private dataTypeFlag As Byte

    ' form move flag on first mouse move
    Private frmMoveFlag As Boolean
    ' did user perform a control "click" ... perform control function in mouseup event handler
    Private pointClicked As Point

    Private lookupRpm1Save, lookupRpm2Save, lookupLoad1Save, lookupLoad2Save As Byte

    ' data array
    Private xData() As Single
    ' data array
    Private yData() As Single
    ' data array
    Private zData(,) As Single

    ''' <summary>
    ''' When set, DrawCurrentSurface fills a coloured dot at every grid point; the menu toggles it
    ''' and Deactivate saves it per table type.
    ''' </summary>
    Private showMarkerColorsFlag As Boolean

#End Region

#Region " Private Methods "
    ''' <summary>
    ''' Coord holds the homogeneous input point (x, y, z, 1) written by LoadTheData, and Trans holds
    ''' the rotated, screen-centred result from TransformTheData. Both arrays are Nothing until
    ''' frm3dPlot_Load ReDims them to four elements, so no point may be used before the form loads.
    ''' </summary>
    Private Structure Point3D
        Public Coord() As Single
        Public Trans() As Single
    End Structure

    ' make an identity matrix
    Public Sub MakeIdentity(ByRef M As Double(,))
        ' assumes M is a 4 x 4 matrix
        Dim i, j As Byte

        ' Only indices 0 to 3 are written, so a larger matrix keeps its other cells unchanged.
        For i = 0 To 3
            For j = 0 To 3
                If i = j Then M(i, j) = 1 Else M(i, j) = 0
            Next j
        Next i
    End Sub

    ' multiply two matrices
    ' R = A * B 
    Public Sub MatrixMatrixMult(ByRef R As Double(,), ByVal A As Double(,), ByVal B As Double(,))
        ' Each R(i, j) is the dot product of row i of A with column j of B. R must not be the same
        ' array as A or B, because R is written while later cells still read from A and B. The
        ' running sum is a Single, so the results carry single precision although the matrices are
        ' Double.
        Dim i, j, k As Byte
        Dim sum As Single
        ' assumes that all three matrices are 4x4
        For i = 0 To 3
            For j = 0 To 3
                sum = 0
                For k = 0 To 3
                    sum = sum + A(i, k) * B(k, j)
                Next k
                R(i, j) = sum
            Next j
        Next i
    End Sub

    ' multiply a vector and a matrix
    ' R = P * A
    Public Sub VectorMatrixMult(ByRef Rpt As Single(), ByVal Ppt As Single(), ByVal A As Double(,))
        ' Treats Ppt as a row vector: Rpt(i) is the sum over k of Ppt(k) * A(k, i), so A is
        ' applied from the right and chained matrices act from left to right. Rpt must already
        ' have four elements.
        Dim i, k As Byte
        Dim sum As Single
        For i = 0 To 3
            sum = 0
            For k = 0 To 3
                sum = sum + Ppt(k) * A(k, i)
            Next k
            Rpt(i) = sum
        Next i
        ' After the loop, sum still holds the fourth (w) component; x, y and z are divided by it
        ' and w is reset to 1. For the rotation matrices built here, row 3 and column 3 are
        ' identity, so a point with w = 1 keeps w = 1 and the division leaves x, y and z
        ' unchanged. A w of 0 would divide by zero.
        Rpt(0) = Rpt(0) / sum
        Rpt(1) = Rpt(1) / sum
        Rpt(2) = Rpt(2) / sum
        Rpt(3) = 1
    End Sub
    ''' <summary>
    ''' Starts from identity and stores the three translations in rows 0 to 2 of the last column.
    ''' </summary>
    Private Sub ComputeTranslationMatrix(ByRef matrix(,) As Double)
        ' translation increments between frames, in screen pixels
        MakeIdentity(matrix)
        matrix(0, 3) = xTranslation
        matrix(1, 3) = yTranslation
        matrix(2, 3) = zTranslation
    End Sub

    ''' <summary>
    ''' Builds the view rotation from the z (spin) and x (tilt) angles only; yRotationAngle does not
    ''' enter this matrix.
    ''' </summary>
    Private Sub ComputeRotationMatrix(ByRef matrix(,) As Double)
        Dim c As Double
        Dim s As Double

        Dim ztHmat(3, 3) As Double
        Dim xtHmat(3, 3) As Double

        MakeIdentity(ztHmat)
        MakeIdentity(xtHmat)

        ' With row vectors, this z block maps (x, y) to (x·c + y·s, −x·s + y·c). For example,
        ' zRotationAngle = 90 degrees gives c = 0 and s = 1, which sends (1, 0) to (0, −1).
        c = Math.Cos(zRotationAngle)
        s = Math.Sin(zRotationAngle)
        ztHmat(0, 0) = c
        ztHmat(1, 0) = s
        ztHmat(0, 1) = -s
        ztHmat(1, 1) = c

        c = Math.Cos(xRotationAngle)
        s = Math.Sin(xRotationAngle)
        xtHmat(1, 1) = c
        xtHmat(2, 1) = s
        xtHmat(1, 2) = -s
        xtHmat(2, 2) = c

        ' The product Z × X, applied as p·Z·X, spins the points about their vertical z axis first
        ' and then tilts the spun result about x.
        MatrixMatrixMult(matrix, ztHmat, xtHmat)
    End Sub

    ''' <summary>
    ''' Recomputes everything the Paint handler needs but draws nothing. Callers follow it with
    ''' Refresh, as reDrawSurface and the key and menu handlers do.
    ''' </summary>
    Public Sub DrawSurface()

        ' update text labels because graph may have other data now
        setupLables()

        ' make a local copy of the current rotation and translation matrix
        ' and use that to draw matrix
        ComputeRotationMatrix(rotationMatrix)

        ' LoadTheData must run before TransformTheData, because it refills Coord, the scales and
        ' the window size that the centring reads.
        LoadTheData()
        TransformTheData()

        ' Runs last because the rounded region is built from the Width and Height that LoadTheData
        ' has just set from zoomFrame.
        drawBoundry()

    End Sub

    ''' <summary>
    ''' Works in two passes: first it sizes xData, yData and zData for the table type, then it
    ''' copies the values. It then resizes the window, finds the data ranges and derives the
    ''' per-axis scales. Last, it writes the homogeneous coordinates of the six axis points, every
    ''' grid point and the centre point.
    ''' </summary>
    Private Sub LoadTheData()
        ' The counters are Byte, so iMax and jMax must be at most 254 or a For loop here
        ' overflows.
        Dim i, j As Byte
        Dim xInc, yInc, zInc As Single
        Dim range As Single
        ' Holds the zero-based table index taken from windowWithFocus; it stays -1 when no
        ' compOrPwm case matches.
        Dim whichArrayFlag As Integer = -1

        ' first populate data arrays
        Select Case dataTypeFlag

            Case compOrPwm
                Select Case windowWithFocus
                    Case pwm1, pwm2, pwm3, pwm4, pwm5, pwm6, pwm7, pwm8
                        ' For PWM tables the drawn x axis takes the table's yArray and the drawn y
                        ' axis its xArray, while zData keeps the array's own first and second
                        ' dimensions.
                        ReDim xData(UBound(engineData.pwm(0).yArray))
                        ReDim yData(UBound(engineData.pwm(0).xArray))
                        ReDim zData(UBound(engineData.pwm(0).array, 1), UBound(engineData.pwm(0).array, 2))
                        ' set array subscript
                        whichArrayFlag = windowWithFocus - pwm1
                    Case airTempCompFuel, coolantTempCompFuel, airTempCompIgn, coolantTempCompIgn
                        ' Compensation arrays are transposed: x runs over the array's second
                        ' dimension and y over its first, matching the array(j, i) read in the
                        ' second pass.
                        ReDim xData(UBound(engineData.comp(0).array, 2))
                        ReDim yData(UBound(engineData.comp(0).array, 1))
                        ReDim zData(UBound(engineData.comp(0).array, 2), UBound(engineData.comp(0).array, 1))
                        whichArrayFlag = windowWithFocus - airTempCompFuel
                    Case tcDesired
                        ' assume air temp comp to x and coolant temp to y
                        ' this can be changed to reflect coolant on y if
                        ' TC_TYPE_SLIP = ECM_AIR_TEMP_COMP
                        ReDim xData(UBound(engineData.tcDesiredArray.xArray))
                        ReDim yData(UBound(engineData.tcDesiredArray.yArray))
                        ReDim zData(UBound(engineData.tcDesiredArray.array, 2), UBound(engineData.tcDesiredArray.array, 1))
                        whichArrayFlag = 0
                End Select

            Case Else
                ' Every other type is sized to the fixed RPM and load index limits.
                ReDim xData(RPM_INDEX_MAX)
                ReDim yData(LOAD_INDEX_MAX)
                ReDim zData(RPM_INDEX_MAX, LOAD_INDEX_MAX)

        End Select

        ' check for error and set iMax to 0 if no data
        Try
            ' UBound throws when xData was never allocated, which happens if compOrPwm meets no
            ' matching window on first use. The Catch then falls back to a single zero point so
            ' the rest of the method still runs.
            iMax = UBound(xData)
            jMax = UBound(yData)
        Catch
            Debug.Print("No Graph")
            iMax = 0
            jMax = 0
            ReDim xData(0)
            ReDim yData(0)
            ReDim zData(0, 0)
        End Try

        ' second, transfer the data to the new arrays
        Select Case dataTypeFlag

            Case ecmFuel
                For i = 0 To iMax
                    xData(i) = arrayData.rpmArray(i)
                Next i
                For i = 0 To jMax
                    yData(i) = arrayData.loadArray(i)
                Next i
                ' Example of the mirror: j = 0 reads raw(i, LOAD_INDEX_MAX) and j = LOAD_INDEX_MAX
                ' reads raw(i, 0). DrawCurrentSurface applies the same LOAD_INDEX_MAX − j mirror
                ' when it maps grid rows back to points.
                For i = 0 To iMax
                    For j = 0 To jMax
                        ' reorient by mirroring y axis data since graph puts low y data writing values at the top
                        zData(i, j) = arrayData.fuel.raw(i, LOAD_INDEX_MAX - j)
                    Next j
                Next i

            Case ecmIgnition
                For i = 0 To iMax
                    xData(i) = arrayData.rpmArray(i)
                Next i
                For i = 0 To jMax
                    yData(i) = arrayData.loadArray(i)
                Next i
                For i = 0 To iMax
                    For j = 0 To jMax
                        ' reorient by mirroring y axis data since graph puts low y data writing values at the top
                        zData(i, j) = arrayData.ignition.raw(i, LOAD_INDEX_MAX - j)
                    Next j
                Next i

            Case ecmLambdaCorrection
                For i = 0 To iMax
                    xData(i) = arrayData.rpmArray(i)
                Next i
                For i = 0 To jMax
                    yData(i) = arrayData.loadArray(i)
                Next i
                For i = 0 To iMax
                    For j = 0 To jMax
                        ' reorient by mirroring y axis data since graph puts low y data writing values at the top
                        zData(i, j) = arrayData.lambdaCorrectionArray(i, LOAD_INDEX_MAX - j)
                    Next j
                Next i

            Case ecmLambdaDesired
                For i = 0 To iMax
                    xData(i) = arrayData.rpmArray(i)
                Next i
                For i = 0 To jMax
                    yData(i) = arrayData.loadArray(i)
                Next i
                For i = 0 To iMax
                    For j = 0 To jMax
                        ' reorient by mirroring y axis data since graph puts low y data writing values at the top
                        zData(i, j) = arrayData.desiredLambda.raw(i, LOAD_INDEX_MAX - j)
                    Next j
                Next i

            Case compOrPwm
                Select Case windowWithFocus
                    Case pwm1, pwm2, pwm3, pwm4, pwm5, pwm6, pwm7, pwm8
                        For i = 0 To iMax
                            For j = 0 To jMax
                                ' Straight copy, without the load mirror used for the RPM-by-load
                                ' tables.
                                zData(i, j) = engineData.pwm(whichArrayFlag).array(i, j)
                            Next j
                        Next i
                        For i = 0 To iMax
                            xData(i) = engineData.pwm(whichArrayFlag).yArray(i)
                        Next i
                        For j = 0 To jMax
                            yData(j) = engineData.pwm(whichArrayFlag).xArray(j)
                        Next j
                    Case airTempCompFuel, coolantTempCompFuel, airTempCompIgn, coolantTempCompIgn
                        For i = 0 To iMax
                            For j = 0 To jMax
                                ' Reading array(j, i) undoes the transpose set up in the first
                                ' pass.
                                zData(i, j) = engineData.comp(whichArrayFlag).array(j, i)
                            Next j
                        Next i
                        For i = 0 To iMax
                            ' No breakpoint arrays are read here, so the axes are plain indices,
                            ' and y counts down. For example, jMax = 4 gives yData = 4, 3, 2, 1,
                            ' 0.
                            xData(i) = i
                        Next i
                        For j = 0 To jMax
                            yData(j) = jMax - j
                        Next j
                    Case tcDesired
                        For i = 0 To iMax
                            For j = 0 To jMax
                                zData(i, j) = engineData.tcDesiredArray.array(i, j)
                            Next j
                        Next i
                        For i = 0 To iMax
                            xData(i) = engineData.tcDesiredArray.yArray(i)
                        Next i
                        For j = 0 To jMax
                            yData(j) = engineData.tcDesiredArray.xArray(j)
                        Next j
                End Select

            Case Else
                ' Only the single fallback point is written; arrays freshly allocated by ReDim
                ' already hold zeros.
                If iMax = 0 Then
                    yData(0) = 0
                    xData(0) = 0
                    zData(0, 0) = 0
                End If

        End Select

        ' hard code in screen size for now
        Me.Height = Me.zoomFrame * InitialHeigthWidth
        ' The window size is reset on every recompute, and this is how the frame zoom takes
        ' effect: zoomFrame = 1.05 gives a window 420 by 420 pixels.
        Me.Width = Me.zoomFrame * InitialHeigthWidth

        ' set initial translations to center of the screen or window

        Me.xTranslation = Me.ClientRectangle.Width / 2
        ' Half the client size is subtracted from every coordinate below. Because TransformTheData
        ' later moves the rotated centre point to a fixed screen spot, this shift cancels out and
        ' does not move the final picture.
        Me.yTranslation = Me.ClientRectangle.Height / 2
        Me.zTranslation = 0

        ' find the smallest and the largest values in X, Y, and Z
        xMax = xData(0)
        ' Plain min/max scans; with iMax = 0 the loop body never runs and the minimum equals the
        ' maximum.
        xMin = xData(0)
        For i = 1 To iMax
            xInc = xData(i)
            If xInc > xMax Then xMax = xInc
            If xInc < xMin Then xMin = xInc
        Next i

        yMax = yData(0)
        yMin = yData(0)
        For j = 1 To jMax
            yInc = yData(j)
            If yInc > yMax Then yMax = yInc
            If yInc < yMin Then yMin = yInc
        Next j

        zMin = zData(0, 0)
        zMax = zData(0, 0)
        For i = 0 To iMax
            For j = 0 To jMax
                zInc = zData(i, j)
                If zInc > zMax Then zMax = zInc
                If zInc < zMin Then zMin = zInc
            Next j
        Next i

        ' calculate the scale to get all the axes to show up within
        ' the visible area (bounding box)
        range = xMax - xMin
        ' A flat axis gets a range of 1 so its scale stays finite.
        If range = 0 Then range = 1
        ' Example: a client width of 400 and RPM data from 500 to 8000 give a range of 7500 and
        ' xScale = 300 / 7500 = 0.04, so before zoom the x span fills three quarters of the width.
        xScale = 3 / 4 * Me.ClientRectangle.Width / range

        range = yMax - yMin
        If range = 0 Then range = 1
        yScale = 3 / 4 * Me.ClientRectangle.Height / range

        range = zMax - zMin
        ' A flat surface still gets a nonzero range: all z = 50 gives a range of 50. Every point
        ' still plots at height 0, because z is measured from zMin.
        If range = 0 Then
            If zMax = 0 Then range = 1 Else range = zMax
        End If
        ' Height uses half rather than three quarters of the client height, so before zoom the z
        ' relief is at most half the window tall.
        zScale = 1 / 2 * Me.ClientRectangle.Height / range

        ' add in the zoom factor
        xScale = xScale * Me.zoomAxis
        ' The same factor goes on all three axes, so the zoom keeps the surface's proportions.
        yScale = yScale * Me.zoomAxis
        zScale = zScale * Me.zoomAxis

        ' mark the four corners of the axes and the data set
        Axes(0).Coord(0) = -xTranslation
        Axes(0).Coord(1) = -yTranslation
        Axes(0).Coord(2) = -zTranslation
        Axes(0).Coord(3) = 1

        ' The axis points live in the same shifted space as the data, so they rotate with the
        ' surface. Axes(1) and Axes(2) end exactly at the data's x and y extents, for example
        ' (8000 − 500) × 0.04 = 300 pixels in x at zoom 1. Axes(3) sits 100 units up the z axis.
        Axes(1).Coord(0) = (xMax - xMin) * xScale - xTranslation
        Axes(1).Coord(1) = -yTranslation
        Axes(1).Coord(2) = -zTranslation
        Axes(1).Coord(3) = 1

        Axes(2).Coord(0) = -xTranslation
        Axes(2).Coord(1) = (yMax - yMin) * yScale - yTranslation
        Axes(2).Coord(2) = -zTranslation
        Axes(2).Coord(3) = 1

        Axes(3).Coord(0) = -xTranslation
        Axes(3).Coord(1) = -yTranslation
        Axes(3).Coord(2) = 100 - zTranslation
        Axes(3).Coord(3) = 1

        ' mark the mid point of the axes
        Axes(4).Coord(0) = ((Axes(0).Coord(0) + Axes(1).Coord(0)) / 2) - (Label2.Width / 2)
        Axes(4).Coord(1) = ((Axes(0).Coord(1) + Axes(1).Coord(1)) / 2) - Label2.Height
        Axes(4).Coord(2) = ((Axes(0).Coord(2) + Axes(1).Coord(2)) / 2)
        Axes(4).Coord(3) = ((Axes(0).Coord(3) + Axes(1).Coord(3)) / 2)

        Axes(5).Coord(0) = ((Axes(0).Coord(0) + Axes(2).Coord(0)) / 2) - (Label3.Height)
        Axes(5).Coord(1) = ((Axes(0).Coord(1) + Axes(2).Coord(1)) / 2) + (Label3.Width / 2)
        Axes(5).Coord(2) = ((Axes(0).Coord(2) + Axes(2).Coord(2)) / 2)
        Axes(5).Coord(3) = ((Axes(0).Coord(3) + Axes(2).Coord(3)) / 2)

        ' translate function to be graphed 
        For i = 0 To iMax
            For j = 0 To jMax
                ' Each grid point is measured from the data minimum, scaled, and shifted like the
                ' axes. z is measured from zMin only, and the axes' −zTranslation is 0, so points
                ' and axes share the same base plane.
                Me.Points(i, j).Coord(0) = ((xData(i) - xMin) * xScale) - xTranslation
                Me.Points(i, j).Coord(1) = ((yData(j) - yMin) * yScale) - yTranslation
                Me.Points(i, j).Coord(2) = ((zData(i, j) - zMin) * zScale)
                Me.Points(i, j).Coord(3) = 1
            Next j
        Next i

        ' translate the center of the figure
        i = iMax \ 2
        j = jMax \ 2
        ' The middle grid point at z = 0 is the pivot; integer halves are used, so iMax = 15 gives
        ' index 7. TransformTheData places its rotated image at a fixed screen spot, so spin and
        ' tilt turn about the middle of the base plane.
        centerPoint.Coord(0) = Points(i, j).Coord(0)
        centerPoint.Coord(1) = Points(i, j).Coord(1)
        centerPoint.Coord(2) = 0
        centerPoint.Coord(3) = Points(i, j).Coord(3)

    End Sub

    ''' <summary>
    ''' Requires rotationMatrix from ComputeRotationMatrix and the Coord values LoadTheData wrote in
    ''' the same pass.
    ''' </summary>
    Private Sub TransformTheData()
        Dim i, j As Byte


        ' translate the point so that the rotation is about the center of the screen or window
        VectorMatrixMult(centerPoint.Trans, centerPoint.Coord, Me.rotationMatrix)
        ' The offset moves the rotated centre to half the width and 60 percent of the height. For
        ' example, a 400 by 400 client with the centre rotated to (−30, 40) gives offsets of (230,
        ' 200). Every point and axis gets the same offset, so the figure keeps its shape and only
        ' its position changes.
        Dim tmpxTranslate As Single = (Me.ClientRectangle.Width / 2) - centerPoint.Trans(0)
        Dim tmpyTranslate As Single = (Me.ClientRectangle.Height * 0.6) - centerPoint.Trans(1)
        Dim tmpzTranslate As Single = 0

        ' now transform the points data set
        For i = 0 To iMax
            For j = 0 To jMax

                ' calculate the projected co-ordinates of the point for the spin angle
                ' to get the actual point, add the normalized center translation.
                ' that way all spin and tilt is done about the center of the figure
                VectorMatrixMult(Points(i, j).Trans, Points(i, j).Coord, Me.rotationMatrix)
                Points(i, j).Trans(0) = Points(i, j).Trans(0) + tmpxTranslate
                Points(i, j).Trans(1) = Points(i, j).Trans(1) + tmpyTranslate
                Points(i, j).Trans(2) = Points(i, j).Trans(2) + tmpzTranslate
            Next j
        Next i


        ' now transform the axes coords
        Dim k As Byte

        ' Covers all six axis points, including the two label anchors used by DrawCurrentSurface.
        k = UBound(Axes)

        For i = 0 To k
            VectorMatrixMult(Axes(i).Trans, Axes(i).Coord, Me.rotationMatrix)
            Axes(i).Trans(0) = Axes(i).Trans(0) + tmpxTranslate
            Axes(i).Trans(1) = Axes(i).Trans(1) + tmpyTranslate
            Axes(i).Trans(2) = Axes(i).Trans(2) + tmpzTranslate
        Next i

    End Sub

    ''' <summary>
    ''' Overrides the form's command-key hook, so the arrow and zoom keys work whichever control has
    ''' focus. Masking with Keys.KeyCode drops Shift, Ctrl and Alt, so modified keys act the same as
    ''' plain ones.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Dim handled As Boolean
        Dim keyPress As Keys

        handled = True

        keyPress = keyData And Keys.KeyCode

        Select Case keyPress

            Case Keys.Up
                ' Each arrow press moves 5 degrees, 5 × 3.14159 / 180 ≈ 0.0873 radians. Up and
                ' Down change the tilt (the x angle); Left and Right change the spin (the z
                ' angle).
                Me.xRotationAngle += 5 * 3.14159 / 180

            Case Keys.Down
                Me.xRotationAngle -= 5 * 3.14159 / 180

            Case Keys.Left
                Me.zRotationAngle += 5 * 3.14159 / 180

            Case Keys.Right
                Me.zRotationAngle -= 5 * 3.14159 / 180

            Case Keys.Add, Keys.Oemplus
                ' Axis zoom compounds: two presses of + give 1.1 × 1.1 = 1.21.
                Me.zoomAxis = Me.zoomAxis * ZoomAxisFactor

            Case Keys.Subtract, Keys.OemMinus
                Me.zoomAxis = Me.zoomAxis / ZoomAxisFactor

            Case Keys.PageUp
                ' PageUp divides the frame zoom, so the window shrinks: from 1, it becomes 1 /
                ' 1.05 ≈ 0.952, about 381 pixels square.
                Me.zoomFrame = Me.zoomFrame / ZoomFrameFactor

            Case Keys.PageDown
                Me.zoomFrame = Me.zoomFrame * ZoomFrameFactor

            Case Else
                ' Other keys go to the base class and return its result, with no redraw.
                Return MyBase.ProcessCmdKey(msg, keyData)
        End Select

        ' Handled keys recompute and repaint, then return True so the key is not processed
        ' further.
        DrawSurface()

        Refresh()

        Return handled

    End Function



    ''' <summary>
    ''' The title colour alone marks focus: white when active, yellow after Deactivate.
    ''' </summary>
    Private Sub frm3dPlot_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        Label1.ForeColor = Color.White
        Me.BackColor = Color.Black

    End Sub

    ''' <summary>
    ''' Copies the current view into the shared per-type globals that frm3dPlot_Load reads. A new
    ''' plot window of the same type therefore starts with the last zoom, angles and marker setting.
    ''' </summary>
    Private Sub frm3dPlot_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        Label1.ForeColor = Color.Yellow
        Me.BackColor = Color.Black

        Select Case dataTypeFlag
            Case ecmFuel
                zoomAxisFuel = zoomAxis
                zoomFrameFuel = zoomFrame

                xRotationAngleFuel = xRotationAngle
                yRotationAngleFuel = yRotationAngle
                zRotationAngleFuel = zRotationAngle
                showMarkerFlagFuel = showMarkerColorsFlag

            Case ecmIgnition
                zoomAxisIgnition = zoomAxis
                zoomFrameIgnition = zoomFrame

                xRotationAngleIgnition = xRotationAngle
                yRotationAngleIgnition = yRotationAngle
                zRotationAngleIgnition = zRotationAngle
                showMarkerFlagIgnition = showMarkerColorsFlag

            Case ecmLambdaCorrection
                zoomAxisLambdaCorrection = zoomAxis
                zoomFrameLambdaCorrection = zoomFrame

                xRotationAngleLambdaCorrection = xRotationAngle
                yRotationAngleLambdaCorrection = yRotationAngle
                zRotationAngleLambdaCorrection = zRotationAngle
                showMarkerFlagLambdaCorrection = showMarkerColorsFlag

            Case ecmLambdaDesired
                zoomAxisLambdaDesired = zoomAxis
                zoomFrameLambdaDesired = zoomFrame

                xRotationAngleLambdaDesired = xRotationAngle
                yRotationAngleLambdaDesired = yRotationAngle
                zRotationAngleLambdaDesired = zRotationAngle
                showMarkerFlagLambdaDesired = showMarkerColorsFlag

            ' The compOrPwm type saves no marker setting; Load always starts that type with
            ' markers off.
            Case compOrPwm
                zoomAxisGraph = zoomAxis
                zoomFrameGraph = zoomFrame

                xRotationAngleGraph = xRotationAngle
                yRotationAngleGraph = yRotationAngle
                zRotationAngleGraph = zRotationAngle

            Case Else
                Debug.Print("Fix this")

        End Select
    End Sub

    ''' <summary>
    ''' Clips the borderless form to a rectangle with rounded corners, built from four edges and
    ''' four 90-degree arcs. Each arc's bounding box is 45 pixels, so every corner is a quarter
    ''' circle of radius 22.5.
    ''' </summary>
    Private Sub drawBoundry()
        ' set up the window border
        Dim bottom As Integer = 45
        Dim screenWidth As Integer = Me.Width
        Dim screenHeight As Integer = Me.Height

        ' Reset clears the outline from the previous call; without it, every recompute would
        ' append another outline to the shared path.
        mypath.Reset()
        mypath.StartFigure()
        ' The outline runs clockwise from the top left, and each arc starts where the previous
        ' line ends, so CloseFigure only has to join the last arc to the first line.
        mypath.AddLine(bottom, 0, screenWidth - bottom, 0)
        mypath.AddArc(screenWidth - bottom, 0, bottom, bottom, -90, 90)
        mypath.AddLine(screenWidth, bottom, screenWidth, screenHeight - bottom)
        mypath.AddArc(screenWidth - bottom, screenHeight - bottom, bottom, _
            bottom, 0, 90)
        mypath.AddLine(screenWidth - bottom, screenHeight, bottom, screenHeight)
        mypath.AddArc(0, screenHeight - bottom, bottom, bottom, 90, 90)
        mypath.AddLine(0, screenHeight - bottom, 0, bottom)
        mypath.AddArc(0, 0, bottom, bottom, 180, 90)
        mypath.CloseFigure()

        ' The Region is replaced on every call, so it follows the new Width and Height after a
        ' frame zoom.
        Me.Region = New Region(mypath)

    End Sub

    ''' <summary>
    ''' Allocates the four-element Coord and Trans arrays that all later computation writes into. It
    ''' then restores the saved view for this table type and computes the first frame.
    ''' </summary>
    Private Sub frm3dPlot_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim xBoundry(4, 4) As Single

        ReDim Me.centerPoint.Coord(3)
        ReDim Me.centerPoint.Trans(3)

        For i As Integer = 0 To 5
            ReDim Me.Axes(i).Coord(3)
            ReDim Me.Axes(i).Trans(3)
        Next i

        ' Points is sized once, here, from the RPM and load point counts. LoadTheData fills
        ' Points(i, j) up to its own iMax and jMax, which must fit inside this allocation.
        iMax = arrayData.rpmPoints
        jMax = arrayData.loadPoints
        ReDim Me.Points(iMax, jMax)
        For i As Integer = 0 To iMax
            For j As Integer = 0 To jMax
                ReDim Me.Points(i, j).Coord(3)
                ReDim Me.Points(i, j).Trans(3)
            Next j
        Next i

        MenuZoomIn.ShortcutKeyDisplayString = "+"
        MenuZoomOut.ShortcutKeyDisplayString = "-"
        ' These strings only label the menu items; the keys themselves are handled in
        ' ProcessCmdKey.
        MenuDecreaseSize.ShortcutKeyDisplayString = "Page Up"
        MenuIncreaseSize.ShortcutKeyDisplayString = "Page Down"

        Me.DoubleBuffered = True
        Me.BackColor = Color.Black
        Me.ForeColor = Color.White

        ' With no border, the window is moved by dragging (see the mouse handlers) and shaped by
        ' drawBoundry.
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        ' Label2 and Label3 stay hidden. Their text and font are drawn rotated along the axes in
        ' DrawCurrentSurface, and their sizes offset the label anchors.
        Label2.Visible = False
        Label3.Visible = False
        Me.Label1.ForeColor = Color.White
        Me.Label2.ForeColor = Color.Green
        Me.Label3.ForeColor = Color.Cyan
        Me.Label4.ForeColor = Color.White

        ' hard code in screen size for now
        Me.Width = Me.zoomFrame * InitialHeigthWidth
        Me.Height = Me.zoomFrame * InitialHeigthWidth

        ' set initial spin and tilt
        Me.xRotationAngle = 235.0! * 3.14159 / 180.0!
        Me.yRotationAngle = 0.0! * 3.14159 / 180.0!
        Me.zRotationAngle = -20.0! * 3.14159 / 180.0!
        Me.zoomAxis = 1.0!
        Me.zoomFrame = 1.0!

        'set up the graph labels
        'and setup x, y range
        Select Case dataTypeFlag
            Case ecmFuel
                Me.zoomAxis = zoomAxisFuel
                Me.zoomFrame = zoomFrameFuel
                Me.xRotationAngle = xRotationAngleFuel
                Me.yRotationAngle = yRotationAngleFuel
                Me.zRotationAngle = zRotationAngleFuel
                Me.showMarkerColorsFlag = showMarkerFlagFuel

            Case ecmIgnition
                Me.zoomAxis = zoomAxisIgnition
                Me.zoomFrame = zoomFrameIgnition
                Me.xRotationAngle = xRotationAngleIgnition
                Me.yRotationAngle = yRotationAngleIgnition
                Me.zRotationAngle = zRotationAngleIgnition
                Me.showMarkerColorsFlag = showMarkerFlagIgnition


            Case ecmLambdaCorrection
                Me.zoomAxis = zoomAxisLambdaCorrection
                Me.zoomFrame = zoomFrameLambdaCorrection
                Me.xRotationAngle = xRotationAngleLambdaCorrection
                Me.yRotationAngle = yRotationAngleLambdaCorrection
                Me.zRotationAngle = zRotationAngleLambdaCorrection
                Me.showMarkerColorsFlag = showMarkerFlagLambdaCorrection


            Case ecmLambdaDesired
                Me.zoomAxis = zoomAxisLambdaDesired
                Me.zoomFrame = zoomFrameLambdaDesired
                Me.xRotationAngle = xRotationAngleLambdaDesired
                Me.yRotationAngle = yRotationAngleLambdaDesired
                Me.zRotationAngle = zRotationAngleLambdaDesired
                Me.showMarkerColorsFlag = showMarkerFlagLambdaDesired


            Case compOrPwm
                Me.zoomAxis = zoomAxisGraph
                Me.zoomFrame = zoomFrameGraph
                Me.xRotationAngle = xRotationAngleGraph
                Me.yRotationAngle = yRotationAngleGraph
                Me.zRotationAngle = zRotationAngleGraph
                Me.showMarkerColorsFlag = False
            Case Else
                Debug.Print("Fix this 1")
        End Select

        'set menu strip
        menuShowMarkers.Checked = Me.showMarkerColorsFlag


        ' set max range
        xMax = 500
        yMax = 500

        ' first time through - draw the frame using global data
        Me.DoubleBuffered = True

        ' The first DrawSurface runs here, after the arrays exist and the view is restored; an
        ' earlier call would write into unallocated Coord arrays.
        DrawSurface()

    End Sub

    ''' <summary>
    ''' Paints from the Trans values only, dropping z, which gives a flat projection of the rotated
    ''' grid onto screen x and y. It draws the wireframe, the optional coloured markers, the two
    ''' axes and their labels, and places the title and hint. For the RPM-by-load tables it also
    ''' marks the live cell and the grid's selected cell.
    ''' </summary>
    Private Sub DrawCurrentSurface(ByVal e As System.Drawing.Graphics)
        Dim i, j As Integer

        Dim x1, y1, x2, y2 As Single

        Dim currentPointBrush As Brush

        Dim current As Pen
        Dim axes1 As New Pen(System.Drawing.Color.Green, 2)
        Dim axes2 As New Pen(System.Drawing.Color.Cyan, 2)
        Dim marker1 As New Pen(System.Drawing.Color.Red, 3)
        Dim marker2 As New Pen(System.Drawing.Color.Blue, 3)

        Dim pt(1) As Point

        Select Case dataTypeFlag

            ' In marker mode the four RPM-by-load tables switch the lines from yellow to dark
            ' orange.
            Case ecmFuel, ecmIgnition, ecmLambdaCorrection, ecmLambdaDesired
                If Me.showMarkerColorsFlag Then
                    current = New Pen(System.Drawing.Color.DarkOrange, 1)
                Else
                    current = New Pen(System.Drawing.Color.Yellow, 1)
                End If

            Case Else
                current = New Pen(System.Drawing.Color.Yellow, 1)

        End Select


        ' draw the x and y data set
        For i = 1 To iMax
            ' Lines join neighbours along i for every j; the next loop joins them along j, and
            ' together they form the grid.
            For j = 0 To jMax
                x1 = Points(i - 1, j).Trans(0)
                y1 = Points(i - 1, j).Trans(1)
                x2 = Points(i, j).Trans(0)
                y2 = Points(i, j).Trans(1)
                e.DrawLine(current, x1, y1, x2, y2)
            Next j
        Next i

        ' draw the y and x data set
        For i = 0 To iMax
            For j = 1 To jMax
                x1 = Points(i, j - 1).Trans(0)
                y1 = Points(i, j - 1).Trans(1)
                x2 = Points(i, j).Trans(0)
                y2 = Points(i, j).Trans(1)
                e.DrawLine(current, x1, y1, x2, y2)
            Next j
        Next i

        Dim ellipseWidthHeight As Single

        ' The dot radius follows both zooms: zoomAxis 1.1 and zoomFrame 1.05 give 3.465 pixels, a
        ' dot about 6.9 pixels wide.
        ellipseWidthHeight = zoomAxis * zoomFrame * 3

        ' draw colored markers if requested
        If Me.showMarkerColorsFlag Then
            For i = 0 To iMax
                For j = 0 To jMax
                    x1 = Points(i, j).Trans(0)
                    y1 = Points(i, j).Trans(1)
                    Select Case dataTypeFlag

                        Case ecmFuel
                            ' When the grid form is visible, its cell colour is used; otherwise
                            ' the stored background colour. Rows are mirrored with LOAD_INDEX_MAX
                            ' − j to undo the flip made in LoadTheData.
                            If frmMain.frmFuelGrid.Visible Then
                                currentPointBrush = New SolidBrush(frmMain.frmFuelGrid.Grid.Item(i, LOAD_INDEX_MAX - j).Style.BackColor)
                            Else
                                currentPointBrush = New SolidBrush(arrayData.fuel.backgroundColor(i, LOAD_INDEX_MAX - j))
                            End If
                            e.FillEllipse(currentPointBrush, x1 - ellipseWidthHeight, y1 - ellipseWidthHeight, 2 * ellipseWidthHeight, 2 * ellipseWidthHeight)

                        Case ecmIgnition
                            If frmMain.frmIgnitionGrid.Visible Then
                                currentPointBrush = New SolidBrush(frmMain.frmIgnitionGrid.Grid.Item(i, LOAD_INDEX_MAX - j).Style.BackColor)
                            Else
                                currentPointBrush = New SolidBrush(arrayData.ignition.backgroundColor(i, LOAD_INDEX_MAX - j))
                            End If
                            e.FillEllipse(currentPointBrush, x1 - ellipseWidthHeight, y1 - ellipseWidthHeight, 2 * ellipseWidthHeight, 2 * ellipseWidthHeight)

                        Case ecmLambdaDesired
                            If frmMain.frmDesiredLambdaGrid.Visible Then
                                currentPointBrush = New SolidBrush(frmMain.frmDesiredLambdaGrid.Grid.Item(i, LOAD_INDEX_MAX - j).Style.BackColor)
                            Else
                                currentPointBrush = New SolidBrush(arrayData.desiredLambda.backgroundColor(i, LOAD_INDEX_MAX - j))
                            End If
                            e.FillEllipse(currentPointBrush, x1 - ellipseWidthHeight, y1 - ellipseWidthHeight, 2 * ellipseWidthHeight, 2 * ellipseWidthHeight)

                        Case ecmLambdaCorrection
                            If frmMain.frmFuelGrid.Visible Then
                                currentPointBrush = New SolidBrush(frmMain.frmFuelGrid.Grid.Item(i, LOAD_INDEX_MAX - j).Style.BackColor)
                            Else
                                currentPointBrush = New SolidBrush(arrayData.fuel.backgroundColor(i, LOAD_INDEX_MAX - j))
                            End If
                            e.FillEllipse(currentPointBrush, x1 - ellipseWidthHeight, y1 - ellipseWidthHeight, 2 * ellipseWidthHeight, 2 * ellipseWidthHeight)

                    End Select
                    ' Each brush is disposed per point and set back to Nothing, so a type with no
                    ' case here finds Nothing and skips the Dispose.
                    If currentPointBrush IsNot Nothing Then currentPointBrush.Dispose()
                    currentPointBrush = Nothing
                Next j
            Next i
        End If

        x1 = xTranslation - 10
        y1 = yTranslation - 10
        x2 = 20
        y2 = 20
        e.DrawLine(axes1, Axes(0).Trans(0), Axes(0).Trans(1), Axes(1).Trans(0), Axes(1).Trans(1))
        e.DrawLine(axes2, Axes(0).Trans(0), Axes(0).Trans(1), Axes(2).Trans(0), Axes(2).Trans(1))

        x1 = Axes(4).Trans(0)
        y1 = Axes(4).Trans(1)
        ' The label angle is the screen direction of the x axis in degrees, so the text follows
        ' the axis as the view turns. For example, an axis running down and to the right at equal
        ' x and y steps gives 45.
        Dim theAngle As Single = Math.Atan2(Axes(1).Trans(1) - Axes(0).Trans(1), Axes(1).Trans(0) - Axes(0).Trans(0)) * 180 / 3.14159
        ' Translate, then rotate, then undo both in reverse order, so only the label is turned and
        ' later drawing uses the untouched transform.
        e.TranslateTransform(x1, y1)
        e.RotateTransform(theAngle)
        e.DrawString(Label2.Text, Label2.Font, Brushes.Green, 0, 0)
        e.RotateTransform(-theAngle)
        e.TranslateTransform(-x1, -y1)

        x1 = Axes(5).Trans(0)
        y1 = Axes(5).Trans(1)
        ' The y label's angle is taken from the axis end back to the origin, the opposite
        ' direction to the x label's.
        theAngle = Math.Atan2(Axes(0).Trans(1) - Axes(2).Trans(1), Axes(0).Trans(0) - Axes(2).Trans(0)) * 180 / 3.14159
        e.TranslateTransform(x1, y1)
        e.RotateTransform(theAngle)
        e.DrawString(Label3.Text, Label3.Font, Brushes.Cyan, 0, 0)
        e.RotateTransform(-theAngle)
        e.TranslateTransform(-x1, -y1)

        ' center text 
        Dim tmpTextSize As SizeF

        tmpTextSize = e.MeasureString(Label4.Text, Label4.Font)
        ' Title and hint are centred from their measured text; the hint sits 30 pixels above the
        ' bottom and the title 5 pixels below the top.
        x1 = (Me.ClientRectangle.Width - tmpTextSize.Width) / 2
        y1 = Me.ClientRectangle.Height - 30
        Label4.Location = New Point(x1, y1)

        tmpTextSize = e.MeasureString(Label1.Text, Label1.Font)
        x1 = (Me.ClientRectangle.Width - tmpTextSize.Width) / 2
        y1 = 5
        Label1.Location = New Point(x1, y1)

        Select Case dataTypeFlag

            Case ecmFuel, ecmIgnition, ecmLambdaCorrection, ecmLambdaDesired
                'We really should draw this current cell line and ellipse after other points so that they are most visible
                x1 = Points(realTimeData.lookupRpm1, LOAD_INDEX_MAX - realTimeData.lookupLoad1).Trans(0)
                y1 = Points(realTimeData.lookupRpm1, LOAD_INDEX_MAX - realTimeData.lookupLoad1).Trans(1)
                x2 = Points(realTimeData.lookupRpm2, LOAD_INDEX_MAX - realTimeData.lookupLoad2).Trans(0)
                y2 = Points(realTimeData.lookupRpm2, LOAD_INDEX_MAX - realTimeData.lookupLoad2).Trans(1)
                e.DrawLine(marker1, x1, y1, x2, y2)

                x1 = Points(realTimeData.lookupRpm2, LOAD_INDEX_MAX - realTimeData.lookupLoad1).Trans(0)
                y1 = Points(realTimeData.lookupRpm2, LOAD_INDEX_MAX - realTimeData.lookupLoad1).Trans(1)
                x2 = Points(realTimeData.lookupRpm1, LOAD_INDEX_MAX - realTimeData.lookupLoad2).Trans(0)
                y2 = Points(realTimeData.lookupRpm1, LOAD_INDEX_MAX - realTimeData.lookupLoad2).Trans(1)
                e.DrawLine(marker1, x1, y1, x2, y2)

        End Select

        'Draw dot showing the current active cell
        Select Case dataTypeFlag
            Case ecmFuel
                If frmMain.frmFuelGrid.Visible Then
                    ' Only the first selected cell is marked. Its column is the RPM index, and its
                    ' row is mirrored into the plot's j, so row 0 maps to j = LOAD_INDEX_MAX.
                    Dim i2 As Integer = frmMain.frmFuelGrid.Grid.GetCellCount(DataGridViewElementStates.Selected)
                    If i2 > 0 Then  'if something is selected show it
                        j = LOAD_INDEX_MAX - frmMain.frmFuelGrid.Grid.SelectedCells(0).RowIndex
                        i = frmMain.frmFuelGrid.Grid.SelectedCells(0).ColumnIndex
                        x1 = Points(i, j).Trans(0)
                        y1 = Points(i, j).Trans(1)
                        e.DrawEllipse(marker2, x1 - 5, y1 - 5, 10, 10)
                    End If
                End If
            Case ecmIgnition
                If frmMain.frmIgnitionGrid.Visible Then
                    Dim i2 As Integer = frmMain.frmIgnitionGrid.Grid.GetCellCount(DataGridViewElementStates.Selected)
                    If i2 > 0 Then  'if something is selected show it
                        j = LOAD_INDEX_MAX - frmMain.frmIgnitionGrid.Grid.SelectedCells(0).RowIndex
                        i = frmMain.frmIgnitionGrid.Grid.SelectedCells(0).ColumnIndex
                        x1 = Points(i, j).Trans(0)
                        y1 = Points(i, j).Trans(1)
                        e.DrawEllipse(marker2, x1 - 5, y1 - 5, 10, 10)
                    End If
                End If
            Case ecmLambdaDesired
                If frmMain.frmDesiredLambdaGrid.Visible Then
                    Dim i2 As Integer = frmMain.frmDesiredLambdaGrid.Grid.GetCellCount(DataGridViewElementStates.Selected)
                    If i2 > 0 Then  'if something is selected show it
                        j = LOAD_INDEX_MAX - frmMain.frmDesiredLambdaGrid.Grid.SelectedCells(0).RowIndex
                        i = frmMain.frmDesiredLambdaGrid.Grid.SelectedCells(0).ColumnIndex
                        x1 = Points(i, j).Trans(0)
                        y1 = Points(i, j).Trans(1)
                        e.DrawEllipse(marker2, x1 - 5, y1 - 5, 10, 10)
                    End If
                End If
            Case ecmLambdaCorrection
                If frmLambdaArray.Visible Then
                    Dim i2 As Integer = frmLambdaArray.Grid.GetCellCount(DataGridViewElementStates.Selected)
                    If i2 > 0 Then  'if something is selected show it
                        j = LOAD_INDEX_MAX - frmLambdaArray.Grid.SelectedCells(0).RowIndex
                        i = frmLambdaArray.Grid.SelectedCells(0).ColumnIndex
                        x1 = Points(i, j).Trans(0)
                        y1 = Points(i, j).Trans(1)
                        e.DrawEllipse(marker2, x1 - 5, y1 - 5, 10, 10)
                    End If
                End If

            Case compOrPwm
            Case Else
                Debug.Print("fix this")
        End Select

        ' Every pen is created per paint and released here.
        current.Dispose()
        axes1.Dispose()
        axes2.Dispose()
        marker1.Dispose()
        marker2.Dispose()

    End Sub

    ''' <summary>
    ''' Recomputes and repaints in one call; DrawSurface alone leaves the screen unchanged until the
    ''' next paint.
    ''' </summary>
    Public Sub reDrawSurface()
        Me.DrawSurface()
        Me.Refresh()
    End Sub

#End Region

#Region " Class Event Handlers "

    Private Sub MenuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Same zoom step as the + key in ProcessCmdKey.
    ''' </summary>
    Private Sub MenuZoomIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuZoomIn.Click
        Me.zoomAxis = Me.zoomAxis * ZoomAxisFactor
        DrawSurface()
        Me.Refresh()
    End Sub

    Private Sub MenuZoomOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuZoomOut.Click
        Me.zoomAxis = Me.zoomAxis / ZoomAxisFactor
        DrawSurface()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Multiplies the frame zoom, matching PageDown.
    ''' </summary>
    Private Sub MenuIncreaseSize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuIncreaseSize.Click
        Me.zoomFrame = Me.zoomFrame * ZoomFrameFactor
        DrawSurface()
        Me.Refresh()
    End Sub

    Private Sub MenuDecreaseSize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDecreaseSize.Click
        Me.zoomFrame = Me.zoomFrame / ZoomFrameFactor
        DrawSurface()
        Me.Refresh()
    End Sub

#End Region

    Public Sub New(ByVal typeFlag As Byte)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' dataTypeFlag must be set before setupLables, which chooses the texts and WindowNumber
        ' from it.
        dataTypeFlag = typeFlag

        ' set fonts to have the same size
        Label2.Font = New Font("Arial", fontSize10, FontStyle.Regular)
        Label3.Font = New Font("Arial", fontSize10, FontStyle.Regular)
        Label4.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Label1.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        ' put labels in place
        setupLables()

        ' no movement of window yet
        frmMoveFlag = False

    End Sub

    ''' <summary>
    ''' For compOrPwm, the title becomes a list of what the window can plot, a shorter one when
    ''' ignitionOnlyFlag is set. For every type the axis and hint texts are emptied, so
    ''' DrawCurrentSurface draws empty axis labels until DrawSurface runs setupLables again.
    ''' </summary>
    Private Sub setupEmptyDisplay()
        If dataTypeFlag = compOrPwm Then
            If ignitionOnlyFlag Then
                Label1.Text = "This window plots 3D parameters" & vbCrLf & _
                        "that are selected. These include:" & vbCrLf & _
                        "Air Temperarure Compensation" & vbCrLf & _
                        "Coolant Temperature Compensation" & vbCrLf & _
                        "Traction Control"
            Else
                Label1.Text = "This window plots 3D parameters" & vbCrLf & _
                        "that are selected. These include:" & vbCrLf & _
                        "PWM Tables" & vbCrLf & _
                        "Air Temp Compensation - Fuel" & vbCrLf & _
                        "Air Temperarure Compensation - Ignition" & vbCrLf & _
                        "Coolant Temperature Compensation - Fuel" & vbCrLf & _
                        "Coolant Temperature Compensation - Ignition" & vbCrLf & _
                        "Traction Control"
            End If
        End If
        Label2.Text = ""
        Label3.Text = ""
        Label4.Text = ""
    End Sub


    ''' <summary>
    ''' Sets the title, the axis names and WindowNumber for the table type. WindowNumber selects the
    ''' shared saveWindow entry used by SetupWindow, SaveFormPosition and FormClosing.
    ''' </summary>
    Public Sub setupLables()
        Dim whichPwm As Integer

        Select Case dataTypeFlag

            Case ecmFuel
                Label1.Font = New Font("Arial", fontSize12, FontStyle.Regular)
                Label1.Text = "Fuel Table"
                WindowNumber = 5
                Label2.Text = "RPM"
                Label3.Text = "Load"
                Label4.Text = "Arrow keys to rotate view." & vbCrLf & "Right click for options."


            Case ecmIgnition
                Label1.Font = New Font("Arial", fontSize12, FontStyle.Regular)
                Label1.Text = "Ignition Table"
                WindowNumber = 6
                Label2.Text = "RPM"
                Label3.Text = "Load"
                Label4.Text = "Arrow keys to rotate view." & vbCrLf & _
                                "Right click for options."

            Case ecmLambdaCorrection
                Label1.Font = New Font("Arial", fontSize12, FontStyle.Regular)
                Label1.Text = "Long Term Factor Table"
                WindowNumber = 29
                Label2.Text = "RPM"
                Label3.Text = "Load"
                Label4.Text = "Arrow keys to rotate view." & vbCrLf & _
                                "Right click for options."

            Case ecmLambdaDesired
                Label1.Font = New Font("Arial", fontSize12, FontStyle.Regular)
                Label1.Text = "Target Lambda Table"
                WindowNumber = 28
                Label2.Text = "RPM"
                Label3.Text = "Load"
                Label4.Text = "Arrow keys to rotate view." & vbCrLf & _
                                "Right click for options."

            Case compOrPwm
                WindowNumber = 57

                Select Case windowWithFocus

                    Case pwm1, pwm2, pwm3, pwm4, pwm5, pwm6, pwm7, pwm8
                        ' Label2 names the drawn x axis, which LoadTheData fills from the table's
                        ' yArray, so it takes yType; Label3 takes xType for the same reason.
                        whichPwm = windowWithFocus - pwm1
                        Label1.Font = New Font("Arial", fontSize12, FontStyle.Regular)
                        Label1.Text = "PWM Table #" & whichPwm + 1
                        Label2.Text = pwmTypeArray(engineData.pwm(whichPwm).yType)
                        Label3.Text = pwmTypeArray(engineData.pwm(whichPwm).xType)
                        Label4.Text = "Arrow keys to rotate view." & vbCrLf & _
                                        "Right click for options."

                    Case airTempCompFuel
                        Label1.Font = New Font("Arial", fontSize12, FontStyle.Regular)
                        Label1.Text = "Air Temp Comp Fuel"
                        Label3.Text = "Load"
                        Label2.Text = "Temp"
                        Label4.Text = "Arrow keys to rotate view." & vbCrLf & _
                                        "Right click for options."


                    Case coolantTempCompFuel
                        Label1.Font = New Font("Arial", fontSize12, FontStyle.Regular)
                        Label1.Text = "Coolant Temp Comp Fuel"
                        Label3.Text = "Load"
                        Label2.Text = "Temp"
                        Label4.Text = "Arrow keys to rotate view." & vbCrLf & _
                                        "Right click for options."

                    Case airTempCompIgn
                        Label1.Font = New Font("Arial", fontSize12, FontStyle.Regular)
                        Label1.Text = "Air Temp Comp Ign"
                        Label3.Text = "Load"
                        Label2.Text = "Temp"
                        Label4.Text = "Arrow keys to rotate view." & vbCrLf & _
                                        "Right click for options."

                    Case coolantTempCompIgn
                        Label1.Font = New Font("Arial", fontSize12, FontStyle.Regular)
                        Label1.Text = "Coolant Temp Comp Ign"
                        Label3.Text = "Load"
                        Label2.Text = "Temp"
                        Label4.Text = "Arrow keys to rotate view." & vbCrLf & _
                                        "Right click for options."

                    Case tcDesired
                        Label1.Font = New Font("Arial", fontSize12, FontStyle.Regular)
                        ' Only the title depends on engineData.tcType; both variants plot
                        ' tcDesiredArray.
                        If engineData.tcType = TC_TYPE_SLIP Then
                            Label1.Text = "Traction Control - Desired Slip"
                        Else
                            Label1.Text = "Traction Control - Desired Rate"
                        End If
                        Label3.Text = tcDesiredTypeArray(engineData.tcDesiredArray.xType)
                        Label2.Text = tcDesiredTypeArray(engineData.tcDesiredArray.yType)
                        Label4.Text = "Arrow keys to rotate view." & vbCrLf & _
                                        "Right click for options."

                End Select

            Case Else
                ' An unknown type only shows a message; WindowNumber keeps its previous value.
                MsgBox("unknown frm3dPlot type")
        End Select
    End Sub

    ' debug code 
    Private Sub DumpMatrix(ByVal t As Double(,))
        ' Prints a 4 by 4 matrix row by row to the debug output, with two decimals.
        Dim i, j As Int16
        Dim textOut As String
        For i = 0 To 3
            textOut = " "
            For j = 0 To 3
                textOut = textOut & t(i, j).ToString("F2") & " "
            Next j
            Debug.Print(textOut)
        Next i
        Debug.Print(" ")
    End Sub

    ' debug code 
    Private Sub DumpPoint(ByVal x As Point3D)
        ' Prints each coordinate of a point beside its transformed value.
        Dim textOut As String

        textOut = " x " & x.Coord(0).ToString("F2") & " " & x.Trans(0).ToString("F2")
        Debug.Print(textOut)
        textOut = " y " & x.Coord(1).ToString("F2") & " " & x.Trans(1).ToString("F2")
        Debug.Print(textOut)
        textOut = " z " & x.Coord(2).ToString("F2") & " " & x.Trans(2).ToString("F2")
        Debug.Print(textOut)
        textOut = " s " & x.Coord(3).ToString("F2") & " " & x.Trans(3).ToString("F2")
        Debug.Print(textOut)

    End Sub

    ' debug code 
    Private Sub DumpText(ByVal tmpStr As String)
        Debug.Print(tmpStr)
    End Sub

    ''' <summary>
    ''' Any button starts a window drag. The stored point combines the click position with the
    ''' form's location and is the reference MouseMove measures from.
    ''' </summary>
    Private Sub frm3dPlot_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Me.frmMoveFlag = True
        Me.pointClicked = Me.PointToScreen(New Point(e.X - Me.Left, e.Y - Me.Top))
    End Sub

    ''' <summary>
    ''' While dragging, the new location comes from the current mouse position relative to the
    ''' stored point, and it is applied only when it differs from the current one.
    ''' </summary>
    Private Sub frm3dPlot_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        ' if form move flag is true then move the window
        If Me.frmMoveFlag Then
            Dim screenPointClicked As Point
            screenPointClicked = Me.PointToScreen(New Point(e.X - pointClicked.X, _
                                    e.Y - pointClicked.Y))
            If Me.Location.X <> screenPointClicked.X Or _
                            Me.Location.Y <> screenPointClicked.Y Then
                Me.Location = screenPointClicked
            End If
        End If

    End Sub

    ''' <summary>
    ''' Ending a drag saves the position at once, so saveWindow stays current.
    ''' </summary>
    Private Sub frm3dPlot_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        Me.frmMoveFlag = False
        SaveFormPosition()
    End Sub

    Private Sub frm3dPlot_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' All drawing happens here from the precomputed Trans values; Load turns on double
        ' buffering.
        Me.DrawCurrentSurface(e.Graphics)
    End Sub

    ' setupWindow
    Public Sub SetupWindow()
        ' Shows the form and marks its saveWindow entry open. The saved top and left are applied
        ' only while the state is Normal, and the saved window state is applied after them.
        Me.Visible = True
        saveWindow(WindowNumber).open = True
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(WindowNumber).top
            Me.Left = saveWindow(WindowNumber).left
        End If
        Me.WindowState = saveWindow(WindowNumber).windowState
        ' Ends by clearing the axis and hint texts (see setupEmptyDisplay).
        setupEmptyDisplay()
    End Sub

    'save form positions
    Public Sub SaveFormPosition()
        ' Only bounds from the Normal state are stored, so minimized or maximized sizes never
        ' overwrite the saved ones.
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(WindowNumber).top = Me.Top
            saveWindow(WindowNumber).left = Me.Left
            saveWindow(WindowNumber).width = Me.Width
            saveWindow(WindowNumber).height = Me.Height
        End If
    End Sub

    ' Resize End - save the new size (not final size since window can be resized quickly)
    Private Sub frm3dPlot_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
    End Sub

    ' close form
    Private Sub frm3dPlot_FormClosing(ByVal sender As Object, _
                            ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close marks the window as closed; for other close reasons, open stays set.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(WindowNumber).open = False
        End If
        ' The window state is saved for every close reason.
        saveWindow(WindowNumber).windowState = CInt(Me.WindowState)

        ' With overrideDisposeFlag set, the close is cancelled and the form is only hidden, so
        ' this instance and its view state remain.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Private Sub menuShoweMarkers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuShowMarkers.Click
        ' Markers use the existing Trans values, so a Refresh is enough without DrawSurface.
        showMarkerColorsFlag = Not showMarkerColorsFlag
        menuShowMarkers.Checked = showMarkerColorsFlag
        Refresh()

    End Sub
End Class
