''' <summary>
''' Survey geometry helpers that work in grads (400 to a full circle). Azimuth measures direction
''' clockwise from the +Y axis toward +X, and CheckPoint turns a reading into X = HD·sin(H), Y =
''' HD·cos(H) using the same convention, so the two invert each other. A reading taken in the second
''' instrument position is brought to the first by adding 200 to the horizontal reading (wrapped
''' below 400) and replacing the vertical angle V with 400 − V. Angle, the transpose helpers and
''' both combine routines repeat that step. CombineMeasurements averages the readings directly,
''' while CombineMeasurementsFull averages CheckPoint coordinates and converts the mean point back
''' into readings.
''' </summary>
Public Class Func

    ''' <summary>
    ''' Atan(dX/dy) gives the angle from the Y axis. Its absolute value in grads is then placed in
    ''' the quadrant set by the signs. For dX=1, dy=−1, atan(−1) is −50 grads, the absolute value is
    ''' 50, and 200 − 50 gives 150. For dX=−1, dy=−1 the result is 250, and for dX=−1, dy=1 it is
    ''' 350. When both are positive the value is kept as it is.
    ''' </summary>
    Public Shared Function Azimuth(ByRef P1 As Cords, ByRef P2 As Cords) As Double
        Dim dX As Double = P2.X - P1.X
        Dim dy As Double = P2.Y - P1.Y
        Dim K As Double '(rad)
        Dim o As Double '(granads)
        If dy <> 0 And dX <> 0 Then

            K = System.Math.Atan(dX / dy)
            o = System.Math.Abs(K * 200 / System.Math.PI)
            If dX > 0 And dy < 0 Then
                o = 200 - o
            End If
            If dX < 0 And dy < 0 Then
                o = 200 + o
            End If
            If dX < 0 And dy > 0 Then
                o = 400 - o
            End If
            Azimuth = o

        End If

        ' Points lying on an axis get fixed values: north 0, south 200, east 100, west 300.
        ' Coincident points raise an exception.
        If dy > 0 And dX = 0 Then Azimuth = 0
        If dy < 0 And dX = 0 Then Azimuth = 200
        If dX > 0 And dy = 0 Then Azimuth = 100
        If dX < 0 And dy = 0 Then Azimuth = 300
        If dX = 0 And dy = 0 Then Throw (New Exception("Points are equal"))
    End Function
    ''' <summary>
    ''' Same quadrant logic as the Cords overload, applied to SCords X and Y.
    ''' </summary>
    Public Shared Function Azimuth(ByRef P1 As SCords, ByRef P2 As SCords) As Double
        Dim dX As Double = P2.X - P1.X
        Dim dy As Double = P2.Y - P1.Y
        Dim K As Double '(rad)
        Dim o As Double '(granads)
        If dy <> 0 And dX <> 0 Then

            K = System.Math.Atan(dX / dy)
            o = System.Math.Abs(K * 200 / System.Math.PI)
            If dX > 0 And dy < 0 Then
                o = 200 - o
            End If
            If dX < 0 And dy < 0 Then
                o = 200 + o
            End If
            If dX < 0 And dy > 0 Then
                o = 400 - o
            End If
            Azimuth = o

        End If

        If dy > 0 And dX = 0 Then Azimuth = 0
        If dy < 0 And dX = 0 Then Azimuth = 200
        If dX > 0 And dy = 0 Then Azimuth = 100
        If dX < 0 And dy = 0 Then Azimuth = 300
        If dX = 0 And dy = 0 Then Throw (New Exception("Points are equal"))
    End Function
    ''' <summary>
    ''' Same quadrant logic, applied to the Pnt coordinates of two measurements.
    ''' </summary>
    Public Shared Function Azimuth(ByRef M1 As Measurement, ByRef M2 As Measurement) As Double
        Dim dX As Double = M2.Pnt.X - M1.Pnt.X
        Dim dy As Double = M2.Pnt.Y - M1.Pnt.Y
        Dim K As Double '(rad)
        Dim o As Double '(granads)
        If dy <> 0 And dX <> 0 Then

            K = System.Math.Atan(dX / dy)
            o = System.Math.Abs(K * 200 / System.Math.PI)
            If dX > 0 And dy < 0 Then
                o = 200 - o
            End If
            If dX < 0 And dy < 0 Then
                o = 200 + o
            End If
            If dX < 0 And dy > 0 Then
                o = 400 - o
            End If
            Azimuth = o

        End If

        If dy > 0 And dX = 0 Then Azimuth = 0
        If dy < 0 And dX = 0 Then Azimuth = 200
        If dX > 0 And dy = 0 Then Azimuth = 100
        If dX < 0 And dy = 0 Then Azimuth = 300
        If dX = 0 And dy = 0 Then Throw (New Exception("Points are equal"))
    End Function
    ''' <summary>
    ''' Same quadrant logic on raw coordinates, e.g. (0,0) to (1,1) gives 50.
    ''' </summary>
    Public Shared Function Azimuth(ByVal xa As Double, ByVal ya As Double, ByVal xb As Double, ByVal yb As Double) As Double
        Dim dX As Double = xb - xa
        Dim dy As Double = yb - ya
        Dim K As Double '(rad)
        Dim o As Double '(granads)
        If dy <> 0 And dX <> 0 Then

            K = System.Math.Atan(dX / dy)
            o = System.Math.Abs(K * 200 / System.Math.PI)
            If dX > 0 And dy < 0 Then
                o = 200 - o
            End If
            If dX < 0 And dy < 0 Then
                o = 200 + o
            End If
            If dX < 0 And dy > 0 Then
                o = 400 - o
            End If
            Azimuth = o

        End If

        If dy > 0 And dX = 0 Then Azimuth = 0
        If dy < 0 And dX = 0 Then Azimuth = 200
        If dX > 0 And dy = 0 Then Azimuth = 100
        If dX < 0 And dy = 0 Then Azimuth = 300
        If dX = 0 And dy = 0 Then Throw (New Exception("Points are equal"))
    End Function

    ''' <summary>
    ''' Plane distance only; Z is ignored, unlike Distance3D.
    ''' </summary>
    Public Shared Function Distance(ByVal xa As Double, ByVal ya As Double, ByVal xb As Double, ByVal yb As Double) As Double
        Return System.Math.Sqrt((xb - xa) ^ 2 + (yb - ya) ^ 2)
    End Function
    Public Shared Function Distance(ByRef P1 As Cords, ByVal P2 As Cords) As Double
        Return System.Math.Sqrt((P2.X - P1.X) ^ 2 + (P2.Y - P1.Y) ^ 2)
    End Function
    Public Shared Function Distance(ByRef P1 As SCords, ByVal P2 As SCords) As Double
        Return System.Math.Sqrt((P2.X - P1.X) ^ 2 + (P2.Y - P1.Y) ^ 2)
    End Function
    Public Shared Function Distance(ByRef M1 As Measurement, ByRef M2 As Measurement) As Double
        Return System.Math.Sqrt((M2.Pnt.X - M1.Pnt.X) ^ 2 + (M2.Pnt.Y - M1.Pnt.Y) ^ 2)
    End Function
    ''' <summary>
    ''' Returns the clockwise horizontal angle from First to Second in [0, 400), after both readings
    ''' are brought to the first position.
    ''' </summary>
    Public Shared Function Angle(ByRef First As Measurement, ByRef Second As Measurement) As Double
        Dim Res As Double
        Dim A As Double
        Dim B As Double

        If First.InstrumentPosition = EnumInstrumentPosition.Second Then
            A = First.HorizontalReading + 200
            While A >= 400
                A -= 400
            End While
        Else
            A = First.HorizontalReading
        End If

        If Second.InstrumentPosition = EnumInstrumentPosition.Second Then
            B = Second.HorizontalReading + 200
            While B >= 400
                B -= 400
            End While
        Else
            B = Second.HorizontalReading
        End If

        ' The difference is wrapped into [0, 400), e.g. A=390 and B=10 give −380, and adding 400
        ' gives 20.
        Res = B - A
        While Res >= 400
            Res -= 400
        End While
        While Res < 0
            Res += 400
        End While
        Return Res
    End Function
    ''' <summary>
    ''' A first-position input is returned as the same object. Otherwise the face change is applied
    ''' to the result of M.Clone rather than to M.
    ''' </summary>
    Public Shared Function GetNewMeasurementTransposedToFirst(ByRef M As Measurement) As Measurement
        If M.InstrumentPosition = EnumInstrumentPosition.First Then
            Return M
        Else
            Dim R As Measurement
            R = M.Clone
            R.VerticalAngle = 400 - R.VerticalAngle
            R.HorizontalReading = 200 + R.HorizontalReading
            While R.HorizontalReading >= 400
                R.HorizontalReading -= 400
            End While
            Return R
        End If
    End Function
    ''' <summary>
    ''' Uses the same formulas as the first-position version, because the face change is its own
    ''' inverse: adding 200 twice returns the reading mod 400, and 400 − (400 − V) = V.
    ''' </summary>
    Public Shared Function GetNewMeasurementTransposedToSecond(ByRef M As Measurement) As Measurement
        If M.InstrumentPosition = EnumInstrumentPosition.Second Then
            Return M
        Else
            Dim R As Measurement
            R = M.Clone
            R.VerticalAngle = 400 - R.VerticalAngle
            R.HorizontalReading = 200 + R.HorizontalReading
            While R.HorizontalReading >= 400
                R.HorizontalReading -= 400
            End While
            Return R
        End If
    End Function
    ''' <summary>
    ''' In-place counterpart of GetNewMeasurementTransposedToFirst. Because M is passed ByRef, the
    ''' caller's Measurement fields are changed, e.g. V=300 becomes 100 and H=350 becomes 150.
    ''' </summary>
    Public Shared Sub MeasurementTransposeToFirst(ByRef M As Measurement)
        If M.InstrumentPosition = EnumInstrumentPosition.First Then
            Exit Sub
        Else
            M.VerticalAngle = 400 - M.VerticalAngle
            M.HorizontalReading = 200 + M.HorizontalReading
            While M.HorizontalReading >= 400
                M.HorizontalReading -= 400
            End While
        End If
    End Sub
    Public Shared Sub MeasurementTransposeToSecond(ByRef M As Measurement)
        If M.InstrumentPosition = EnumInstrumentPosition.Second Then
            Exit Sub
        Else
            M.VerticalAngle = 400 - M.VerticalAngle
            M.HorizontalReading = 200 + M.HorizontalReading
            While M.HorizontalReading >= 400
                M.HorizontalReading -= 400
            End While
        End If
    End Sub
    ''' <summary>
    ''' Space distance, e.g. (0,0,0) to (1,2,2) gives 3.
    ''' </summary>
    Public Shared Function Distance3D(ByVal xa As Double, ByVal ya As Double, ByVal za As Double, ByVal xb As Double, ByVal yb As Double, ByVal zb As Double) As Double
        Return System.Math.Sqrt((xb - xa) ^ 2 + (yb - ya) ^ 2 + (zb - za) ^ 2)
    End Function
    Public Shared Function Distance3D(ByRef P1 As Cords, ByVal P2 As Cords) As Double
        Return System.Math.Sqrt((P2.X - P1.X) ^ 2 + (P2.Y - P1.Y) ^ 2 + (P2.Z - P1.Z) ^ 2)
    End Function
    Public Shared Function Distance3D(ByRef P1 As SCords, ByVal P2 As SCords) As Double
        Return System.Math.Sqrt((P2.X - P1.X) ^ 2 + (P2.Y - P1.Y) ^ 2 + (P2.Z - P1.Z) ^ 2)
    End Function
    Public Shared Function Distance3D(ByRef M1 As Measurement, ByRef M2 As Measurement) As Double
        Return System.Math.Sqrt((M2.Pnt.X - M1.Pnt.X) * (M2.Pnt.X - M1.Pnt.X) + (M2.Pnt.Y - M1.Pnt.Y) * (M2.Pnt.Y - M1.Pnt.Y) + (M2.Pnt.Z - M1.Pnt.Z) * (M2.Pnt.Z - M1.Pnt.Z))
    End Function
    ''' <summary>
    ''' Returns the raw radian arctangent of dX/dY with no quadrant placement, unlike Azimuth.
    ''' </summary>
    Public Shared Function Atan(ByVal P1 As SCords, ByVal P2 As SCords) As Double
        Return System.Math.Atan((P2.X - P1.X) / (P2.Y - P1.Y))
    End Function
    ''' <summary>
    ''' Averages repeated readings of one target into a single first-position Measurement. Code,
    ''' Description and Type are taken from the first element. A null or empty list gives Nothing.
    ''' </summary>
    Public Shared Function CombineMeasurements(ByVal RawM As List(Of Measurement)) As Measurement
        If RawM Is Nothing Then
            Return Nothing
        End If
        If RawM.Count = 0 Then
            Return Nothing
        End If
        Dim MeanMScode As String = RawM(0).Code
        Dim MeanSd As Double
        Dim MeanVa As Double
        Dim MeanHr As Double = 0

        Dim i As Integer
        Dim InFirstQuadrant As Boolean
        Dim InFourthQuadrant As Boolean
        Dim Sin_v() As Double
        Dim tempASin As Double


        Dim Dh() As Double
        Dim Va() As Double
        Dim sum_Va As Double
        Dim SameTargetHeight As Boolean = True

        Dim TargetHeight As Double

        Dim M_mean As Measurement

        TargetHeight = RawM(0).TargetHeight

        ' Each reading is checked for a matching code and converted to first-position values
        ' before summing. HorizontalDistance, not slope distance, is what accumulates into MeanSd.
        For i = RawM.Count - 1 To 0 Step -1
            If RawM(i).Code <> MeanMScode Then Throw (New Exception("Code must match in every measurement."))
            If RawM(i).InstrumentPosition = EnumInstrumentPosition.First Then
                MeanHr = MeanHr + RawM(i).HorizontalReading
                MeanVa = MeanVa + RawM(i).VerticalAngle
            Else
                ' Second-position horizontal reading plus 200, wrapped below 400. The vertical
                ' angle is mirrored as 400 − V two lines further on.
                tempASin = RawM(i).HorizontalReading + 200
                While tempASin >= 400
                    tempASin = tempASin - 400
                End While
                MeanHr = MeanHr + tempASin
                tempASin = 400 - RawM(i).VerticalAngle
                MeanVa = MeanVa + tempASin
            End If
            MeanSd = MeanSd + RawM(i).HorizontalDistance
            If TargetHeight <> RawM(i).TargetHeight Then SameTargetHeight = False
        Next
        ' All three sums are divided by the full count, so every reading carries equal weight.
        MeanHr = MeanHr / RawM.Count
        MeanSd = MeanSd / RawM.Count
        MeanVa = MeanVa / RawM.Count

        ' A plain mean fails when readings straddle zero: 399 and 1 average to 200 instead of 0.
        ' Face-one readings in both (0, 100] and (300, 400] switch to the sine-based mean below.
        InFirstQuadrant = False
        InFourthQuadrant = False
        For i = 0 To RawM.Count - 1
            If RawM(i).FirstPosHorizontalReading > 300 AndAlso RawM(i).FirstPosHorizontalReading <= 400 Then InFourthQuadrant = True
            If RawM(i).FirstPosHorizontalReading > 0 AndAlso RawM(i).FirstPosHorizontalReading <= 100 Then InFirstQuadrant = True
        Next
        If InFirstQuadrant Then
            If InFourthQuadrant Then
                ReDim Sin_v(RawM.Count - 1)
                MeanHr = 0
                For i = 0 To RawM.Count - 1
                    If RawM(i).InstrumentPosition = EnumInstrumentPosition.First Then
                        ' Sin followed by Asin folds each reading into [−100, 100] grads, so 399
                        ' becomes −1 and 1 stays 1. Their mean is 0, and the mean here lies in
                        ' [−100, 100].
                        Sin_v(i) = (System.Math.Sin(RawM(i).HorizontalReading * Math.PI / 200))
                        Sin_v(i) = System.Math.Asin(Sin_v(i))
                        Sin_v(i) = Sin_v(i) * 200 / System.Math.PI
                    Else
                        tempASin = RawM(i).HorizontalReading + 200
                        While tempASin >= 400
                            tempASin = tempASin - 400
                        End While
                        Sin_v(i) = (System.Math.Sin(tempASin * Math.PI / 200))
                        Sin_v(i) = System.Math.Asin(Sin_v(i))
                        Sin_v(i) = Sin_v(i) * 200 / System.Math.PI
                    End If
                    MeanHr = MeanHr + Sin_v(i)
                Next
                MeanHr = MeanHr / RawM.Count
            End If
        End If

        M_mean = New Measurement
        M_mean.Code = RawM(0).Code
        M_mean.Description = RawM(0).Description
        M_mean.HorizontalReading = MeanHr
        M_mean.Type = RawM(0).Type

        ' When every target height matches, the vertical mean is used directly.
        If SameTargetHeight Then '###############        Simple mean

            M_mean.VerticalAngle = MeanVa
            M_mean.TargetHeight = RawM(0).TargetHeight
            ' The slope distance is rebuilt from the mean horizontal distance and the mean zenith
            ' angle. For example, 10 at V=50 gives 10 / sin(45°) ≈ 14.142.
            M_mean.SlopeDistance = MeanSd / (System.Math.Sin(MeanVa * System.Math.PI / 200.0))
        Else '#############           Complexed mean
            ' With differing target heights, each reading's height difference Dh is found without
            ' its own target height. A zenith angle toward the first reading's target height is
            ' then recomputed, so all angles refer to one target before averaging.
            ReDim Dh(RawM.Count - 1)
            ReDim Va(RawM.Count - 1)
            For i = 0 To RawM.Count - 1
                If RawM(i).InstrumentPosition = EnumInstrumentPosition.First Then
                    Dh(i) = (RawM(i).HorizontalDistance / System.Math.Tan((RawM(i).VerticalAngle * System.Math.PI / 200))) - RawM(i).TargetHeight
                Else
                    Dh(i) = (RawM(i).HorizontalDistance / System.Math.Tan(((400 - RawM(i).VerticalAngle) * System.Math.PI / 200))) - RawM(i).TargetHeight
                End If
                ' Atan of the mean horizontal distance over the height gives an angle in [0, 100].
                ' A target below the instrument is mirrored, e.g. a height of +10 over 10 gives
                ' 50, while −10 over 10 gives 150.
                Va(i) = Math.Abs(System.Math.Atan(MeanSd / (Dh(i) + TargetHeight)) * 200 / System.Math.PI)
                If Dh(i) + TargetHeight < 0 Then Va(i) = 200 - Va(i)
                sum_Va = sum_Va + Va(i)
            Next
            sum_Va = sum_Va / RawM.Count
            M_mean.VerticalAngle = sum_Va
            M_mean.TargetHeight = TargetHeight
            M_mean.SlopeDistance = MeanSd / (System.Math.Sin(sum_Va * System.Math.PI / 200.0))
        End If
        Return M_mean
    End Function
    ''' <summary>
    ''' Combines readings through coordinates instead: each clone is turned into a point, the points
    ''' are averaged, and the mean point is converted back into a reading. The list members
    ''' themselves are not passed to CheckPoint.
    ''' </summary>
    Public Shared Function CombineMeasurementsFull(ByVal RawM As List(Of Measurement)) As Measurement
        If RawM Is Nothing Then
            Return Nothing
        End If
        If RawM.Count = 0 Then
            Return Nothing
        End If
        Dim MeanMScode As String = RawM(0).Code
        For i As Integer = RawM.Count - 1 To 0 Step -1
            If RawM(i).Code <> MeanMScode Then Throw (New Exception("Code must match in every measurement."))
        Next

        Dim Res As Measurement
        Dim newHd As Double

        Dim NewCords As Cords
        Dim Sx As Double
        Dim Sy As Double
        Dim Sz As Double

        Dim Copies As List(Of Measurement)
        Copies = New List(Of Measurement)
        For i = 0 To RawM.Count - 1

            Copies.Add(RawM(i).Clone)
        Next

        ' CheckPoint's result is stored in each clone's Pnt, and X, Y and Z are summed for the
        ' mean point.
        For i = 0 To Copies.Count - 1
            Copies(i).Pnt = CheckPoint(Copies(i))
            Sx += Copies(i).Pnt.X
            Sy += Copies(i).Pnt.Y
            Sz += Copies(i).Pnt.Z
        Next
        NewCords = New Cords(Sx / Copies.Count, Sy / Copies.Count, Sz / Copies.Count)


        Res = New Measurement
        Res.Code = RawM(0).Code
        Res.Description = RawM(0).Description
        Res.TargetHeight = RawM(0).TargetHeight
        Res.Type = RawM(0).Type
        ' The horizontal reading is the azimuth to the mean point, and newHd is its plane distance
        ' from (0,0).
        Res.HorizontalReading = Azimuth(New Cords, NewCords)
        newHd = Distance(0, 0, NewCords.X, NewCords.Y)
        ' CheckPoint subtracted the target height from Z, so it is added back to get the slope
        ' distance to the target.
        Res.SlopeDistance = Math.Sqrt((NewCords.Z + Res.TargetHeight) ^ 2 + newHd ^ 2)
        ' Asin yields an angle in [0, 100]. A point lying below −TargetHeight is mirrored to 200 −
        ' V, e.g. hd=10 with Z+TH=−10 gives 150.
        Res.VerticalAngle = Math.Asin(newHd / Res.SlopeDistance) * 200 / System.Math.PI
        If NewCords.Z < -Res.TargetHeight Then Res.VerticalAngle = 200 - Res.VerticalAngle
        Copies.Clear()
        Copies = Nothing
        Return Res
    End Function
    ''' <summary>
    ''' Converts a polar reading to coordinates relative to the instrument, e.g. HD=10 at H=100
    ''' gives X=10, Y=0. Z is the slope distance times cos(zenith), minus the target height.
    ''' </summary>
    Public Shared Function CheckPoint(ByVal M As Measurement) As Cords
        Dim res As New Cords
        If M.InstrumentPosition = EnumInstrumentPosition.First Then
            res.X = M.HorizontalDistance * System.Math.Sin(M.HorizontalReading * System.Math.PI / 200)
            res.Y = M.HorizontalDistance * System.Math.Cos(M.HorizontalReading * System.Math.PI / 200)
            res.Z = M.SlopeDistance * System.Math.Cos(M.VerticalAngle * System.Math.PI / 200) - M.TargetHeight
        Else
            ' Second-position readings get 200 added to the horizontal reading. Since cos(400 − V)
            ' equals cos(V), Z comes out the same in either position.
            res.X = M.HorizontalDistance * System.Math.Sin((200 + M.HorizontalReading) * System.Math.PI / 200)
            res.Y = M.HorizontalDistance * System.Math.Cos((200 + M.HorizontalReading) * System.Math.PI / 200)
            res.Z = M.SlopeDistance * System.Math.Cos((400 - M.VerticalAngle) * System.Math.PI / 200) - M.TargetHeight
        End If
        Return res
    End Function
End Class
