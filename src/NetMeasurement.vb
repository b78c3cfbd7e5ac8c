''' <summary>
''' Holds one survey observation between named points and supplies what an adjustment needs from it:
''' a variance built from accuracy figures, and partial derivatives of the observation with respect
''' to point coordinates. Every point-name assignment upper-cases and trims the name, so Der can
''' match the names against a caller's reference code. Der reads coordinates from a dictionary keyed
''' by those names, so each endpoint, and the back point for angles, must be present there. The
''' caller writes the adjusted value back through AdjustedValue, and DeltaValue then gives observed
''' minus adjusted.
''' </summary>
<Serializable()> Public Class NetMeasurement
    Private _from As String
    Private _to As String
    Private _bs As String 'backstation point, or the orientation point
    Private _dValue As Double
    Private _Variance As Double
    Private _type As EnumNetMeasurement
    Private _nValue As Double
    Private _Flag As Boolean

    ''' <summary>
    ''' Scale factor applied to every angle and direction derivative in Der.
    ''' </summary>
    Const sync As Double = 6366.197723675814

    ''' <summary>
    ''' Scale factor applied to distance derivatives in Der, giving 100 times the unit-direction
    ''' components.
    ''' </summary>
    Const sync_cm As Double = 100

    ''' <summary>
    ''' Writable only inside the assembly; Team exposes it read-only.
    ''' </summary>
    Friend _Team As Integer

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Normalizes both point names the same way the setters do; a Nothing name throws
    ''' NullReferenceException. The back point is not taken here, so an angle observation needs
    ''' BackPoint set before Der can use it.
    ''' </summary>
    Public Sub New(ByVal mType As EnumNetMeasurement, _
                   ByVal mValue As Double, _
                   ByVal mVariance As Double, _
                   ByVal mFrom As String, _
                   ByVal mTo As String)
        _from = mFrom.ToUpper.Trim
        _to = mTo.ToUpper.Trim
        _dValue = mValue
        _Variance = mVariance
        _type = mType
    End Sub

    Public ReadOnly Property Team() As Integer
        Get
            Return _Team
        End Get
    End Property

    Public Property Variance() As Double
        Get
            Return _Variance
        End Get
        Set(ByVal value As Double)
            _Variance = value
        End Set
    End Property

    Public Property ObservationValue() As Double
        Get
            Return _dValue
        End Get
        Set(ByVal value As Double)
            _dValue = value
        End Set
    End Property

    Public Property Type() As EnumNetMeasurement
        Get
            Return _type
        End Get
        Set(ByVal value As EnumNetMeasurement)
            _type = value
        End Set
    End Property

    Public Property FromPoint() As String
        Get
            Return _from
        End Get
        Set(ByVal value As String)
            _from = value.ToUpper.Trim
        End Set
    End Property

    Public Property ToPoint() As String
        Get
            Return _to
        End Get
        Set(ByVal value As String)
            _to = value.ToUpper.Trim
        End Set
    End Property

    Public Property BackPoint() As String
        Get
            Return _bs
        End Get
        Set(ByVal value As String)
            _bs = value.ToUpper.Trim
        End Set
    End Property

    Public Property AdjustedValue() As Double
        Get
            Return _nValue
        End Get
        Set(ByVal value As Double)
            _nValue = value
        End Set
    End Property

    ''' <summary>
    ''' Until AdjustedValue is set, _nValue is 0 and this returns the raw observation.
    ''' </summary>
    Public ReadOnly Property DeltaValue() As Double
        Get
            Return Me._dValue - Me._nValue
        End Get
    End Property

    Public Property Flag() As Boolean
        Get
            Return _Flag
        End Get
        Set(ByVal value As Boolean)
            _Flag = value
        End Set
    End Property

    ''' <summary>
    ''' Only meaningful for distance observations, where ComputeVariance needs the length in
    ''' kilometres.
    ''' </summary>
    Private Function DistanceInKm() As Double
        'takes distances in meters to km
        Return _dValue / 1000
    End Function

    Public Sub ComputeVariance(ByVal valueCC_cm As Double, Optional ByVal ValuePPm As Double = 0)
        If _type = EnumNetMeasurement.Distance Then
            ' A constant part plus a part that grows with length. For example, 1500 m with
            ' valueCC_cm 0.3 and ValuePPm 2 gives 1.5 km, a ppm term of 2*1.5/10 = 0.3, and a
            ' variance of 0.09+0.09 = 0.18.
            _Variance = valueCC_cm ^ 2 + (ValuePPm * DistanceInKm() / 10) ^ 2
        ElseIf _type = EnumNetMeasurement.Angle _
                                 OrElse _type = EnumNetMeasurement.Direction Then
            ' Angle, direction and height-difference variances are stored as passed in, not
            ' squared; any other type leaves the variance unchanged.
            _Variance = valueCC_cm
        ElseIf _type = EnumNetMeasurement.Dh Then
            _Variance = valueCC_cm
        End If
    End Sub

    Public Overrides Function ToString() As String 'Kwa Kuangalia tu 
        If _type = EnumNetMeasurement.Angle Then
            Return "Type: " & _type.ToString & " From: " & _from & " To: " & _to & _
            " Orientation: " & _bs & " Value: " & _dValue & " Variance: " & _Variance & " Adjusted: " & _nValue
        ElseIf _type = EnumNetMeasurement.Dh Then
            Return "Type: " & _type.ToString & " From: " & _from & " To: " & _to & _
                  " Value: " & _dValue & " Variance: " & _Variance & " Adjusted: " & _nValue
        ElseIf _type = EnumNetMeasurement.Direction Then
            Return "Type: " & _type.ToString & " From: " & _from & " To: " & _to & _
            " Orientation: " & _bs & " Value: " & _dValue & " Variance: " & _Variance & " Adjusted: " & _nValue
        ElseIf _type = EnumNetMeasurement.Distance Then
            Return "Type: " & _type.ToString & " From: " & _from & " To: " & _to & _
                    " Value: " & _dValue & " Variance: " & _Variance & " Adjusted: " & _nValue
        Else
            ' Types other than the four listed give Nothing instead of text.
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns the partial derivative of this observation with respect to the x, y or orientation
    ''' unknown of point RefCode, computed from the current coordinates in P. A lookup of a name
    ''' absent from P throws KeyNotFoundException, and P is only read here.
    ''' </summary>
    Public Function Der(ByVal ForUse As EnumDerivatives, _
                         ByVal RefCode As String, _
                         ByRef P As Dictionary(Of String, SCords)) As Double
        'RefCode representing the point under update

        Dim m As Double = 0

        ' An observation that does not involve the point contributes zero, so callers can call Der
        ' for every point.
        If RefCode.ToUpper.Trim <> _from AndAlso _
            RefCode.ToUpper.Trim <> _to AndAlso _
            RefCode.ToUpper.Trim <> _bs Then
            Return 0
        End If

        If _type = EnumNetMeasurement.Direction Then
            If RefCode.ToUpper.Trim = _from Then
                If ForUse = EnumDerivatives.x Then

                    ' Example: from (0,0) to (3,4), with Distance giving 5, yields -4/25*sync =
                    ' -0.16*sync. The to-point x derivative below has the opposite sign.
                    Return -(P(_to).Y - P(_from).Y) / (Distance(P(_from), P(_to))) ^ 2 * sync

                ElseIf ForUse = EnumDerivatives.y Then

                    Return (P(_to).X - P(_from).X) / (Distance(P(_from), P(_to))) ^ 2 * sync

                ElseIf ForUse = EnumDerivatives.theta Then

                    ' The orientation unknown belongs to the station, so only the from point gets
                    ' -1 and the to point gets 0.
                    Return -1

                End If
            ElseIf RefCode.ToUpper.Trim = _to Then
                If ForUse = EnumDerivatives.x Then

                    Return (P(_to).Y - P(_from).Y) / (Distance(P(_from), P(_to))) ^ 2 * sync

                ElseIf ForUse = EnumDerivatives.y Then

                    Return -(P(_to).X - P(_from).X) / (Distance(P(_from), P(_to))) ^ 2 * sync

                ElseIf ForUse = EnumDerivatives.theta Then

                    Return 0

                End If
            End If
        End If
        If _type = EnumNetMeasurement.Distance Then
            If RefCode.ToUpper.Trim = _from Then
                If ForUse = EnumDerivatives.x Then

                    ' Unit-direction components scaled by sync_cm: from (0,0) to (3,4) gives
                    ' -3/5*100 = -60 for the from x and +60 for the to x.
                    Return -(P(_to).X - P(_from).X) / (Distance(P(_from), P(_to))) * sync_cm

                ElseIf ForUse = EnumDerivatives.y Then

                    Return -(P(_to).Y - P(_from).Y) / (Distance(P(_from), P(_to))) * sync_cm

                ElseIf ForUse = EnumDerivatives.theta Then

                    Return 0

                End If
            ElseIf RefCode.ToUpper.Trim = _to Then
                If ForUse = EnumDerivatives.x Then

                    Return (P(_to).X - P(_from).X) / (Distance(P(_from), P(_to))) * sync_cm

                ElseIf ForUse = EnumDerivatives.y Then

                    Return (P(_to).Y - P(_from).Y) / (Distance(P(_from), P(_to))) * sync_cm

                ElseIf ForUse = EnumDerivatives.theta Then

                    Return 0

                End If
            End If
        End If
        If _type = EnumNetMeasurement.Angle Then
            If RefCode.ToUpper.Trim = _from Then
                If ForUse = EnumDerivatives.x Then

                    ' The from-point terms equal minus the sum of the back-point and to-point
                    ' terms below, so the three x derivatives cancel, and so do the three y
                    ' derivatives.
                    Return (((P(_bs).Y - P(_from).Y) / (Distance(P(_from), P(_bs))) ^ 2) _
                            - ((P(_to).Y - P(_from).Y) / (Distance(P(_from), P(_to))) ^ 2)) _
                            * sync

                ElseIf ForUse = EnumDerivatives.y Then

                    Return (((P(_to).X - P(_from).X) / (Distance(P(_from), P(_to))) ^ 2) _
                     - ((P(_bs).X - P(_from).X) / (Distance(P(_from), P(_bs))) ^ 2)) _
                      * sync

                ElseIf ForUse = EnumDerivatives.theta Then

                    Return 0

                End If
            ElseIf RefCode.ToUpper.Trim = _bs Then
                If ForUse = EnumDerivatives.x Then

                    ' Depends only on the from-to-back leg, matching the from-point term with the
                    ' opposite sign.
                    Return -(P(_bs).Y - P(_from).Y) / (Distance(P(_from), P(_bs))) ^ 2 * sync

                ElseIf ForUse = EnumDerivatives.y Then

                    Return (P(_bs).X - P(_from).X) / (Distance(P(_from), P(_bs))) ^ 2 * sync

                ElseIf ForUse = EnumDerivatives.theta Then

                    Return 0

                End If
            ElseIf RefCode.ToUpper.Trim = _to Then
                If ForUse = EnumDerivatives.x Then

                    ' Same form as the to-point derivatives of a direction, because the to leg
                    ' enters the angle positively.
                    Return (P(_to).Y - P(_from).Y) / (Distance(P(_from), P(_to))) ^ 2 * sync

                ElseIf ForUse = EnumDerivatives.y Then

                    Return -(P(_to).X - P(_from).X) / (Distance(P(_from), P(_to))) ^ 2 * sync

                ElseIf ForUse = EnumDerivatives.theta Then

                    Return 0

                End If
            End If
        End If
        ' Reached for an unhandled derivative kind, for any other observation type, and for a
        ' direction whose RefCode matched only the back point.
        Return 0
    End Function

End Class
