''' <summary>
''' Shows the layout of the .inp file as btnLS_Click, AppCoords and btnkml_Click read it.
''' </summary>
Public Class frmHelp

    ''' <summary>
    ''' Runs once as the form loads and fills txtHelp with fixed text. Nothing here reads or checks
    ''' an .inp file, so when the columns the reader expects change, these strings have to be edited
    ''' by hand to match. Every column number in the text counts from 1.
    ''' </summary>
    Private Sub frmHelp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Join puts each array element on its own line with vbCrLf between them. The empty strings
        ' become blank lines that split the heading, the general rules, the observation keywords
        ' and the option lines. Fields are fixed-width: an angle of 277 degrees 7 minutes 30.1
        ' seconds is written as 277 in columns 27-29, 7 right-aligned in 31-32 and 30.100 in
        ' 34-40, with 26, 30 and 33 left blank. The DIRECTION, ANGLE and AZIMUTH rows only say
        ' "angle" and rely on that shared rule.
        txtHelp.Text = Join(New String() {
            "FIXIT4 input (.inp) file format",
            "",
            "Each line starts with a keyword in columns 1-10. Only its first three letters count, in",
            "either case. The rest of the line must not start before column 11. Columns are fixed.",
            "COMMENT lines are ignored, and so is every line after END. Angles are degrees in 27-29,",
            "minutes in 31-32 and seconds in 34-40 (columns 26, 30 and 33 blank). Where a line has a",
            "standard deviation in 41-50 it replaces the DSD default; 51-80 hold a remark where no",
            "heights stand there.",
            "",
            "TITLE       title text from column 11",
            "DSD         default standard deviations (ERROR is the same), seven 10-column fields:",
            "            11-20 distance mm, 21-30 ppm, 31-40 direction seconds, 41-50 centring mm,",
            "            51-60 height difference mm, 61-70 ZA seconds, 71-80 ZA centring mm",
            "COORDINATE  11-15 point number, 17-19 fixed E N H letters, 20 X = not plotted,",
            "            21-35 name, 37-50 E, 52-65 N, 67-80 H (m), 81-100 remark",
            "DIRECTION   11-15 from, 16-20 to, 21-25 arc (1-25, blank = 1), angle, sd seconds",
            "ANGLE       11-15 back point, 16-20 point occupied, 21-25 forward point, angle",
            "AZIMUTH     11-15 from, 16-20 to, angle, sd seconds",
            "PBG         plan bearing: 11-15 from, 16-20 to, 21-25 plan number (0-100), angle",
            "H DISTANCE  11-15 from, 16-20 to, 26-40 horizontal distance m, sd mm (HOR is the same)",
            "S DISTANCE  11-15 from, 16-20 to, 26-40 slope distance m, sd mm,",
            "            51-60 instrument height, 61-70 target height m",
            "ZA          zenith angle (ZEN is the same): 11-15 from, 16-20 to, angle, sd seconds,",
            "            51-60 instrument height, 61-70 target height m",
            "HEIGHT DIF  HEI: 11-15 from, 16-20 to, 26-40 height difference m (25 blank), sd mm",
            "EPP         11-15 point, 26-40 observed E m, sd mm",
            "NPP         11-15 point, 26-40 observed N m, sd mm",
            "HPP         11-15 point, 26-40 observed H m, sd mm",
            "JOIN        11-15 from, 16-20 to: line between adjusted points with its precision",
            "MISCLOSE    loop points in 5-column fields from column 11 (up to 30 points)",
            "",
            "Option lines (the keyword alone unless a value is shown):",
            "SIM         simulation: observations computed from the input coordinates",
            "L1R         L1 norm solution instead of least squares",
            "COV         print the covariance matrix of the coordinates",
            "CAD         print adjusted coordinates in XYZ format for CAD",
            "DIF         print adjusted minus input coordinates",
            "EDM         solve an additive constant and a scale factor for distances",
            "EIG         eigenvalues of the normals",
            "NOISE       11-20 value added to the diagonal of the normals",
            "GSF         11-20 grid scale factor for H DISTANCE values",
            "SUB         sub-millimetre output",
            "APP         compute approximate coordinates from directions and distances",
            "RED, PLA    accepted and ignored",
            "END         end of data"}, vbCrLf)
    End Sub

End Class
