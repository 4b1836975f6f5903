Imports System
Imports Grasshopper.Kernel.Types

Imports Grasshopper
Imports Grasshopper.Kernel

Imports RMA.OpenNURBS


Namespace ColourComponents
    ''' <summary>
    ''' Holds shared colour helpers only. The private constructor blocks instances.
    ''' </summary>
    Public NotInheritable Class ColourUtil
        Private Sub New()
        End Sub

        '''<summary>Creates colour from {ARGB} values.</summary>
        '''<param name="A">Alpha channel value [0..255].</param>
        '''<param name="R">Red channel value [0..255].</param>
        '''<param name="G">Green channel value [0..255].</param>
        '''<param name="B">Blue channel value [0..255].</param>
        Public Shared Function ColourFromARGB(ByVal A As Integer, ByVal R As Integer, ByVal G As Integer, ByVal B As Integer) As EH_Colour
            ' Each channel is clamped to 0..255 with Min then Max, so any Integer ends up in
            ' range. For example, 300 becomes 255 and -20 becomes 0.
            A = Math.Min(A, 255)
            A = Math.Max(A, 0)

            R = Math.Min(R, 255)
            R = Math.Max(R, 0)

            G = Math.Min(G, 255)
            G = Math.Max(G, 0)

            B = Math.Min(B, 255)
            B = Math.Max(B, 0)

            ' The EH_Colour constructor takes alpha last (R, G, B, A), although this method takes
            ' alpha first.
            Return New EH_Colour(R, G, B, A)
        End Function

        '''<summary>Creates colour from {ARGB} values.</summary>
        '''<param name="A">Alpha channel value [0..1].</param>
        '''<param name="R">Red channel value [0..1].</param>
        '''<param name="G">Green channel value [0..1].</param>
        '''<param name="B">Blue channel value [0..1].</param>
        Public Shared Function ColourFromARGB(ByVal A As Double, ByVal R As Double, ByVal G As Double, ByVal B As Double) As EH_Colour
            ' Values are scaled first and clamped afterwards, so 1.2 becomes 306 and then 255.
            ' Convert.ToInt32 rounds halves to even, so 0.5 gives 127.5 and then 128. A product
            ' beyond the Integer range throws before the clamp is reached.
            Dim iA As Integer = Convert.ToInt32(A * 255)
            Dim iR As Integer = Convert.ToInt32(R * 255)
            Dim iG As Integer = Convert.ToInt32(G * 255)
            Dim iB As Integer = Convert.ToInt32(B * 255)

            iA = Math.Min(iA, 255)
            iA = Math.Max(iA, 0)

            iR = Math.Min(iR, 255)
            iR = Math.Max(iR, 0)

            iG = Math.Min(iG, 255)
            iG = Math.Max(iG, 0)

            iB = Math.Min(iB, 255)
            iB = Math.Max(iB, 0)

            Return New EH_Colour(iR, iG, iB, iA)
        End Function

        '''<summary>Creates colour from {AHSV} values.</summary>
        '''<param name="A">Alpha channel value [0..1].</param>
        '''<param name="H">Hue [0..1].</param>
        '''<param name="S">Saturation [0..1].</param>
        '''<param name="V">Value [0..1].</param>
        Public Shared Function ColourFromAHSV(ByVal A As Double, ByVal H As Double, ByVal S As Double, ByVal V As Double) As EH_Colour
            ' Inputs are clamped to 0..1 rather than wrapped, so a hue of 1.5 acts as 1, not 0.5.
            A = Math.Min(A, 1)
            A = Math.Max(A, 0)

            H = Math.Min(H, 1)
            H = Math.Max(H, 0)

            S = Math.Min(S, 1)
            S = Math.Max(S, 0)

            V = Math.Min(V, 1)
            V = Math.Max(V, 0)

            ' Hue goes to SetHSV in radians. For example, 0.25 becomes π/2.
            H = H * (2 * Math.PI)

            Dim onColour As New OnColor

            onColour.SetHSV(H, S, V)

            ' Alpha does not pass through onColour; it is scaled from A directly.
            Dim iA As Integer = Convert.ToInt32(A * 255)
            Dim iR As Integer = onColour.Red
            Dim iG As Integer = onColour.Green
            Dim iB As Integer = onColour.Blue

            iA = Math.Min(iA, 255)
            iA = Math.Max(iA, 0)

            iR = Math.Min(iR, 255)
            iR = Math.Max(iR, 0)

            iG = Math.Min(iG, 255)
            iG = Math.Max(iG, 0)

            iB = Math.Min(iB, 255)
            iB = Math.Max(iB, 0)

            Return New EH_Colour(iR, iG, iB, iA)
        End Function

    End Class
End Namespace
