Imports Microsoft.VisualBasic
Imports System.Drawing

Public Class Colors
    Public Shared communicationErrorColor As Color = Color.LightCoral

    ''' <summary>
    ''' Scales each channel by the factor and clamps it to 0..255. Alpha is not carried over, so the
    ''' result is opaque. Example: (200, 100, 0) with 1.5 gives (255, 150, 0). On error the dialog
    ''' is shown and Color.Empty returned.
    ''' </summary>
    Public Shared Function GetColorPercentage(ByVal inColor As Color, ByVal percentageChange As Double) As Color
        Dim red As Integer
        Dim green As Integer
        Dim blue As Integer

        Try

            red = inColor.R
            blue = inColor.B
            green = inColor.G

            ' Black cannot be scaled, so the factor builds a grey instead: 0.5 gives 128 per
            ' channel and 1.2 gives 120. These values are not clamped; a factor of 2.56 or more,
            ' or below 0, makes FromArgb throw.
            If red = 0 And blue = 0 And green = 0 Then
                'Color does not allow for percentage change
                If percentageChange < 1 Then
                    red = percentageChange * 255
                    blue = percentageChange * 255
                    green = percentageChange * 255
                Else
                    red = percentageChange * 100
                    blue = percentageChange * 100
                    green = percentageChange * 100
                End If
            Else
                'Color allows for percentage change
                red = red * percentageChange
                If red > 255 Then
                    red = 255
                ElseIf red < 0 Then
                    red = 0
                End If
                blue = blue * percentageChange
                If blue > 255 Then
                    blue = 255
                ElseIf blue < 0 Then
                    blue = 0
                End If
                green = green * percentageChange
                If green > 255 Then
                    green = 255
                ElseIf green < 0 Then
                    green = 0
                End If
            End If

            Return Color.FromArgb(red, green, blue)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred getting color percentage.", ex)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Plain holders; values are not range-checked.
    ''' </summary>
    Public Class HSB
        Public Property H As Integer
        Public Property S As Integer
        Public Property B As Integer

        Public Sub New(ByVal Hue As Integer, ByVal Saturation As Integer, ByVal Brightness As Integer)
            H = Hue
            S = Saturation
            B = Brightness
        End Sub

    End Class

    Public Class RGB
        Public Property R As Integer
        Public Property G As Integer
        Public Property B As Integer

        Public Sub New(ByVal Red As Integer, ByVal Green As Integer, ByVal Blue As Integer)
            R = Red
            G = Green
            B = Blue
        End Sub

    End Class


    Public Shared Function RGBtoHSB(ByVal R As Integer, ByVal G As Integer, ByVal B As Integer) As Colors.HSB
        'Colors is expected as Byte values (0-255)

        'Result is returned as HSB class (H = 0-360, S and B = 0-100)
        'Note that 'H' is only hue if 'S' is non-zero
        'B is also called V in many implementations (for value)

        Dim MIN As Decimal
        Dim MAX As Decimal
        Dim DELTA As Decimal
        Dim HUE As Decimal
        Dim SAT As Decimal
        Dim BRI As Decimal

        'Convert R,G,B to range 0-1 inclusive
        Dim rFloat As Decimal = CDec(R) / 255
        Dim gFloat As Decimal = CDec(G) / 255
        Dim bFloat As Decimal = CDec(B) / 255

        'Calculate intermediates
        'MIN is color with smallest value, MAX is largest
        MIN = Math.Min(rFloat, Math.Min(gFloat, bFloat))
        MAX = Math.Max(rFloat, Math.Max(gFloat, bFloat))
        'DELTA is range
        DELTA = MAX - MIN

        'Calculate Brightness (easiest one)
        BRI = MAX

        ' Select Case takes the first channel equal to MAX, so red wins ties, then green. Only the
        ' red branch can see DELTA = 0 (grey). The green and blue branches run only when red is
        ' below MAX, so DELTA is positive there.
        Select Case MAX
            'Calculate Hue
            Case rFloat
                ' Example: (255, 128, 0) gives hue 60 * 0.502 = 30, saturation 100 and brightness
                ' 100. Adding 360 in the magenta case keeps the hue positive; results just below
                ' 360 can round to 360, as (255, 0, 1) does from 359.76.
                If gFloat >= bFloat Then

                    If DELTA = 0 Then
                        HUE = 0 'This is really undefined, set it to 0 to alert user
                    Else
                        'Standard Case - Between yellow and magenta
                        HUE = 60 * (gFloat - bFloat) / DELTA
                    End If

                ElseIf gFloat < bFloat Then
                    'Special Case - Between magenta and red
                    HUE = 60 * (gFloat - bFloat) / DELTA + 360
                End If
            Case gFloat
                'Between cyan and yellow
                HUE = 60 * (bFloat - rFloat) / DELTA + 120

            Case bFloat
                'Between magenta and cyan
                HUE = 60 * (rFloat - gFloat) / DELTA + 240
        End Select

        'Calculate Saturation (harder one)
        If MAX = 0 Then
            SAT = 0
        Else
            'Percentage variation from zero 'hue' (greyscale)
            SAT = 1 - (MIN / MAX)
        End If

        'Convert to percentage
        SAT *= 100
        BRI *= 100

        Return New Colors.HSB(Math.Round(HUE, MidpointRounding.AwayFromZero), _
                        Math.Round(SAT, MidpointRounding.AwayFromZero), _
                        Math.Round(BRI, MidpointRounding.AwayFromZero))

    End Function

    Public Shared Function HSBtoRGB(ByVal H As Integer, ByVal S As Integer, ByVal V As Integer) As Colors.RGB
        'Arguments are always expected as Integer between 0 and 360 for H, and 0 to 100 for S & V
        'Note that V is also used as B in conventional terminology, both sets are accepted
        'Returns an RGB class with values of 0 to 255

        Dim HH As Decimal = H
        Dim RR As Decimal
        Dim GG As Decimal
        Dim BB As Decimal

        'Convert percentages into proper range 0-1 inclusive
        Dim SSF As Decimal = CDec(S) / 100
        Dim BBF As Decimal = CDec(V) / 100

        'dim these variables for the rest of the computation
        Dim fVarF As Decimal
        Dim fVarM As Decimal
        Dim fVarN As Decimal
        Dim fVarK As Decimal

        Dim SEC As Integer

        ' All channels equal V, so the hue is ignored.
        If SSF = 0 Then
            'Zero Saturation indicates greyscale
            'Assign all color variables the brightness value
            RR = BBF
            GG = BBF
            BB = BBF

        Else

            'Calculate color range (0-1 inclusive)
            'Divide H by 60 because HSB's Hue is measured in degrees (silly, but how it's usually presented) - 360 degrees is one complete circle
            '(Standard circular functions like Sin and Cos often work in terms of RADIANS from 0 to 2xPI where 2xPI is one complete rotation of the circle)
            HH /= 60

            'Round down fractional remainder to produce segment Hue ranges between 0 and 5
            SEC = Math.Floor(HH)

            'The result above will be in the form X.YZ where X - Hue range, Y.Z are partially represented by the fractional remainder of the value
            fVarF = HH - SEC
            ' Example: H = 30, S = 100, V = 100 gives SEC 0, F = 0.5, M = 0 and K = 0.5. That
            ' makes RR = 1, GG = 0.5 and BB = 0, returned as (255, 128, 0) because 127.5 rounds
            ' away from zero.
            fVarM = BBF * (1 - SSF)
            fVarN = BBF * (1 - (SSF * fVarF))
            fVarK = BBF * (1 - (SSF * (1 - fVarF)))

            'Assign RGB values from 0-1
            Select Case SEC
                ' H = 360 gives SEC 6, the same colour as H = 0. An H of 420 or more, or below 0,
                ' matches no case and leaves RR, GG and BB at 0, giving black.
                Case 0, 6
                    RR = BBF
                    GG = fVarK
                    BB = fVarM
                Case 1
                    RR = fVarN
                    GG = BBF
                    BB = fVarM
                Case 2
                    RR = fVarM
                    GG = BBF
                    BB = fVarK
                Case 3
                    RR = fVarM
                    GG = fVarN
                    BB = BBF
                Case 4
                    RR = fVarK
                    GG = fVarM
                    BB = BBF
                Case 5
                    RR = BBF
                    GG = fVarM
                    BB = fVarN
            End Select

        End If

        'Convert values from 0-1 to 0-255
        RR = RR * 255
        GG = GG * 255
        BB = BB * 255

        Return New Colors.RGB(Math.Round(RR, MidpointRounding.AwayFromZero), Math.Round(GG, MidpointRounding.AwayFromZero), Math.Round(BB, MidpointRounding.AwayFromZero))
    End Function

End Class
