''' <summary>
''' Converts colours between RGB and an HSV form in which hue, saturation and value are all integers
''' on a 0–255 scale, with the hue byte standing for 0–360 degrees. The int and HSV overloads all go
''' through HSVtoRGB(HSV), and HSVtoColor wraps its result in a System.Drawing.Color. RGBtoHSV is
''' the inverse, and the class keeps no state.
''' </summary>
Public Class ColorConverter

    ''' <summary>
    ''' Nothing here clamps the fields to 0–255.
    ''' </summary>
    Public Structure RGB
        Public Red As Integer
        Public Green As Integer
        Public Blue As Integer

        Public Sub New(ByVal R As Integer, ByVal G As Integer, ByVal B As Integer)
            Me.Red = R
            Me.Green = G
            Me.Blue = B
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("({0}, {1}, {2})", Red, Green, Blue)
        End Function
    End Structure

    ''' <summary>
    ''' Hue is kept on the 0–255 scale, not in degrees.
    ''' </summary>
    Public Structure HSV
        Public Hue As Integer
        Public Saturation As Integer
        Public Value As Integer

        Public Sub New(ByVal H As Integer, ByVal S As Integer, ByVal V As Integer)
            Me.Hue = H
            Me.Saturation = S
            Me.Value = V
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("({0}, {1}, {2})", Hue, Saturation, Value)
        End Function
    End Structure

    Public Shared Function HSVtoRGB(ByVal H As Integer, ByVal S As Integer, ByVal V As Integer) As RGB
        Dim HSV As New HSV(H, S, V)
        Return HSVtoRGB(HSV)
    End Function

    ''' <summary>
    ''' Color.FromArgb throws if a channel falls outside 0–255.
    ''' </summary>
    Public Shared Function HSVtoColor(ByVal HSV As HSV) As System.Drawing.Color
        Dim RGB As RGB = HSVtoRGB(HSV)
        Return Drawing.Color.FromArgb(RGB.Red, RGB.Green, RGB.Blue)
    End Function

    Public Shared Function HSVtoColor(ByVal H As Integer, ByVal S As Integer, ByVal V As Integer) As System.Drawing.Color
        Dim HSV As New HSV(H, S, V)
        Return HSVtoColor(HSV)
    End Function

    Public Shared Function HSVtoRGB(ByVal HSV As HSV) As RGB
        ' Mod 360 folds H=255 to 0 degrees, so both ends of the byte range are red.
        Dim Hue As Decimal = ((CDec(HSV.Hue) / 255) * 360) Mod 360
        Dim Saturation As Decimal = CDec(HSV.Saturation) / 255
        Dim Value As Decimal = CDec(HSV.Value) / 255

        Dim c, m, x As Decimal
        Dim Segment As Integer
        Dim tR, tG, tB As Decimal

        ' With zero saturation the colour is gray, so all three channels take Value and hue is
        ' ignored.
        If (Saturation = 0) Then
            tR = Value
            tG = Value
            tB = Value
        Else
            ' Segment picks one of six 60-degree sectors, and c is the fraction through it. For
            ' example, H=51 gives 72 degrees, Segment 1 and c=0.2.
            Segment = Math.Floor(Hue / 60)
            c = Hue / 60 - Segment
            ' m is the lowest channel, x falls from Value to m across a sector, and y rises from m
            ' to Value.
            m = Value * (1 - Saturation)
            x = Value * (1 - Saturation * c)
            Dim y As Decimal = Value * (1 - Saturation * (1 - c))

            Select Case Segment
                ' red to yellow
                Case 0
                    tR = Value
                    tG = y
                    tB = m

                    ' yellow to green
                Case 1
                    tR = x
                    tG = Value
                    tB = m

                    ' green to cyan
                Case 2
                    tR = m
                    tG = Value
                    tB = y

                    ' cyan to blue
                Case 3
                    tR = m
                    tG = x
                    tB = Value

                    ' blue to magenta
                Case 4
                    tR = y
                    tG = m
                    tB = Value

                    ' magenta to red
                Case 5
                    tR = Value
                    tG = m
                    tB = x
            End Select
        End If

        ' For H=51, S=V=255: tR=0.8, tG=1 and tB=0, which scale and round to RGB(204,255,0).
        Return New RGB(tR * 255, tG * 255, tB * 255)
    End Function


    Public Shared Function RGBtoHSV(ByVal RGB As RGB) As HSV
        Dim R As Decimal = CDec(RGB.Red) / 255
        Dim G As Decimal = CDec(RGB.Green) / 255
        Dim B As Decimal = CDec(RGB.Blue) / 255
        Dim MinValue As Decimal = Math.Min(Math.Min(R, G), B)
        Dim MaxValue As Decimal = Math.Max(Math.Max(R, G), B)
        Dim Delta As Decimal = MaxValue - MinValue
        Dim Hue, Saturation, Value As Decimal

        Value = MaxValue

        ' Black or gray input has no defined hue, so hue and saturation become 0.
        If ((MaxValue = 0) Or (Delta = 0)) Then
            Saturation = 0
            Hue = 0
        Else
            Saturation = Delta / MaxValue

            ' When channels tie, red wins over green and green over blue. The sector offsets are
            ' -1..1 for red, 1..3 for green and 3..5 for blue.
            If (R = MaxValue) Then
                Hue = ((G - B) / Delta)
            ElseIf (G = MaxValue) Then
                Hue = (2 + ((B - R) / Delta))
            Else
                Hue = (4 + ((R - G) / Delta))
            End If
        End If

        ' Convert to degrees
        Hue *= 60
        ' Set negative values
        If (Hue < 0) Then Hue += 360

        ' RGB(204,255,0) gives hue 2−0.8=1.2, which is 72 degrees and scales to 51. That makes
        ' HSV(51,255,255), the inverse of the example above.
        Return New HSV((Hue / 360) * 255, (Saturation * 255), (Value * 255))
    End Function


End Class
