' Checks survey observations for misclosures and disagreements between repeated measurements, and
' examines the normals matrix. AutoMisc scans height observations for point pairs that were
' measured more than once, then lists three- and four-point loops as MISC lines. RDELH, RDIS, RANG
' and RDIR each convert original point numbers to internal indices with IntN and then take the
' first matching observation of one type. AngMisc walks a closed loop, calling RDIS and RANG on
' each leg, and compares the angle sum with the closed-polygon value. EigenCalc diagonalises a
' symmetric matrix by Jacobi rotations and reports its eigenvalues and condition number; every
' routine writes into txtOut.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.math
Imports System.io
Partial Public Class frmFixit4
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Point arguments here are internal indices, and OrgPt maps them back to original numbers for
    ''' printing. TwiceDone marks pairs joined by at least one HEI observation in either direction.
    ''' SecDone marks pairs with a second one, either a repeat or a forward plus a reverse. Both
    ''' tables are symmetric.
    ''' </summary>
    Private Sub AutoMisc(ByVal MiscPts() As Short, ByVal numMiscpts As Short, ByVal NPT As Short, ByVal ObType() As String, ByVal OBS() As Double, ByVal AtPt() As Short, ByVal TargetPt() As Short, ByVal OrgPt() As Short, ByVal nObs As Short, ByVal H() As Double)

        Dim chkpt As Short
        Dim SecPt As Short
        Dim ThirdPt As Short
        Dim FourthPt As Short
        Dim ishort As Boolean
        Dim obshort As Boolean
        Dim j As Short
        Dim TwiceDone(NPT, NPT) As Boolean
        Dim SecDone(NPT, NPT) As Boolean
        txtOut.Text &= "Height difference between following points are observed multiple times, check magnitudes of differences and Forward and reverse obs have opposite sign. One should be + and other - !  " & vbCrLf
        For chkpt = 1 To NPT - 1
            For SecPt = chkpt + 1 To NPT
                ' These flags are reset for each pair, so the first observation found for a pair
                ' sets obshort, and any later one sets ishort and SecDone.
                obshort = False
                ishort = False
                For j = 1 To nObs
                    ' The repeat test comes before the first-observation test, so a single
                    ' observation sets obshort but cannot reach SecDone on the same j.
                    If ObType(j) = "HEI" And AtPt(j) = chkpt And TargetPt(j) = SecPt And obshort Then
                        ishort = True
                        SecDone(chkpt, SecPt) = True
                        SecDone(SecPt, chkpt) = True
                    End If
                    If ObType(j) = "HEI" And AtPt(j) = chkpt And TargetPt(j) = SecPt And Not obshort Then
                        obshort = True
                        TwiceDone(chkpt, SecPt) = True
                        TwiceDone(SecPt, chkpt) = True
                    End If
                Next
                ' obshort carries over from the forward scan, so one forward and one reverse
                ' observation together mark the pair in SecDone.
                For j = 1 To nObs
                    If ObType(j) = "HEI" And AtPt(j) = SecPt And TargetPt(j) = chkpt And obshort Then
                        SecDone(chkpt, SecPt) = True
                        SecDone(SecPt, chkpt) = True
                        ishort = True
                    End If
                    If ObType(j) = "HEI" And AtPt(j) = SecPt And TargetPt(j) = chkpt And Not obshort Then
                        obshort = True
                        TwiceDone(chkpt, SecPt) = True
                        TwiceDone(SecPt, chkpt) = True
                    End If
                Next
            Next
        Next
        ' For every pair measured more than once, each of its HEI observations is printed in its
        ' own direction, so signs and sizes can be compared.
        For chkpt = 1 To NPT - 1
            For SecPt = chkpt To NPT
                If SecDone(chkpt, SecPt) Then
                    For j = 1 To nObs
                        If ObType(j) = "HEI" And AtPt(j) = chkpt And TargetPt(j) = SecPt Then txtOut.Text &= " " & FN(OrgPt(chkpt), 5, 0) & " to" & FN(OrgPt(SecPt), 5, 0) & " Obs Ht diff = " & FN(OBS(j), 10, 4) & vbCrLf
                        If ObType(j) = "HEI" And AtPt(j) = SecPt And TargetPt(j) = chkpt Then txtOut.Text &= " " & FN(OrgPt(SecPt), 5, 0) & " to" & FN(OrgPt(chkpt), 5, 0) & " Obs Ht diff = " & FN(OBS(j), 10, 4) & vbCrLf
                    Next
                End If
            Next
        Next
        txtOut.Text &= "Triangle found at:  (these lines could be copied to input file)" & vbCrLf
        ' The three indices rise strictly and TwiceDone is symmetric, so each triangle of linked
        ' points prints once, closed by repeating its first point.
        For chkpt = 1 To NPT - 2
            For SecPt = chkpt + 1 To NPT - 1
                If TwiceDone(chkpt, SecPt) Then
                    For ThirdPt = SecPt + 1 To NPT
                        If TwiceDone(SecPt, ThirdPt) And TwiceDone(ThirdPt, chkpt) Then
                            txtOut.Text &= "MISC      " & FN(OrgPt(chkpt), 5, 0) & FN(OrgPt(SecPt), 5, 0) & FN(OrgPt(ThirdPt), 5, 0) & FN(OrgPt(chkpt), 5, 0) & vbCrLf
                        End If
                    Next
                End If
            Next
        Next
        txtOut.Text &= "Quad loop found at:  (these lines could be copied to input file)" & vbCrLf
        ' All orderings of four distinct points are tried, so one loop such as 1-2-3-4 prints once
        ' per starting point and per direction, eight times in all.
        For chkpt = 1 To NPT
            For SecPt = 1 To NPT
                If TwiceDone(chkpt, SecPt) Then
                    For ThirdPt = 1 To NPT
                        If TwiceDone(SecPt, ThirdPt) Then
                            For FourthPt = 1 To NPT
                                If TwiceDone(FourthPt, ThirdPt) And TwiceDone(FourthPt, chkpt) And chkpt <> SecPt And chkpt <> ThirdPt And chkpt <> FourthPt And SecPt <> ThirdPt And SecPt <> FourthPt And ThirdPt <> FourthPt Then
                                    txtOut.Text &= "MISC      " & FN(OrgPt(chkpt), 5, 0) & FN(OrgPt(SecPt), 5, 0) & FN(OrgPt(ThirdPt), 5, 0) & FN(OrgPt(FourthPt), 5, 0) & FN(OrgPt(chkpt), 5, 0) & vbCrLf
                                End If
                            Next
                        End If
                    Next
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' DELH takes the first forward HEI observation from PT1 to PT2. If there is none, it takes the
    ''' negated first reverse observation. It stays 0.0 when neither exists, and then a warning is
    ''' both printed and shown.
    ''' </summary>
    Private Sub RDELH(ByVal PT1 As Short, ByVal PT2 As Short, ByRef DELH As Double, ByVal NPT As Short, ByVal ObType() As String, ByVal OBS() As Double, ByVal AtPt() As Short, ByVal TargetPt() As Short, ByVal OrgPt() As Short, ByVal nObs As Short)

        Dim j As Short
        Dim FORW, BACK As Double
        Dim FA As Boolean
        Dim Ba As Boolean
        Dim pT1NOt2, pT2NOT1 As Short
        FA = False
        Ba = False
        DELH = 0.0
        ' PT1 and PT2 are original point numbers; IntN turns them into the internal indices held
        ' in AtPt and TargetPt.
        pT1NOt2 = IntN(OrgPt, PT1, NPT)
        pT2NOT1 = IntN(OrgPt, PT2, NPT)
        For j = 1 To nObs
            If ObType(j) = "HEI" And AtPt(j) = pT1NOt2 And TargetPt(j) = pT2NOT1 And (Not FA) Then
                DELH = OBS(j) : FORW = DELH
                FA = True
            End If
        Next
        For j = 1 To nObs
            If ObType(j) = "HEI" And AtPt(j) = pT2NOT1 And TargetPt(j) = pT1NOt2 And (Not Ba) Then
                BACK = OBS(j)
                ' The reverse value only supplies DELH when no forward observation exists;
                ' otherwise it is used only in the checks below.
                If FA = False Then DELH = -BACK
                Ba = True
            End If
        Next
        ' Forward and reverse height differences should have opposite signs; a positive product
        ' means they have the same sign.
        If FA And Ba And FORW * BACK > 0 Then
            txtOut.Text &= " " & vbNewLine
            txtOut.Text &= "Height difference between points " & PT1 & " and " & PT2 & ". Forward and reverse obs have same sign. One should be + and other - ! The obs are: " & FN(FORW, 8, 3) & " and " & FN(BACK, 8, 3) & vbNewLine
        End If
        ' With opposite signs, their sum is the disagreement. For example, 1.250 and -1.100 sum to
        ' 0.150, which exceeds 0.1 and is reported.
        If FA And Ba And FORW * BACK <= 0 And Math.Abs(FORW + BACK) > 0.1 Then
            txtOut.Text &= " " & vbNewLine
            txtOut.Text &= "Height difference between points " & PT1 & " and " & PT2 & ". Forward and reverse differ by " & FN(Math.Abs(FORW + BACK), 8, 3) & " metres ! The obs are: " & FN(FORW, 8, 3) & " and " & FN(BACK, 8, 3) & vbNewLine
        End If
        If Not FA And Not Ba Then
            txtOut.Text &= "Height difference between points " & PT1 & " and " & PT2 & " not found, used 0.0" & vbCrLf
            MessageBox.Show("Height difference between points " & PT1 & " and " & PT2 & " not found", "Warning in Misclose calcs")
        End If
    End Sub
    ''' <summary>
    ''' MiscPts(1..numMiscpts) must name a closed loop with its first point repeated at the end. The
    ''' routine returns early after a warning if the loop is not closed, or if any angle is missing.
    ''' </summary>
    Private Sub AngMisc(ByVal MiscPts() As Short, ByVal numMiscpts As Short, ByVal NPT As Short, ByVal ObType() As String, ByVal OBS() As Double, ByVal AtPt() As Short, ByVal TargetPt() As Short, ByVal OrgPt() As Short, ByVal nObs As Short, ByVal ArcN() As Short)

        Dim pt As Short
        Dim thisangle, totAngles, trueAngles, misclose As Double
        Dim metresheight As String
        Dim AngFd As Boolean
        Dim BckAng, FwdAngle As Double
        Dim ishort As Boolean
        totAngles = 0.0 : AngFd = False : ishort = False
        metresheight = "Points used:"
        For pt = 1 To numMiscpts
            metresheight &= FN(MiscPts(pt), 5, 0)
        Next
        If MiscPts(1) <> MiscPts(numMiscpts) Then
            ishort = True
            MessageBox.Show("Loop must have first and last point the same i.e. repeat first point at end" & vbCrLf & "This is not a loop " & vbCrLf & metresheight, "Warning in loop angle misclose calcs", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' Slot 0 holds the point before the closing point, which gives the first station
        ' MiscPts(1) a backsight.
        MiscPts(0) = MiscPts(numMiscpts - 1)
        For pt = 1 To numMiscpts - 1
            ' RDIS only reports forward and reverse distance disagreements; it returns nothing to
            ' this loop.
            Call RDIS(MiscPts(pt), MiscPts(pt + 1), NPT, ObType, OBS, AtPt, TargetPt, OrgPt, nObs)
            Call RANG(MiscPts(pt - 1), MiscPts(pt), MiscPts(pt + 1), thisangle, NPT, ObType, OBS, AtPt, TargetPt, OrgPt, nObs, ArcN, AngFd)
            If AngFd = False Then
                txtOut.Text &= metresheight & " Angle " & MiscPts(pt - 1) & " - " & MiscPts(pt) & " - " & MiscPts(pt + 1) & " Not found. Do the calcs manually yourself." & vbCrLf & vbCrLf
                Return
            End If
            totAngles += thisangle
            If chkDump.Checked Then txtOut.Text &= " ANGLE " & MiscPts(pt - 1) & "-" & MiscPts(pt) & "-" & MiscPts(pt + 1) & "= " & dms(thisangle, 1) & " ForwDir = " & FwdAngle & " BackDir = " & BckAng & " DEGREES" & vbCrLf
        Next
        ' numMiscpts counts the repeated point, so for m distinct points this gives (m+2)*180, the
        ' sum of exterior angles.
        trueAngles = (numMiscpts + numMiscpts + 2) * 90.0
        misclose = totAngles - trueAngles
        If chkDump.Checked Then txtOut.Text &= "ANGLE SUM = " & totAngles & " TRUE SUM = " & trueAngles & " Misc = " & misclose & vbCrLf
        ' Interior angles sum to (m-2)*180, which is 720 less. For a square the interior sum is
        ' 360 against 1080, giving -720, and adding 720 gives 0.
        If misclose < -360.0 Then misclose += 720.0
        ' A misclose under one degree is shown in seconds, with a double-quote mark; a larger one
        ' is shown in degrees.
        If Math.Abs(misclose) < 1.0 Then
            metresheight = "Loop Angular Misclose = " & FN(misclose * 3600.0, 7, 1) & Chr(34) & " " & metresheight
        Else
            metresheight = "Loop Angular Misclose = " & FN(misclose, 7, 1) & "deg " & metresheight
        End If
        txtOut.Text &= metresheight & vbCrLf
    End Sub
    ''' <summary>
    ''' Finds the first DIR observation from the centre to the backsight and records its arc number.
    ''' It then takes the first DIR to the foresight in that same arc, so both directions share one
    ''' orientation. AngFd stays False if either is missing.
    ''' </summary>
    Private Sub RANG(ByVal BSPT As Short, ByVal centPT As Short, ByVal FSPT As Short, ByRef Angle As Double, ByVal NPT As Short, ByVal ObType() As String, ByVal OBS() As Double, ByVal AtPt() As Short, ByVal TargetPt() As Short, ByVal OrgPt() As Short, ByVal nObs As Short, ByVal ArcN() As Short, ByRef AngFd As Boolean)

        Dim centNPT, BSNPT, FSNPT, j As Integer
        Dim BSFD, FSFd As Boolean
        Dim BKdir, fwdir As Double
        Dim dirarc As Short
        AngFd = False : BSFD = False : FSFd = False : Angle = 0.0
        centNPT = IntN(OrgPt, centPT, NPT)
        BSNPT = IntN(OrgPt, BSPT, NPT)
        For j = 1 To nObs
            If ObType(j) = "DIR" And AtPt(j) = centNPT And TargetPt(j) = BSNPT And Not BSFD Then
                BKdir = OBS(j) : dirarc = ArcN(j) : BSFD = True
            End If
        Next
        If Not BSFD Then
            Return
        End If
        centNPT = IntN(OrgPt, centPT, NPT)
        FSNPT = IntN(OrgPt, FSPT, NPT)
        For j = 1 To nObs
            If ObType(j) = "DIR" And AtPt(j) = centNPT And TargetPt(j) = FSNPT And Not FSFd And ArcN(j) = dirarc Then
                fwdir = OBS(j) : FSFd = True
            End If
        Next
        If Not FSFd Then
            Return
        End If
        If FSFd Then AngFd = True
        ' This normalises the clockwise angle into the range 0 up to 360. For example, back 350
        ' and forward 20 give -330, then 30.
        Angle = fwdir - BKdir
        If Angle < 0 Then Angle += 360.0
        If Angle >= 360.0 Then Angle -= 360.0
    End Sub
    ''' <summary>
    ''' Only arc 1 is searched; Dirn stays 0.0 and DirFd stays False when no matching direction
    ''' exists.
    ''' </summary>
    Private Sub RDIR(ByVal PT1 As Short, ByVal PT2 As Short, ByRef Dirn As Double, ByVal NPT As Short, ByVal ObType() As String, ByVal OBS() As Double, ByVal AtPt() As Short, ByVal TargetPt() As Short, ByVal OrgPt() As Short, ByVal nObs As Short, ByVal ArcN() As Short, ByRef DirFd As Boolean)
        Dim j As Integer
        Dim FwNPT, BaNPT As Integer
        DirFd = False : Dirn = 0.0
        FwNPT = IntN(OrgPt, PT1, NPT)
        BaNPT = IntN(OrgPt, PT2, NPT)
        For j = 1 To nObs
            If ObType(j) = "DIR" And AtPt(j) = FwNPT And TargetPt(j) = BaNPT And Not DirFd And ArcN(j) = 1 Then
                Dirn = OBS(j) : DirFd = True
            End If
        Next
    End Sub
    ''' <summary>
    ''' Compares the first forward and first reverse horizontal distance ("H D") between two
    ''' original point numbers. A difference over 0.3 m is printed; for example, 100.40 against
    ''' 100.05 is reported as 0.350.
    ''' </summary>
    Private Sub RDIS(ByVal PT1 As Short, ByVal PT2 As Short, ByVal NPT As Short, ByVal ObType() As String, ByVal OBS() As Double, ByVal AtPt() As Short, ByVal TargetPt() As Short, ByVal OrgPt() As Short, ByVal nObs As Short)

        Dim j As Short
        Dim FORW, BACK As Double
        Dim FA As Boolean
        Dim Ba As Boolean
        Dim pT1NOt2, pT2NOT1 As Short
        FA = False : Ba = False
        pT1NOt2 = IntN(OrgPt, PT1, NPT)
        pT2NOT1 = IntN(OrgPt, PT2, NPT)
        For j = 1 To nObs
            If ObType(j) = "H D" And AtPt(j) = pT1NOt2 And TargetPt(j) = pT2NOT1 And Not FA Then
                FORW = OBS(j) : FA = True
            End If
        Next
        For j = 1 To nObs
            If ObType(j) = "H D" And AtPt(j) = pT2NOT1 And TargetPt(j) = pT1NOt2 And Not Ba Then
                BACK = OBS(j) : Ba = True
            End If
        Next
        If FA And Ba And Math.Abs(FORW - BACK) > 0.3 Then
            txtOut.Text &= "***H Distance between points " & PT1 & " and " & PT2 & " Forward and reverse differ by " & FN(Math.Abs(FORW - BACK), 8, 3) & " metres" & vbCrLf
        End If
    End Sub
    ''' <summary>
    ''' Jacobi eigenvalue method on the 1-based symmetric N x N matrix A, working in place, so A is
    ''' overwritten and its diagonal ends holding the eigenvalues. The threshold T starts at the
    ''' off-diagonal norm divided by N. It is divided by N again after each settled pass, and the
    ''' loop stops once T falls to OC.
    ''' </summary>
    Private Sub EigenCalc(ByVal A(,) As Double, ByVal N As Short)
        Dim i, j, k As Short
        Dim a1, OC, T, S, C, S2, C2, CS, DI, DJ, MAXEig, MinEig, Sso, TOT, Anorm As Double
        Dim Freq As Short
        Dim Overflow As Boolean
        ' The trace is taken before any rotation, so it can be checked against the eigenvalue sum,
        ' which rotations preserve.
        TOT = 0.0
        For i = 1 To N
            TOT += A(i, i)
        Next
        ' Sso is also the tolerance below which an eigenvalue is counted as zero.
        Sso = 0.0000000000001
        Anorm = 0.0
        ' Only the lower triangle is summed, so doubling it at the square root gives the full
        ' off-diagonal Frobenius norm for a symmetric matrix.
        For i = 1 To N - 1
            For j = i + 1 To N
                Anorm += Math.Pow(A(j, i), 2)
            Next
        Next
        ' With no off-diagonal terms the diagonal already holds the eigenvalues.
        If Anorm <= 0.0 Then GoTo SO3
        Anorm = Math.Sqrt(2.0 * Anorm)
        OC = Anorm * Sso / N
        T = Anorm
SO1:    T /= N
' Any rotation at the current threshold repeats the sweep, because rotating one element can refill
' others.
SO2:    Overflow = False
        For i = 1 To N - 1
            For j = i + 1 To N
                If Math.Abs(A(i, j)) < T Then
                Else
                    Overflow = True
                    ' DJ becomes sin of twice the rotation angle, with its sign set by the
                    ' diagonal difference. S and C are sin and cos of the angle, taken by the
                    ' half-angle formula.
                    DI = 0.5 * (A(i, i) - A(j, j))
                    DJ = -A(i, j) / Math.Sqrt(A(i, j) * A(i, j) + DI * DI)
                    If (DI < 0.0) Then DJ = -DJ
                    S = DJ / Math.Sqrt(2.0 * (1.0 + Math.Sqrt(1.0 - DJ * DJ)))
                    S2 = S * S
                    C = Math.Sqrt(1.0 - S2)
                    C2 = C * C
                    CS = S * C
                    'Perform the rotation 
                    For k = 1 To N
                        ' Rows other than i and j have their i and j columns rotated here; rows i
                        ' and j are mirrored from the columns afterwards.
                        If k = i Or k = j Then
                        Else
                            a1 = (A(k, i) * C) - (A(k, j) * S)
                            DJ = (A(k, i) * S) + (A(k, j) * C)
                            A(k, i) = a1
                            A(k, j) = DJ
                        End If
                    Next k
                    a1 = 2.0 * A(i, j) * CS
                    DJ = A(i, i) * C2 + A(j, j) * S2 - a1
                    a1 = A(i, i) * S2 + A(j, j) * C2 + a1
                    A(i, j) = (A(i, i) - A(j, j)) * CS + A(i, j) * (C2 - S2)
                    A(i, i) = DJ
                    A(j, j) = a1
                    ' Copying columns into rows keeps the matrix symmetric for the next rotation.
                    For k = 1 To N
                        A(i, k) = A(k, i)
                        A(j, k) = A(k, j)
                    Next k
                End If
            Next j
        Next i
        If Overflow Then GoTo SO2
        If T > OC Then GoTo SO1
SO3:    If chkDump.Checked Then txtOut.Text &= " Eigenvalues of Normals matrix: " & vbCrLf
        If chkDump.Checked Then
            For i = 1 To N
                txtOut.Text &= A(i, i) & vbCrLf
            Next
        End If
        S = 0.0 : Freq = 0
        For i = 1 To N
            S += A(i, i)
            ' Any eigenvalue below 1e-13, negative ones included, counts as zero.
            If A(i, i) < Sso Then Freq += 1
        Next
        If chkDump.Checked Then txtOut.Text &= " Trace of Normals matrix " & TOT & vbCrLf
        If chkDump.Checked Then txtOut.Text &= " Sum of Eigenvalues " & S & " = trace N?" & vbCrLf
        txtOut.Text &= " Approx Number of Zero Eigenvalues is " & Freq & vbCrLf
        MaxEig = 0.0
        For i = 1 To N
            If A(i, i) > MaxEig Then MaxEig = A(i, i)
        Next
        MinEig = MaxEig
        For i = 1 To N
            If A(i, i) < MinEig Then MinEig = A(i, i)
        Next
        C = 0.0
        ' The condition number is the largest eigenvalue over the smallest; for example, 1e6 over
        ' 1e-2 gives a logarithm of 8.0.
        If Not (MinEig = 0.0) Then C = MaxEig / MinEig
        txtOut.Text &= " Max and Min Eigenvalues: " & MaxEig & " " & MinEig & " Log of Condition Number: " & Math.Round(Log(C) / Log(10.0), 1) & vbCrLf
        MessageBox.Show("Max Eigenvalue: " & MaxEig & vbCrLf & "Min Eigenvalue: " & MinEig & vbCrLf & "Log of Condition Number: " & Math.Round(Log(C) / Log(10.0), 1) & vbCrLf & "Approx Number of Zero Eigenvalues is " & Freq, "Eigenvalues")
        Cursor = System.Windows.Forms.Cursors.Default
    End Sub
End Class
