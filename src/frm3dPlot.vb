Imports System.Drawing.Drawing2D
Public Class frm3dPlot
    ''' <summary>
    ''' Coord and Trans are arrays inside a structure, so copying a Point3D copies only the array
    ''' references and both copies share the same arrays.
    ''' </summary>
    Private Structure Point3D
        Public Coord() As Single
        ' Coord is an array of 4 numbers representing [X, Y, Z, 1]. 
        ' The fourth number is so that Coord.Trans and its product with the transformation 
        ' matrix work.

        Public Trans() As Single
        ' Trans is an array of 4 numbers that get calculated that are after the coords are 
        ' translated and rotated. We don't actually do the scaling, however.

    End Structure

    Const InitialHeigthWidth As Integer = 400
    ''' <summary>
    ''' Each zoom step multiplies or divides by 1.1, so two steps in give 1.21.
    ''' </summary>
    Const ZoomAxisFactor As Double = 1.1
    ''' <summary>
    ''' Each step is 1.05, so the window goes 400, 420, 441.
    ''' </summary>
    Const ZoomFrameFactor As Double = 1.05

    Private zoomAxis As Single      'zoom factor for axis' lenght due to zooming
    Private zoomFrame As Single        'zoom factor for frame

    Private WindowNumber As Integer
    Private mypath As New GraphicsPath

    '3D system paramters
    Private iMax, jMax As UInt16                ' iMax, jMax are the number of columns and rows of our point
    ' grid. Zero based arrays makes iMax = the number of columns - 1.
    Private centerPoint As Point3D ' represents the center of our coordinate system (center of canvas)
    ''' <summary>
    ''' Index 0 is the origin, 1 to 3 are the axis ends, and 4 and 5 are the label anchors.
    ''' frm3dPlot_Load allocates exactly indices 0 to 5.
    ''' </summary>
    Private Axes(5) As Point3D               ' holds the axes and the axis label positions
    ''' <summary>
    ''' Sized once in frm3dPlot_Load from arrayData.rpmPoints and loadPoints. Every grid that
    ''' LoadTheData fills must fit within those bounds, because Points is indexed up to iMax and
    ''' jMax.
    ''' </summary>
    Private Points(,) As Point3D              ' holds the data set to draw the surface with rows going along
    ' the XRANGE axis and columns going along the YRANGE axis.

    'transformations
    Private xTranslation As Single         'distance to shift data horizondally and vertically
    Private yTranslation As Single
    Private zTranslation As Single
    Private xRotationAngle As Double       'angle data is rotated in x direction (around y axis) and y
    Private yRotationAngle As Double
    Private zRotationAngle As Double
    Private rotationMatrix(3, 3) As Double     'matrix that gets multiplied by the cumulative (x,y,z)
    ' rotation angle
    Dim translationMatrix(3, 3) As Double      'matrix that gets multiplied by transformations

    Dim xScale As Single                   'Scale factor to make everything fit on screen better.
    Dim yScale As Single
    Dim zScale As Single

    Dim xMin, xMax As Single               ' minimum and maximum values of the input data set
    Dim yMax, yMin As Single
    Dim zMax, zMin As Single

    Dim mouseDownFlag As Boolean
    Private distanceToCenter As Single
    Private dataTypeFlag As Byte

    Private frmMoveFlag As Boolean
    Private pointClicked As Point

    Private lookupRpm1Save, lookupRpm2Save As Byte
    Private lookupLoad1Save, lookupLoad2Save As Byte

    Dim xData() As Single
    Dim yData() As Single
    Dim zData(,) As Single

    Private showMarkerColorsFlag As Boolean

    ''' <summary>
    ''' Overwrites all 16 entries, so M must be at least 4 x 4.
    ''' </summary>
    Public Sub MakeIdentity(ByRef M(,) As Double)

        Dim i, j As Byte
        For i = 0 To 3
            For j = 0 To 3
                If i = j Then
                    M(i, j) = 1
                Else
                    M(i, j) = 0
                End If
            Next j
        Next i

    End Sub

    ''' <summary>
    ''' R must be a different array from A and B. Arrays pass as references, so aliasing would
    ''' overwrite inputs while they are still being read. The sum is held as Single.
    ''' </summary>
    Public Sub MatrixMatrixMult(ByRef R(,) As Double, ByVal A(,) As Double, ByVal B(,) As Double)
        'Does matrix multiplication R = A * B into

        Dim i, j, k As Byte
        Dim sum As Single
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

    ''' <summary>
    ''' Treats Ppt as a row vector and computes Rpt = Ppt * A. Rpt must be a different array from
    ''' Ppt, because Rpt is written while Ppt is still being read.
    ''' </summary>
    Public Sub VectorMatrixMult(ByRef Rpt() As Single, ByVal Ppt() As Single, ByVal A(,) As Double)
        'This routine multiplies a vector by a matrix R = P * A into

        Dim sum As Single
        Dim j, k As Byte
        For k = 0 To 3
            sum = 0
            For j = 0 To 3
                sum = sum + Ppt(j) * A(j, k)
            Next j
            Rpt(k) = sum
        Next
        ' The fourth component left in sum is w, and x, y and z are divided by it, which is the
        ' homogeneous divide. With the rotation matrices built here the last column stays (0, 0,
        ' 0, 1), so for a point with Coord(3) = 1 the value of w is 1 and the divide changes
        ' nothing. If w were 0, the Single division would give infinity or NaN rather than raise
        ' an error.
        Rpt(0) = Rpt(0) / sum
        Rpt(1) = Rpt(1) / sum
        Rpt(2) = Rpt(2) / sum
        Rpt(3) = 1
    End Sub

    Private Sub ComputeTranslationMatrix(ByRef matrix As Double(,))
        ' This function sets the appropriate values of the translationMatrix.
        ' You do not need to understand every little detail, but if you do understand, then 
        ' why these step occur makes sense (do a bunch of simple examples to get the idea if 
        ' that will help) (visualize what your getting).


        MakeIdentity(matrix)

        matrix(0, 3) = xTranslation
        matrix(1, 3) = yTranslation
        matrix(2, 3) = zTranslation

    End Sub

    Private Sub ComputeRotationMatrix(ByRef t As Double(,))
        ' This function will populate the rotationMatrix array. You do not need to understand 
        ' every little detail in thing function, but you will need to be able to complete it.
        ' You should feel free to write it entirely on you own if you want (though it is not 
        ' necessary to do so).

        Dim cosA, sinA As Double
        Dim rotateZ(3, 3) As Double
        Dim rotateX(3, 3) As Double

        MakeIdentity(rotateZ)
        MakeIdentity(rotateX)

        cosA = Math.Cos(zRotationAngle)
        sinA = Math.Sin(zRotationAngle)

        ' Only rows and columns 0 and 1 change, so z and w pass through unchanged.
        rotateZ(0, 0) = cosA            ' rotateZ Matrix 
        rotateZ(1, 0) = sinA
        rotateZ(0, 1) = -sinA
        rotateZ(1, 1) = cosA

        cosA = Math.Cos(xRotationAngle)
        sinA = Math.Sin(xRotationAngle)

        ' Only rows and columns 1 and 2 change, so x and w pass through unchanged.
        rotateX(1, 1) = cosA            ' rotateX Matrix
        rotateX(2, 1) = sinA
        rotateX(1, 2) = -sinA
        rotateX(2, 2) = cosA

        ' Under the row-vector product in VectorMatrixMult, p * (rotateZ * rotateX) applies the z
        ' rotation (Left/Right keys) first and the x tilt (Up/Down keys) second. Swapping the
        ' operands changes how the view turns.
        MatrixMatrixMult(t, rotateZ, rotateX)
    End Sub

    ''' <summary>
    ''' The order of these steps matters. The label texts must be set before LoadTheData, because
    ''' LoadTheData positions the axis labels from Label2 and Label3 sizes. LoadTheData also resizes
    ''' the form, which drawBoundry then reads. The rotation matrix must exist before
    ''' TransformTheData uses it. This routine does not repaint, so callers follow it with Refresh.
    ''' </summary>
    Public Sub DrawSurface()

        'A call from the parent form, DrawSurface makes the calls to ComputeRotationMatrix, 
        'LoadTheData and TransformTheData to actually make the surface and return it to 
        'DrawCurrentSurface for painting. DrawSurface also does any zoom processing.

        setupLables()

        ComputeRotationMatrix(rotationMatrix)

        LoadTheData()

        TransformTheData()

        drawBoundry()
    End Sub

    Private Sub LoadTheData()
        ' This function will populate the points array. You do not need to understand 
        ' every little detail in this function, but you will need to be able to specify the set
        ' of q (x,y,z) values that can be used to plot the surface that you select from the 
        ' provided function options.

        Dim investigate As Single
        Dim i As Byte
        Dim j As Byte
        Dim value As Single
        Dim graphIndex As Integer = -1
        Dim k, l As Byte

        Select Case dataTypeFlag
            Case WT_GRAPH
                Select Case windowWithFocus
                    Case wPWM1 To wPWM8
                        ' For PWM tables the plot's x axis takes the table's yArray and the plot's
                        ' y axis takes its xArray.
                        ReDim xData(UBound(engineData.pwm(0).yArray))
                        ReDim yData(UBound(engineData.pwm(0).xArray))
                        ReDim zData(UBound(engineData.pwm(0).array, 1), UBound(engineData.pwm(0).array, 2))
                        graphIndex = windowWithFocus - wPWM1
                    Case wWNewCompFuel To wWNewCompCoolantIgnition
                        ReDim xData(UBound(engineData.comp(0).array, 2))
                        ReDim yData(UBound(engineData.comp(0).array, 1))
                        ReDim zData(UBound(engineData.comp(0).array, 2), UBound(engineData.comp(0).array, 1))
                        graphIndex = windowWithFocus - wWNewCompFuel
                    Case wTCDesiredT
                        ReDim xData(UBound(engineData.tcDesiredArray.yArray))
                        ReDim yData(UBound(engineData.tcDesiredArray.xArray))
                        ReDim zData(UBound(engineData.tcDesiredArray.array, 1), UBound(engineData.tcDesiredArray.array, 2))
                        graphIndex = 0

                End Select
            Case Else
                ReDim xData(RPM_INDEX_MAX)
                ReDim yData(LOAD_INDEX_MAX)
                ReDim zData(RPM_INDEX_MAX, LOAD_INDEX_MAX)
        End Select

        ' UBound throws when xData or yData was never allocated, for example when windowWithFocus
        ' matched no graph case on a first call. The plot then falls back to a single zero point
        ' instead of failing.
        Try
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

        Select Case dataTypeFlag
            Case WT_FUEL_TABLE
                For i = 0 To iMax
                    xData(i) = arrayData.rpmArray(i)
                Next
                For j = 0 To jMax
                    yData(j) = arrayData.loadArray(j)
                Next
                For k = 0 To iMax
                    For l = 0 To jMax
                        ' Load rows are read in reverse, so l = 0 takes row LOAD_INDEX_MAX and l =
                        ' LOAD_INDEX_MAX takes row 0. The marker colours, the lookup cross and the
                        ' selected-cell ring all apply the same LOAD_INDEX_MAX - index flip to
                        ' land on the matching point.
                        zData(k, l) = arrayData.fuel.raw(k, LOAD_INDEX_MAX - l)
                    Next
                Next

            Case WT_IGNITION_TABLE
                For i = 0 To iMax
                    xData(i) = arrayData.rpmArray(i)
                Next
                For j = 0 To jMax
                    yData(j) = arrayData.loadArray(j)
                Next
                For k = 0 To iMax
                    For l = 0 To jMax
                        zData(k, l) = arrayData.ignition.raw(k, LOAD_INDEX_MAX - l)
                    Next
                Next

            Case WT_LAMBDA_CORRECTION
                For i = 0 To iMax
                    xData(i) = arrayData.rpmArray(i)
                Next
                For j = 0 To jMax
                    yData(j) = arrayData.loadArray(j)
                Next
                For k = 0 To iMax
                    For l = 0 To jMax
                        zData(k, l) = arrayData.lambdaCorrectionArray(k, LOAD_INDEX_MAX - l)
                    Next
                Next

            Case WT_TARGET_LAMBDA_TABLE
                For i = 0 To iMax
                    xData(i) = arrayData.rpmArray(i)
                Next
                For j = 0 To jMax
                    yData(j) = arrayData.loadArray(j)
                Next
                For k = 0 To iMax
                    For l = 0 To jMax
                        zData(k, l) = arrayData.desiredLambda.raw(k, LOAD_INDEX_MAX - l)
                    Next
                Next

            Case WT_GRAPH
                Select Case windowWithFocus
                    Case wPWM1 To wPWM8
                        For i = 0 To iMax
                            For j = 0 To jMax
                                zData(i, j) = engineData.pwm(graphIndex).array(i, j)
                            Next
                        Next
                        For i = 0 To iMax
                            xData(i) = engineData.pwm(graphIndex).yArray(i)
                        Next
                        For j = 0 To jMax
                            yData(j) = engineData.pwm(graphIndex).xArray(j)
                        Next
                    Case wWNewCompFuel To wWNewCompCoolantIgnition
                        For i = 0 To iMax
                            For j = 0 To jMax
                                ' zData is allocated transposed relative to the comp array, so the
                                ' indices swap when it is read.
                                zData(i, j) = engineData.comp(graphIndex).array(j, i)
                            Next
                        Next
                        For i = 0 To iMax
                            ' Compensation tables get no breakpoint values here, so the axes are
                            ' plain indices, with y reversed. For example, jMax = 4 gives 4, 3, 2,
                            ' 1, 0.
                            xData(i) = i
                        Next
                        For j = 0 To jMax
                            yData(j) = jMax - j

                        Next
                    Case wTCDesiredT
                        For i = 0 To iMax
                            For j = 0 To jMax
                                zData(i, j) = engineData.tcDesiredArray.array(i, j)
                            Next
                        Next
                        For i = 0 To iMax
                            xData(i) = engineData.tcDesiredArray.yArray(i)
                        Next
                        For j = 0 To jMax
                            yData(j) = engineData.tcDesiredArray.xArray(j)
                        Next

                End Select

            Case Else
                If iMax = 0 Then
                    yData(0) = 0
                    xData(0) = 0
                    zData(0, 0) = 0
                End If
        End Select

        ' The form is resized before any ClientRectangle value is read, because the translations
        ' and scales below depend on the new size. For example, zoomFrame 1.05 gives 420 x 420.
        Me.Height = InitialHeigthWidth * zoomFrame
        Me.Width = InitialHeigthWidth * zoomFrame

        xTranslation = Me.ClientRectangle.Width / 2         'Place the zero points of the graph in the 
        yTranslation = Me.ClientRectangle.Height / 2        'center of the screen.
        zTranslation = 0

        ' find the maximum and minimum values of the data set

        xMax = xData(0)
        xMin = xData(0)

        For i = 1 To iMax
            investigate = xData(i)
            If investigate > xMax Then xMax = investigate
            If investigate < xMin Then xMin = investigate
        Next i

        yMax = yData(0)
        yMin = yData(0)

        For j = 1 To jMax
            investigate = yData(j)
            If investigate > yMax Then yMax = investigate
            If investigate < yMin Then yMin = investigate
        Next j

        zMin = zData(0, 0)
        zMax = zData(0, 0)
        For i = 0 To iMax
            For j = 0 To jMax
                investigate = zData(i, j)
                If investigate > zMax Then
                    zMax = investigate
                End If
                If investigate < zMin Then
                    zMin = investigate
                End If
            Next j
        Next i

        value = xMax - xMin
        ' A zero span, which happens with a single column or identical values, is replaced by 1 to
        ' avoid dividing by zero.
        If value = 0 Then
            value = 1
        End If

        ' The x span maps to 75% of the client width. For example, a width of 400 and a span of
        ' 6000 give 300 / 6000 = 0.05 px per unit.
        xScale = ((0.75) * Me.ClientRectangle.Width / (value))
        value = yMax - yMin
        If value = 0 Then
            value = 1
        End If

        yScale = ((0.75) * Me.ClientRectangle.Height / (value))
        ' A flat surface with a nonzero value is divided by zMax instead of by 1. In both cases
        ' every Coord(2) comes out as 0.
        value = zMax - zMin
        If value = 0 Then
            If zMax = 0 Then
                value = 1
            Else
                value = zMax
            End If
        End If
        ' The z range maps to half the client height. For example, a height of 400 and a z span of
        ' 50 give zScale = 4, so the surface rises 200 px before zoom.
        zScale = ((0.5) * Me.ClientRectangle.Height / (value))

        ' add a zoom factor to the XScale and YScale to make the 
        ' picture bigger or smaller

        xScale = xScale * zoomAxis
        yScale = yScale * zoomAxis
        zScale = zScale * zoomAxis

        'place the axis points in p with the appropriate coordinates

        'Axes(0) refers to the origin of our coordinate system. Once translated, it should be located 
        'at the center of the form.
        Axes(0).Coord(0) = -xTranslation
        Axes(0).Coord(1) = -yTranslation
        Axes(0).Coord(2) = -zTranslation
        Axes(0).Coord(3) = 1

        'Axes(1) refers to the X-axis. It is located (xMax - xMin)*xScale from the origin in the 
        'x-direction. 
        Axes(1).Coord(0) = ((xMax - xMin)) * xScale - xTranslation
        Axes(1).Coord(1) = -yTranslation
        Axes(1).Coord(2) = -zTranslation
        Axes(1).Coord(3) = 1

        'Axes(2) refers to the Y-axis. It is located (yMax - yMin)*yScale from the origin in the 
        'y-direction. 
        Axes(2).Coord(0) = -xTranslation
        Axes(2).Coord(1) = ((yMax - yMin)) * yScale - yTranslation
        Axes(2).Coord(2) = -zTranslation
        Axes(2).Coord(3) = 1

        'Axes(3) refers to the Z-axis. It is located 100 from the origin in the z-direction.
        Axes(3).Coord(0) = -xTranslation
        Axes(3).Coord(1) = -yTranslation
        ' The Z axis length is a fixed 100 units and is not scaled by zScale or zoomAxis.
        Axes(3).Coord(2) = 100 - zTranslation
        Axes(3).Coord(3) = 1

        'Label the X-axis accordingly with Axes(4)
        Axes(4).Coord(0) = (Axes(0).Coord(0) + Axes(1).Coord(0)) / 2 - Label2.Width / 2
        Axes(4).Coord(1) = (Axes(0).Coord(1) + Axes(1).Coord(1)) / 2 - Label2.Height
        Axes(4).Coord(2) = (Axes(0).Coord(2) + Axes(1).Coord(2)) / 2
        ' Averaging two w values of 1 keeps w at 1, which the divide in VectorMatrixMult relies
        ' on.
        Axes(4).Coord(3) = (Axes(0).Coord(3) + Axes(1).Coord(3)) / 2
        'Label the Y-axis accordingly with Axes(5)
        Axes(5).Coord(0) = (Axes(0).Coord(0) + Axes(2).Coord(0)) / 2 - Label3.Height
        Axes(5).Coord(1) = (Axes(0).Coord(1) + Axes(2).Coord(1)) / 2 + Label3.Width / 2
        Axes(5).Coord(2) = (Axes(0).Coord(2) + Axes(2).Coord(2)) / 2
        Axes(5).Coord(3) = (Axes(0).Coord(3) + Axes(2).Coord(3)) / 2

        ' create the Points array that holds the data in x, y, z coordinates
        ' store in X Y Z coordinates

        For i = 0 To iMax
            For j = 0 To jMax
                ' z has no translation, so zMin sits at 0. For example, zMin 10, zScale 4 and a
                ' value of 35 give 100.
                Points(i, j).Coord(0) = ((xData(i) - xMin)) * xScale - xTranslation
                Points(i, j).Coord(1) = ((yData(j) - yMin)) * yScale - yTranslation
                Points(i, j).Coord(2) = ((zData(i, j)) - zMin) * zScale
                Points(i, j).Coord(3) = 1
            Next j
        Next i

        ' The middle grid point is the pivot used for centring, found by integer division, so iMax
        ' = 15 gives 7. Its z is set to 0 so the surface height does not move the centring.
        i = iMax \ 2
        j = jMax \ 2

        centerPoint.Coord(0) = Points(i, j).Coord(0)
        centerPoint.Coord(1) = Points(i, j).Coord(1)
        centerPoint.Coord(2) = 0
        centerPoint.Coord(3) = Points(i, j).Coord(3)

    End Sub

    Private Sub TransformTheData()
        ' This function causes the ({xData(), yData(), zData()) to be find out where the 
        'x,y,z points get translated and rotated to. The information is
        ' stored back into the points array in the situated coordinates,
        ' After this other functions are used to calculate to where these get
        ' projected in the 2 dimensional drawing space. You do not need
        ' to understand every little detail in this function, but you
        ' you will need to be able to write it and figure out what
        ' it does on pretty well (you should understand how
        ' to put the drawing together)

        VectorMatrixMult(centerPoint.Trans, centerPoint.Coord, rotationMatrix)

        ' The loop counters are Byte, so grids are limited to indices 0 to 255.
        Dim i, j As Byte
        ' Shifts everything so the rotated grid centre lands at the horizontal middle and 60% of
        ' the way down. For example, a 400 x 400 client puts the centre at (200, 240).
        Dim xTransOffset As Single = Me.ClientRectangle.Width / 2 - centerPoint.Trans(0)
        Dim yTransOffset As Single = Me.ClientRectangle.Height * 0.6 - centerPoint.Trans(1)
        Dim zTransOffset As Single = 0

        For i = 0 To iMax
            For j = 0 To jMax

                VectorMatrixMult(Points(i, j).Trans, Points(i, j).Coord, rotationMatrix)
                Points(i, j).Trans(0) = Points(i, j).Trans(0) + xTransOffset
                Points(i, j).Trans(1) = Points(i, j).Trans(1) + yTransOffset
                Points(i, j).Trans(2) = Points(i, j).Trans(2) + zTransOffset

            Next j
        Next i

        For i = 0 To UBound(Axes)
            VectorMatrixMult(Axes(i).Trans, Axes(i).Coord, rotationMatrix)
            Axes(i).Trans(0) = Axes(i).Trans(0) + xTransOffset
            Axes(i).Trans(1) = Axes(i).Trans(1) + yTransOffset
            Axes(i).Trans(2) = Axes(i).Trans(2) + zTransOffset
        Next

    End Sub

    ''' <summary>
    ''' Modifiers are masked off, so Shift+Up rotates just as Up does. Keys not handled here go to
    ''' the base class, which keeps the Alt+M and Alt+C menu shortcuts working. Returning True stops
    ''' further processing of the key.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean

        ' This is even simpler than the key processing we have done in the past. This function
        ' gets called when keypresses happen. If they are a special key, then they get processed
        ' here, otherwise, they get passed on. It returns true/false to indicate whether it
        ' takes care of the key press or whether it is passed on.

        Dim keyCode As Keys = (keyData And Keys.KeyCode)

        Select Case keyCode
            Case Keys.Up
                ' 3.14159 / 36 is about 0.0873 rad per press.
                xRotationAngle += 3.14159 / 36 '5 degrees
            Case Keys.Down
                xRotationAngle -= 3.14159 / 36 '5 degrees
            Case Keys.Left
                zRotationAngle += 3.14159 / 36 '5 degrees
            Case Keys.Right
                zRotationAngle -= 3.14159 / 36 ' 5 degrees

            Case Keys.Oemplus, Keys.Add
                zoomAxis = zoomAxis * ZoomAxisFactor
            Case Keys.OemMinus, Keys.Subtract
                zoomAxis = zoomAxis / ZoomAxisFactor

            ' PageUp shrinks the window and PageDown enlarges it, matching the shortcut strings
            ' shown in the menu.
            Case Keys.PageUp
                zoomFrame = (zoomFrame / ZoomFrameFactor)
            Case Keys.PageDown
                zoomFrame = (zoomFrame * ZoomFrameFactor)
            Case Else
                Return MyBase.ProcessCmdKey(msg, keyData)
        End Select

        'Handles Zoom
        DrawSurface()
        ' Refresh paints synchronously, so the new view appears before the next key is processed.
        Me.Refresh()
        Return True
    End Function

    ''' <summary>
    ''' The title colour shows focus: white when active, yellow when inactive.
    ''' </summary>
    Private Sub frm3dPlot_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        Label1.ForeColor = Color.White
        BackColor = Color.Black
    End Sub


    ''' <summary>
    ''' Saves the view into the per-type globals read by frm3dPlot_Load, so the next window of the
    ''' same type reopens as this one was left. The graph view saves no marker flag, and Load always
    ''' starts it at False.
    ''' </summary>
    Private Sub frm3dPlot_Deactivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        Label1.ForeColor = Color.Yellow
        BackColor = Color.Black

        Select Case dataTypeFlag
            Case WT_FUEL_TABLE
                zoomAxisFuel = zoomAxis
                zoomFrameFuel = zoomFrame
                xRotationAngleFuel = xRotationAngle
                yRotationAngleFuel = yRotationAngle
                zRotationAngleFuel = zRotationAngle
                showMarkerFlagFuel = showMarkerColorsFlag
            Case WT_IGNITION_TABLE
                zoomAxisIgnition = zoomAxis
                zoomFrameIgnition = zoomFrame
                xRotationAngleIgnition = xRotationAngle
                yRotationAngleIgnition = yRotationAngle
                zRotationAngleIgnition = zRotationAngle
                showMarkerFlagIgnition = showMarkerColorsFlag
            Case WT_LAMBDA_CORRECTION
                zoomAxisLambdaCorrection = zoomAxis
                zoomFrameLambdaCorrection = zoomFrame
                xRotationAngleLambdaCorrection = xRotationAngle
                yRotationAngleLambdaCorrection = yRotationAngle
                zRotationAngleLambdaCorrection = zRotationAngle
                showMarkerFlagLambdaCorrection = showMarkerColorsFlag
            Case WT_TARGET_LAMBDA_TABLE
                zoomAxisLambdaDesired = zoomAxis
                zoomFrameLambdaDesired = zoomFrame
                xRotationAngleLambdaDesired = xRotationAngle
                yRotationAngleLambdaDesired = yRotationAngle
                zRotationAngleLambdaDesired = zRotationAngle
                showMarkerFlagLambdaDesired = showMarkerColorsFlag
            Case WT_GRAPH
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
    ''' Sets a rounded-rectangle window region from the current form size, so it has to run after
    ''' every resize. AddArc takes the bounding box, so 45 is the width of each corner's box, and
    ''' GraphicsPath joins consecutive segments into one outline.
    ''' </summary>
    Private Sub drawBoundry()
        ' This sets up a region 
        Dim radius As Integer = 45
        Dim width, height As Integer

        width = Me.Width
        height = Me.Height

        mypath.Reset()

        mypath.StartFigure()

        mypath.AddLine(radius, 0, width - radius, 0)
        mypath.AddArc(width - radius, 0, radius, radius, -90, 90)
        mypath.AddLine(width, radius, width, height - radius)
        mypath.AddArc(width - radius, height - radius, radius, radius, 0, 90)
        mypath.AddLine(width - radius, height, radius, height)
        mypath.AddArc(0, height - radius, radius, radius, 90, 90)
        mypath.AddLine(0, height - radius, 0, radius)
        mypath.AddArc(0, 0, radius, radius, 180, 90)

        mypath.CloseFigure()

        Me.Region = New Region(mypath)

    End Sub

    Private Sub frm3dPlot_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' This performs initialization, allocates memory for several of the arrays, sets initial values for
        ' rotations, zoom, etc., and sets the xMax, xMin, yMax and yMin points (and zoom factor).

        'Set the form-coordinates of the axes ends
        Dim functions(4, 4) As Single

        Dim i, j As Integer

        ' Every Coord and Trans array has to be allocated here before DrawSurface runs, because
        ' Point3D holds arrays that start out as Nothing.
        ReDim centerPoint.Coord(3)
        ReDim centerPoint.Trans(3)
        For i = 0 To 5
            ReDim Axes(i).Coord(3)
            ReDim Axes(i).Trans(3)
        Next i

        iMax = arrayData.rpmPoints
        jMax = arrayData.loadPoints

        ReDim Points(iMax, jMax)

        For i = 0 To iMax
            For j = 0 To jMax
                ReDim Points(i, j).Coord(3)
                ReDim Points(i, j).Trans(3)
            Next j
        Next i

        Me.MenuZoomIn.ShortcutKeyDisplayString = "+"
        MenuZoomOut.ShortcutKeyDisplayString = "-"
        MenuDecreaseSize.ShortcutKeyDisplayString = "Page Up"
        MenuIncreaseSize.ShortcutKeyDisplayString = "Page Down"

        Me.DoubleBuffered = True
        Me.BackColor = Color.Black
        Me.ForeColor = Color.White
        FormBorderStyle = FormBorderStyle.None
        Label2.Visible = False
        Label3.Visible = False

        Label1.ForeColor = Color.White
        Label2.ForeColor = Color.Green
        Label3.ForeColor = Color.Cyan
        Label4.ForeColor = Color.White

        Me.Width = InitialHeigthWidth * zoomFrame
        Me.Height = InitialHeigthWidth * zoomFrame

        'Set initial values for our main shape

        xRotationAngle = 4.1015202777777775
        yRotationAngle = 0
        zRotationAngle = -3.14159 / 9  '-20 degrees
        zoomAxis = 1
        zoomFrame = 1

        ' Restores the view last saved for this table type. The saved zoom values must be nonzero,
        ' because a zoomAxis of 0 makes every scale 0 and a zoomFrame of 0 gives an empty window.
        ' Case Else keeps the defaults above.
        Select Case dataTypeFlag
            Case WT_FUEL_TABLE
                zoomAxis = zoomAxisFuel
                zoomFrame = zoomFrameFuel
                xRotationAngle = xRotationAngleFuel
                yRotationAngle = yRotationAngleFuel
                zRotationAngle = zRotationAngleFuel
                showMarkerColorsFlag = showMarkerFlagFuel
            Case WT_IGNITION_TABLE
                zoomAxis = zoomAxisIgnition
                zoomFrame = zoomFrameIgnition
                xRotationAngle = xRotationAngleIgnition
                yRotationAngle = yRotationAngleIgnition
                zRotationAngle = zRotationAngleIgnition
                showMarkerColorsFlag = showMarkerFlagIgnition
            Case WT_LAMBDA_CORRECTION
                zoomAxis = zoomAxisLambdaCorrection
                zoomFrame = zoomFrameLambdaCorrection
                xRotationAngle = xRotationAngleLambdaCorrection
                yRotationAngle = yRotationAngleLambdaCorrection
                zRotationAngle = zRotationAngleLambdaCorrection
                showMarkerColorsFlag = showMarkerFlagLambdaCorrection
            Case WT_TARGET_LAMBDA_TABLE
                zoomAxis = zoomAxisLambdaDesired
                zoomFrame = zoomFrameLambdaDesired
                xRotationAngle = xRotationAngleLambdaDesired
                yRotationAngle = yRotationAngleLambdaDesired
                zRotationAngle = zRotationAngleLambdaDesired
                showMarkerColorsFlag = showMarkerFlagLambdaDesired
            Case WT_GRAPH
                zoomAxis = zoomAxisGraph
                zoomFrame = zoomFrameGraph
                xRotationAngle = xRotationAngleGraph
                yRotationAngle = yRotationAngleGraph
                zRotationAngle = zRotationAngleGraph
                showMarkerColorsFlag = False
            Case Else
                Debug.Print("Fix this 1")
        End Select

        menuShowMarkers.Checked = showMarkerColorsFlag

        xMax = 500
        yMax = 500

        Me.DoubleBuffered = True

        DrawSurface()

    End Sub

    Private Sub DrawCurrentSurface(ByVal e As System.Drawing.Graphics)
        ' Draws the mesh, the markers, the axes with their labels and the current lookup position
        ' from the translated and rotated Points and Axes.
        '
        Dim i, j As Integer
        Dim scaleBrush = New System.Drawing.Pen(System.Drawing.Color.Red, 3)
        Dim xBrush = New System.Drawing.Pen(System.Drawing.Color.Green, 2)
        Dim yBrush = New System.Drawing.Pen(System.Drawing.Color.Cyan, 2)
        Dim plotPaint = New System.Drawing.Pen(System.Drawing.Color.Blue, 3)
        Dim plotMeshPaint As Pen
        Dim myPoints(1) As Point
        Dim radius As Single
        Dim br As Brush
        Dim sizeString As SizeF
        Dim X1, Y1, X2, Y2 As Single
        Dim theta As Single
        Dim dispX, dispY As Single
        Dim tempRect As System.Drawing.Rectangle
        Dim tempPoint As Point

        Select Case dataTypeFlag
            Case WT_FUEL_TABLE, WT_IGNITION_TABLE, WT_TARGET_LAMBDA_TABLE, WT_LAMBDA_CORRECTION
                If showMarkerColorsFlag Then
                    plotMeshPaint = New Pen(Color.DarkOrange, 1)
                Else
                    plotMeshPaint = New Pen(Color.Yellow, 1)
                End If

            Case Else
                plotMeshPaint = New Pen(Color.Yellow, 1)

        End Select


        ' first and most difficult is to draw the mesh part of the surface.
        ' There are two ways this can be debugged:
        '	1. The long way. After you finish preparing your data, print out what you 
        ' think is the mesh plot itself. One way to do this is simply to give the coordinates
        ' of the x,y,z points out.

        '	2. A quick way. Rotate the radar grid and when you get the rotation fairly close 
        '	to zero in all directions, look and see if it looks fairly round.

        For i = 1 To iMax
            For j = 0 To jMax
                ' draw mesh in X direction
                X1 = Points(i - 1, j).Trans(0)
                Y1 = Points(i - 1, j).Trans(1)
                X2 = Points(i, j).Trans(0)
                Y2 = Points(i, j).Trans(1)
                e.DrawLine(plotMeshPaint, X1, Y1, X2, Y2)
            Next j
        Next i

        For i = 0 To iMax
            For j = 1 To jMax
                ' draw mesh in Y direction
                X1 = Points(i, j - 1).Trans(0)
                Y1 = Points(i, j - 1).Trans(1)
                X2 = Points(i, j).Trans(0)
                Y2 = Points(i, j).Trans(1)
                e.DrawLine(plotMeshPaint, X1, Y1, X2, Y2)
            Next j
        Next i


        ' The marker radius grows with both zooms. For example, 1.1 × 1.05 × 3 gives about 3.47
        ' px.
        radius = zoomAxis * zoomFrame * 3
        If showMarkerColorsFlag Then
            For i = 0 To iMax
                For j = 0 To jMax
                    ' draw the colour marker of each point
                    X1 = Points(i, j).Trans(0)
                    Y1 = Points(i, j).Trans(1)
                    Select Case dataTypeFlag
                        Case WT_FUEL_TABLE
                            ' While the grid window is visible, markers take the live cell
                            ' colours, so recolouring the grid shows up here. Otherwise they use
                            ' the stored backgroundColor.
                            If frmMain.frmFuelGrid.Visible Then
                                br = New SolidBrush(frmMain.frmFuelGrid.Grid(i, LOAD_INDEX_MAX - j).Style.BackColor)
                            Else
                                br = New SolidBrush(arrayData.fuel.backgroundColor(i, LOAD_INDEX_MAX - j))
                            End If
                            e.FillEllipse(br, X1 - radius, Y1 - radius, 2 * radius, 2 * radius)
                        Case WT_IGNITION_TABLE
                            If frmMain.frmIgnitionGrid.Visible Then
                                br = New SolidBrush(frmMain.frmIgnitionGrid.Grid(i, LOAD_INDEX_MAX - j).Style.BackColor)
                            Else
                                br = New SolidBrush(arrayData.ignition.backgroundColor(i, LOAD_INDEX_MAX - j))
                            End If
                            e.FillEllipse(br, X1 - radius, Y1 - radius, 2 * radius, 2 * radius)
                        Case WT_TARGET_LAMBDA_TABLE
                            If frmMain.frmDesiredLambdaGrid.Visible Then
                                br = New SolidBrush(frmMain.frmDesiredLambdaGrid.Grid(i, LOAD_INDEX_MAX - j).Style.BackColor)
                            Else
                                br = New SolidBrush(arrayData.desiredLambda.backgroundColor(i, LOAD_INDEX_MAX - j))
                            End If
                            e.FillEllipse(br, X1 - radius, Y1 - radius, 2 * radius, 2 * radius)
                        Case WT_LAMBDA_CORRECTION
                            If frmMain.frmFuelGrid.Visible Then
                                br = New SolidBrush(frmMain.frmFuelGrid.Grid(i, LOAD_INDEX_MAX - j).Style.BackColor)
                            Else
                                br = New SolidBrush(arrayData.fuel.backgroundColor(i, LOAD_INDEX_MAX - j))
                            End If
                            e.FillEllipse(br, X1 - radius, Y1 - radius, 2 * radius, 2 * radius)

                    End Select
                    If br IsNot Nothing Then br.Dispose()

                Next
            Next
        End If

        ' draw the axes and label them
        X1 = xTranslation - 10
        Y1 = yTranslation - 10
        X2 = 20
        Y2 = 20

        ' Only the X and Y axes are drawn.
        e.DrawLine(xBrush, Axes(0).Trans(0), Axes(0).Trans(1), _
                   Axes(1).Trans(0), Axes(1).Trans(1))
        e.DrawLine(yBrush, Axes(0).Trans(0), Axes(0).Trans(1), _
                   Axes(2).Trans(0), Axes(2).Trans(1))

        'Label the X-axis at Axes(4)
        dispX = Axes(4).Trans(0)
        dispY = Axes(4).Trans(1)
        ' find the rotation needed
        theta = Math.Atan2(Axes(1).Trans(1) - Axes(0).Trans(1), _
                Axes(1).Trans(0) - Axes(0).Trans(0)) * 180 / 3.14159
        e.TranslateTransform(dispX, dispY)

        e.RotateTransform(theta)
        e.DrawString(Label2.Text, Label2.Font, Brushes.Green, 0, 0)
        ' The rotation and translation are undone in reverse order, so later drawing uses the
        ' untransformed Graphics.
        e.RotateTransform(-theta)

        e.TranslateTransform(-dispX, -dispY)

        'Label the Y-axis at Axes(5)
        dispX = Axes(5).Trans(0)
        dispY = Axes(5).Trans(1)
        ' find the rotation needed
        theta = Math.Atan2(Axes(0).Trans(1) - Axes(2).Trans(1), _
                Axes(0).Trans(0) - Axes(2).Trans(0)) * 180 / 3.14159
        e.TranslateTransform(dispX, dispY)

        e.RotateTransform(theta)
        e.DrawString(Label3.Text, Label3.Font, Brushes.Cyan, 0, 0)
        e.RotateTransform(-theta)

        e.TranslateTransform(-dispX, -dispY)

        ' The hint sits centred 30 px above the bottom and the title centred 5 px from the top.
        sizeString = e.MeasureString(Label4.Text, Label4.Font)
        X1 = (Me.ClientRectangle.Width - sizeString.Width) / 2
        Y1 = Me.ClientRectangle.Height - 30
        Label4.Location = New Point(X1, Y1)

        sizeString = e.MeasureString(Label1.Text, Label1.Font)
        X1 = (Me.ClientRectangle.Width - sizeString.Width) / 2
        Y1 = 5
        Label1.Location = New Point(X1, Y1)


        ' Draws the two diagonals of the cell bounded by lookupRpm1/2 and lookupLoad1/2, making an
        ' X on the live lookup cell. The lookup indices must lie within Points.
        Select Case dataTypeFlag
            Case WT_FUEL_TABLE, WT_IGNITION_TABLE, WT_TARGET_LAMBDA_TABLE, WT_LAMBDA_CORRECTION
                'Calculates global cordinates except in this case it is retaining orginal system
                'in table.
                X1 = Points(realTimeData.lookupRpm1, LOAD_INDEX_MAX - realTimeData.lookupLoad1).Trans(0)
                Y1 = Points(realTimeData.lookupRpm1, LOAD_INDEX_MAX - realTimeData.lookupLoad1).Trans(1)
                X2 = Points(realTimeData.lookupRpm2, LOAD_INDEX_MAX - realTimeData.lookupLoad2).Trans(0)
                Y2 = Points(realTimeData.lookupRpm2, LOAD_INDEX_MAX - realTimeData.lookupLoad2).Trans(1)

                e.DrawLine(scaleBrush, X1, Y1, X2, Y2)

                X1 = Points(realTimeData.lookupRpm2, LOAD_INDEX_MAX - realTimeData.lookupLoad1).Trans(0)
                Y1 = Points(realTimeData.lookupRpm2, LOAD_INDEX_MAX - realTimeData.lookupLoad1).Trans(1)
                X2 = Points(realTimeData.lookupRpm1, LOAD_INDEX_MAX - realTimeData.lookupLoad2).Trans(0)
                Y2 = Points(realTimeData.lookupRpm1, LOAD_INDEX_MAX - realTimeData.lookupLoad2).Trans(1)
                e.DrawLine(scaleBrush, X1, Y1, X2, Y2)

        End Select

        ' GetCellCount guards against an empty selection before SelectedCells(0) is read. That
        ' first selected cell is marked with a 10 px ring, which does not change size with zoom.
        Select Case dataTypeFlag
            Case WT_FUEL_TABLE
                If frmMain.frmFuelGrid.Visible Then
                    Dim cellCount As Integer
                    Dim rowIndex, columnIndex As Integer
                    cellCount = frmMain.frmFuelGrid.Grid.GetCellCount(DataGridViewElementStates.Selected)
                    If cellCount > 0 Then
                        ' The grid row is flipped to a load index, and the column is the rpm
                        ' index.
                        rowIndex = LOAD_INDEX_MAX - frmMain.frmFuelGrid.Grid.SelectedCells(0).RowIndex
                        columnIndex = frmMain.frmFuelGrid.Grid.SelectedCells(0).ColumnIndex
                        X1 = Points(columnIndex, rowIndex).Trans(0)
                        Y1 = Points(columnIndex, rowIndex).Trans(1)

                        e.DrawEllipse(plotPaint, X1 - 5, Y1 - 5, 10, 10)
                    End If

                End If

            Case WT_IGNITION_TABLE
                If frmMain.frmIgnitionGrid.Visible Then
                    Dim cellCount As Integer
                    Dim rowIndex, columnIndex As Integer
                    cellCount = frmMain.frmIgnitionGrid.Grid.GetCellCount(DataGridViewElementStates.Selected)
                    If cellCount > 0 Then
                        rowIndex = LOAD_INDEX_MAX - frmMain.frmIgnitionGrid.Grid.SelectedCells(0).RowIndex
                        columnIndex = frmMain.frmIgnitionGrid.Grid.SelectedCells(0).ColumnIndex
                        X1 = Points(columnIndex, rowIndex).Trans(0)
                        Y1 = Points(columnIndex, rowIndex).Trans(1)

                        e.DrawEllipse(plotPaint, X1 - 5, Y1 - 5, 10, 10)
                    End If

                End If
            Case WT_TARGET_LAMBDA_TABLE
                If frmMain.frmDesiredLambdaGrid.Visible Then
                    Dim cellCount As Integer
                    Dim rowIndex, columnIndex As Integer
                    cellCount = frmMain.frmDesiredLambdaGrid.Grid.GetCellCount(DataGridViewElementStates.Selected)
                    If cellCount > 0 Then
                        rowIndex = LOAD_INDEX_MAX - frmMain.frmDesiredLambdaGrid.Grid.SelectedCells(0).RowIndex
                        columnIndex = frmMain.frmDesiredLambdaGrid.Grid.SelectedCells(0).ColumnIndex
                        X1 = Points(columnIndex, rowIndex).Trans(0)
                        Y1 = Points(columnIndex, rowIndex).Trans(1)

                        e.DrawEllipse(plotPaint, X1 - 5, Y1 - 5, 10, 10)
                    End If

                End If

            Case WT_LAMBDA_CORRECTION
                If frmLambdaArray.Visible Then
                    Dim cellCount As Integer
                    Dim rowIndex, columnIndex As Integer
                    cellCount = frmLambdaArray.Grid.GetCellCount(DataGridViewElementStates.Selected)
                    If cellCount > 0 Then
                        rowIndex = LOAD_INDEX_MAX - frmLambdaArray.Grid.SelectedCells(0).RowIndex
                        columnIndex = frmLambdaArray.Grid.SelectedCells(0).ColumnIndex
                        X1 = Points(columnIndex, rowIndex).Trans(0)
                        Y1 = Points(columnIndex, rowIndex).Trans(1)

                        e.DrawEllipse(plotPaint, X1 - 5, Y1 - 5, 10, 10)
                    End If

                End If

            Case WT_GRAPH


            Case Else
                Debug.Print("fix this")

        End Select

        scaleBrush.Dispose()
        xBrush.Dispose()
        yBrush.Dispose()
        plotPaint.Dispose()
        plotMeshPaint.Dispose()


    End Sub


    Public Sub reDrawSurface()
        'Public routine to redraw surface when input variables have changed.


        DrawSurface()
        Me.Refresh()

    End Sub

    Private Sub MenuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuClose.Click
        Me.Close()
    End Sub

    Private Sub MenuZoomIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuZoomIn.Click
        zoomAxis = zoomAxis * ZoomAxisFactor
        DrawSurface()
        Me.Refresh()

    End Sub

    Private Sub MenuZoomOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuZoomOut.Click
        zoomAxis = zoomAxis / ZoomAxisFactor
        DrawSurface()
        Me.Refresh()

    End Sub

    Private Sub MenuIncreaseSize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuIncreaseSize.Click
        zoomFrame = zoomFrame * ZoomFrameFactor
        DrawSurface()
        Me.Refresh()

    End Sub

    Private Sub MenuDecreaseSize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDecreaseSize.Click
        zoomFrame = zoomFrame / ZoomFrameFactor
        DrawSurface()
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' dataTypeFlag must be set before setupLables, which branches on it.
    ''' </summary>
    Public Sub New(ByVal typeFlag As Byte)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        dataTypeFlag = typeFlag
        Label2.Font = New Font("Arial", fontSize10, FontStyle.Regular)
        Label3.Font = New Font("Arial", fontSize10, FontStyle.Regular)
        Label4.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Label1.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        setupLables()
        frmMoveFlag = False

    End Sub

    ''' <summary>
    ''' Only the graph type gets help text, but all types lose their axis and hint texts until the
    ''' next setupLables.
    ''' </summary>
    Private Sub setupEmptyDisplay()
        If dataTypeFlag = WT_GRAPH Then
            If ignitionOnlyFlag Then
                Label1.Text = "This window plots 3D parameters" & vbCrLf _
                & "that are selected. These include:" & vbCrLf _
                & "Air Temperarure Compensation" & vbCrLf _
                & "Coolant Temperature Compensation" & vbCrLf _
                & "Traction Control"
            Else
                Label1.Text = "This window plots 3D parameters" & vbCrLf _
                & "that are selected. These include:" & vbCrLf _
                & "PWM Tables" & vbCrLf _
                & "Air Temp Compensation - Fuel" & vbCrLf _
                & "Air Temperarure Compensation - Ignition" & vbCrLf _
                & "Coolant Temperature Compensation - Fuel" & vbCrLf _
                & "Coolant Temperature Compensation - Ignition" & vbCrLf _
                & "Traction Control"
            End If
        End If
        Label2.Text = ""
        Label3.Text = ""
        Label4.Text = ""

    End Sub

    ''' <summary>
    ''' Called on every DrawSurface, so graph titles follow windowWithFocus and axis texts cleared
    ''' by setupEmptyDisplay come back. It also sets WindowNumber, which indexes
    ''' frmGlobal.saveWindow.
    ''' </summary>
    Public Sub setupLables()

        Select Case dataTypeFlag
            Case WT_FUEL_TABLE
                Label1.Font = New Font("Arial", fontSize12, FontStyle.Regular)
                Label1.Text = "Fuel Table"
                WindowNumber = wFuelArrayThree
                Label2.Text = "RPM"
                Label3.Text = "Load"
                Label4.Text = "Arrow keys to rotate view." & vbCrLf & "Right click for options."
            Case WT_IGNITION_TABLE
                Label1.Font = New Font("Arial", fontSize12, FontStyle.Regular)
                Label1.Text = "Ignition Table"
                WindowNumber = wIgnitionArrayThree
                Label2.Text = "RPM"
                Label3.Text = "Load"
                Label4.Text = "Arrow keys to rotate view." & vbCrLf & "Right click for options."
            Case WT_LAMBDA_CORRECTION
                Label1.Font = New Font("Arial", fontSize12, FontStyle.Regular)
                Label1.Text = "Long Term Factor Table"
                WindowNumber = wLambdaCorrection
                Label2.Text = "RPM"
                Label3.Text = "Load"
                Label4.Text = "Arrow keys to rotate view." & vbCrLf & "Right click for options."
            Case WT_TARGET_LAMBDA_TABLE
                Label1.Font = New Font("Arial", fontSize12, FontStyle.Regular)
                Label1.Text = "Target Lambda Table"
                WindowNumber = wDesiredLambdaArrayThree
                Label2.Text = "RPM"
                Label3.Text = "Load"
                Label4.Text = "Arrow keys to rotate view." & vbCrLf & "Right click for options."
            Case WT_GRAPH
                WindowNumber = wGraph
                Select Case windowWithFocus
                    Case wPWM1 To wPWM8
                        Dim graphIndex As Integer = windowWithFocus - wPWM1
                        Label1.Font = New Font("Arial", fontSize12, FontStyle.Regular)
                        Label1.Text = "PWM Table #" & graphIndex + 1
                        Label2.Text = pwmTypeArray(engineData.pwm(graphIndex).yType)
                        Label3.Text = pwmTypeArray(engineData.pwm(graphIndex).xType)
                        Label4.Text = "Arrow keys to rotate view." & vbCrLf & "Right click for options."
                    Case wWNewCompFuel
                        Label1.Font = New Font("Arial", fontSize12, FontStyle.Regular)
                        Label1.Text = "Air Temp Comp Fuel"
                        Label3.Text = "Load"
                        Label2.Text = "Temp"
                        Label4.Text = "Arrow keys to rotate view." & vbCrLf & "Right click for options."
                    Case wWNewCompCoolantFuel
                        Label1.Font = New Font("Arial", fontSize12, FontStyle.Regular)
                        Label1.Text = "Coolant Temp Comp Fuel"
                        Label3.Text = "Load"
                        Label2.Text = "Temp"
                        Label4.Text = "Arrow keys to rotate view." & vbCrLf & "Right click for options."
                    Case wWNewCompIgnition
                        Label1.Font = New Font("Arial", fontSize12, FontStyle.Regular)
                        Label1.Text = "Air Temp Comp Ign"
                        Label3.Text = "Load"
                        Label2.Text = "Temp"
                        Label4.Text = "Arrow keys to rotate view." & vbCrLf & "Right click for options."
                    Case wWNewCompCoolantIgnition
                        Label1.Font = New Font("Arial", fontSize12, FontStyle.Regular)
                        Label1.Text = "Coolant Temp Comp Ign"
                        Label3.Text = "Load"
                        Label2.Text = "Temp"
                        Label4.Text = "Arrow keys to rotate view." & vbCrLf & "Right click for options."
                    Case wTCDesiredT
                        Label1.Font = New Font("Arial", fontSize12, FontStyle.Regular)
                        If engineData.tcType = TC_TYPE_SLIP Then
                            Label1.Text = "Traction Control - Desired Slip"
                        Else
                            Label1.Text = "Traction Control - Desired Rate"
                        End If
                        Label3.Text = tcDesiredTypeArray(engineData.tcDesiredArray.xType)
                        Label2.Text = tcDesiredTypeArray(engineData.tcDesiredArray.yType)
                        Label4.Text = "Arrow keys to rotate view." & vbCrLf & "Right click for options."
                End Select

            Case Else
                MsgBox("unknown frm3dPlot type")

        End Select


    End Sub

    Private Sub DumpMatrix(ByVal t(,) As Double)
        'Just a utility to dump transformation matrices to the output window.
        Dim j, k As Int16
        Dim outputString As String

        For j = 0 To 3
            outputString = " "
            For k = 0 To 3
                outputString = outputString & t(j, k).ToString("F2") & " "
            Next k
            Debug.Print(outputString)
        Next j

        Debug.Print(" ")

    End Sub

    Private Sub DumpPoint(ByVal x As Point3D)
        'Just a utility to dump a 3D point to the output window.

        Dim outputString As String

        outputString = " x " & x.Coord(0).ToString("F2") & " " & x.Trans(0).ToString("F2")
        Debug.Print(outputString)
        outputString = " y " & x.Coord(1).ToString("F2") & " " & x.Trans(1).ToString("F2")
        Debug.Print(outputString)
        outputString = " z " & x.Coord(2).ToString("F2") & " " & x.Trans(2).ToString("F2")
        Debug.Print(outputString)
        outputString = " s " & x.Coord(3).ToString("F2") & " " & x.Trans(3).ToString("F2")
        Debug.Print(outputString)


    End Sub

    Private Sub DumpText(ByVal tmpStr As String)
        'Just a utility to dump a text string to the output window.
        Debug.Print(tmpStr)
    End Sub

    Private Sub frm3dPlot_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown

        frmMoveFlag = True
        ' For this borderless form, PointToScreen adds the form location back, so pointClicked
        ' ends up as the grab offset inside the form. For example, a press at client (50, 20)
        ' stores (50, 20).
        Me.pointClicked = Me.PointToScreen(New Point(e.X - Me.Left, e.Y - Me.Top))
    End Sub

    Private Sub frm3dPlot_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Dim newP As Point
        If (frmMoveFlag) Then
            ' Keeps the grabbed spot under the cursor. For example, with the form at (300, 200), a
            ' grab offset of (50, 20) and the mouse moved to client (60, 25), the new location is
            ' (310, 205).
            newP = Me.PointToScreen(New Point(e.X - pointClicked.X, e.Y - pointClicked.Y))
            If ((Me.Location.X <> newP.X) Or (Me.Location.Y <> newP.Y)) Then
                Me.Location = newP

            End If
        End If
    End Sub

    Private Sub frm3dPlot_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        frmMoveFlag = False
        SaveFormPosition()
    End Sub

    Private Sub frm3dPlot_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        DrawCurrentSurface(e.Graphics)
    End Sub

    ''' <summary>
    ''' Top and Left are restored only in the Normal state and before the saved WindowState is
    ''' applied, so the window's normal bounds use the saved place.
    ''' </summary>
    Public Sub SetupWindow()
        Visible = True
        frmGlobal.saveWindow(WindowNumber).open = True
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(WindowNumber).top
            Me.Left = frmGlobal.saveWindow(WindowNumber).left
        End If
        Me.WindowState = frmGlobal.saveWindow(WindowNumber).windowState

        setupEmptyDisplay()

    End Sub
    ''' <summary>
    ''' Minimized or maximized bounds are not stored, which keeps the saved normal placement.
    ''' </summary>
    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then

            frmGlobal.saveWindow(WindowNumber).top = Me.Top
            frmGlobal.saveWindow(WindowNumber).left = Me.Left
            frmGlobal.saveWindow(WindowNumber).width = Me.Width
            frmGlobal.saveWindow(WindowNumber).height = Me.Height
        End If


    End Sub

    Private Sub frm3dPlot_ResizeEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()

    End Sub


    ''' <summary>
    ''' Only a user close clears the open flag. Closing for other reasons leaves the window marked
    ''' as open.
    ''' </summary>
    Private Sub frm3dPlot_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(WindowNumber).open = False
        End If

        frmGlobal.saveWindow(WindowNumber).windowState = Me.WindowState
        ' When overrideDisposeFlag is set, the close is cancelled and the form is hidden, so the
        ' same instance can be shown again.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Visible = False

        End If

    End Sub

    ''' <summary>
    ''' Refresh alone is enough here because markers are drawn from the current Trans values. The
    ''' mesh colour also switches with the flag.
    ''' </summary>
    Private Sub menuShoweMarkers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuShowMarkers.Click
        showMarkerColorsFlag = Not showMarkerColorsFlag
        menuShowMarkers.Checked = showMarkerColorsFlag
        Me.Refresh()
    End Sub


End Class
