Partial Public Class frmFixit4
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Finds the parameters that minimise the sum of absolute residuals of L1_M equations in L1_N
    ''' unknowns. Arrays are indexed from 1 and must be at least L1_A(M+2, N+2), L1_b(M), L1_E(M),
    ''' L1_x(N) and L1_S(M). Arrays are references even when passed ByVal, so the caller's L1_A,
    ''' L1_b, L1_E and L1_S are all overwritten here.
    ''' </summary>
    Public Sub L1_adjust(ByVal L1_A(,) As Double, _
            ByVal L1_b() As Double, ByVal L1_x() As Double, _
            ByVal L1_M As Short, ByVal L1_N As Short, _
            ByVal L1_E() As Double, ByVal L1_S() As Integer)
        ' this converted from Barrodale_Roberts algorithm
        '------------------------------------------------------------------------------
        ' L1_ADJUST -- finds the L1 solution of an overdetermined linear system.
        '   L1_M is the number of equations, L1_N is the number of unknowns, (assume L1_M>L1_N)
        '   L1_A = (L1_M + 2) x (L1_N + 2) dimensioned matrix containing the equation coefficients in
        '      the first L1_M rows and L1_N columns.  The right hand side is stored in
        '      the 1+L1_N column.  The rest of the array is used as working space by the routine.
        '   L1_B = Array of right-hand sides of linear system.  (i.e., column 1+L1_N of L1_A)
        '   L1_X = Array containing the solution
        '   L1_E = Array of size L1_M.  Each entry L1_E(j) is 1 or -1 depending
        '      on whether the optimum solution leaves a positive or negative residual
        '      in the j-th equation.
        '   L1_S = Array of length L1_M used as working space by the algorithm
        '------------------------------------------------------------------------------
        Dim L1_T, L1_Q, L1_I, L1_J, L1_K, L1_Kount, L1_L, L1_L1, L1_Last, L1_N1, L1_N2, L1_row, L1_col As Integer
        Dim L1_C, L1_Big, L1_S1, L1_Z, L1_Min, L1_Sum, L1_PIVOT As Double
        Dim L1_Found, L1_Stage1, L1_Test As Boolean
        Dim L1_text As String
        '----------------------------------------------
        '        INITIALISATION
        '----------------------------------------------

        On Error GoTo ErrorHandler
        ' Rows M+1 (marginal costs) and M+2 (column labels) and columns N+1 (values) and N+2 (row
        ' labels) are working space. They must start at zero because they are accumulated or
        ' tested later.
        L1_N1 = L1_M + 2
        L1_N2 = L1_N + 2
        For L1_row = (L1_M + 1) To L1_N1
            For L1_col = 1 To L1_N2
                L1_A(L1_row, L1_col) = 0
            Next L1_col
        Next L1_row
        For L1_row = 1 To L1_N1
            For L1_col = L1_N + 1 To L1_N2
                L1_A(L1_row, L1_col) = 0
            Next L1_col
        Next L1_row

        ' This dumps the tableau as it stands. It is repeated at each stage and changes nothing.
        If chkDump.Checked = True Then
            txtOut.Text = txtOut.Text & " " & vbCrLf
            txtOut.Text = txtOut.Text & " Partials A matrix (units secs & mm) at start of L1 routine" & vbCrLf
            txtOut.Text = txtOut.Text & "Num OBS plus 2 = " & L1_N1 & " Num params plus 2 = " & L1_N2 & vbCrLf
            txtOut.Text = txtOut.Text & " The last two rows and and last two columns represent working space. Should be zeros here" & vbCrLf
            For L1_row = 1 To L1_N1
                L1_text = ""
                For L1_col = 1 To L1_N
                    L1_text = L1_text & FN(L1_A(L1_row, L1_col), 6, 2)
                Next L1_col
                L1_text = L1_text & " | " & FN(L1_A(L1_row, L1_N + 1), 11, 3) & FN(L1_A(L1_row, L1_N2), 11, 3)
                txtOut.Text = txtOut.Text & L1_text & vbCrLf
            Next L1_row
        End If

        ' L1_C is the zero tolerance for pivots and costs, and L1_Big seeds the minimum-ratio
        ' search.
        L1_C = 0.0000000001
        L1_Big = 1.0E+38
        For L1_J = 1 To L1_N
            ' Column labels 1..N name the parameters. Their sign records a column that was
            ' negated.
            L1_A(L1_M + 2, L1_J) = L1_J
            L1_x(L1_J) = 0
        Next L1_J
        For L1_I = 1 To L1_M
            ' Row labels N+1..N+M name the residuals, so a label with an absolute value of N or
            ' less always means a parameter.
            L1_A(L1_I, L1_N + 2) = L1_N + L1_I

            'L1_b(L1_I)(here) is identical with L1_A(L1_I, L1_N + 1)
            L1_A(L1_I, L1_N + 1) = L1_b(L1_I)

            ' Negating a row with a negative right-hand side, label included, makes every starting
            ' value nonnegative. The starting basis of residuals is then feasible, and the
            ' negative label lets the sign be restored at the end.
            If L1_b(L1_I) < 0 Then
                For L1_J = 1 To L1_N + 2
                    L1_A(L1_I, L1_J) = -L1_A(L1_I, L1_J)
                Next L1_J
            End If
            L1_E(L1_I) = 0
        Next L1_I

        If chkDump.Checked = True Then
            txtOut.Text = txtOut.Text & " " & vbCrLf
            txtOut.Text = txtOut.Text & " After Initialisation...Partials A matrix (units secs & mm) " & vbCrLf
            For L1_row = 1 To L1_N1
                L1_text = ""
                For L1_col = 1 To L1_N
                    L1_text = L1_text & FN(L1_A(L1_row, L1_col), 6, 2)
                Next L1_col
                L1_text = L1_text & " | " & FN(L1_A(L1_row, L1_N + 1), 11, 3) & FN(L1_A(L1_row, L1_N2), 11, 3)
                txtOut.Text = txtOut.Text & L1_text & vbCrLf
            Next L1_row
        End If

        'Compute the marginal costs.
        For L1_J = 1 To L1_N + 1
            L1_Sum = 0
            For L1_I = 1 To L1_M
                L1_Sum = L1_Sum + L1_A(L1_I, L1_J)
            Next L1_I
            ' Row M+1 holds each column's sum over the equation rows, which is its marginal cost.
            L1_A(L1_M + 1, L1_J) = L1_Sum
        Next L1_J

        If chkDump.Checked = True Then
            txtOut.Text = txtOut.Text & " " & vbCrLf
            txtOut.Text = txtOut.Text & " After compute the marginal costs...Partials A matrix (units secs & mm) " & vbCrLf
            For L1_row = 1 To L1_N1
                L1_text = ""
                For L1_col = 1 To L1_N
                    L1_text = L1_text & FN(L1_A(L1_row, L1_col), 6, 2)
                Next L1_col
                L1_text = L1_text & " | " & FN(L1_A(L1_row, L1_N + 1), 11, 3) & FN(L1_A(L1_row, L1_N2), 11, 3)
                txtOut.Text = txtOut.Text & L1_text & vbCrLf
            Next L1_row
        End If

        '--------------------------------------------
        '         STAGE I  comprising steps 40, 50 and 60 initially
        '--------------------------------------------
        L1_Stage1 = True
        ' L1_Kount counts pivots. L1_L is the first column still in play, and L1_L1 is the first
        ' row that is not a basic parameter.
        L1_Kount = 0
        L1_L = 1
        'phase 1 starts here
        L1_L1 = 1
        GoTo skip2

50: ' FIND MAXIMUM OF THE MARGINAL COSTS 
        '  select the pivot column
        L1_PIVOT = -1
        For L1_J = L1_L To L1_N
            ' Only columns that still carry a parameter label are candidates in Stage I.
            If Math.Abs(L1_A(L1_M + 2, L1_J)) <= L1_N Then
                L1_Z = Math.Abs(L1_A(L1_M + 1, L1_J))
                If L1_Z > L1_PIVOT Then
                    L1_PIVOT = L1_Z
                    L1_K = L1_J
                End If
            End If
        Next L1_J

        ' Negating the column makes its marginal cost positive, so the ratio test below looks for
        ' positive entries.
        If L1_A(L1_M + 1, L1_K) < 0 Then
            For L1_I = 1 To L1_M + 2
                L1_A(L1_I, L1_K) = -L1_A(L1_I, L1_K)
            Next L1_I
        End If

        'find the pivot row using the minimum ratio test and row interchanges 
100:    L1_T = 0
        ' Only rows L1..M are candidates, so parameters that are already basic never leave. L1_b
        ' is reused here as the list of ratios.
        For L1_I = L1_L1 To L1_M
            L1_Z = L1_A(L1_I, L1_K)
            If L1_Z > L1_C Then
                L1_T = L1_T + 1
                L1_b(L1_T) = L1_A(L1_I, L1_N + 1) / L1_Z
                L1_S(L1_T) = L1_I
                L1_Found = True
            End If
        Next L1_I

120:    If L1_T <= 0 Then
            L1_Found = False
        Else
            L1_Min = L1_Big
            For L1_I = 1 To L1_T
                If L1_b(L1_I) < L1_Min Then
                    L1_J = L1_I
                    L1_Min = L1_b(L1_I)
                    L1_Q = L1_S(L1_I)
                End If
            Next L1_I
            'change the value from point I to end point on L1_Array in place to head value to take out the smallest one
            'remove the value on L1_Array and reset the index number T for next smallest. 
            L1_b(L1_J) = L1_b(L1_T)
            ' The chosen ratio is removed by moving the last entry into its slot. The remaining
            ' ratios stay available if the cycling test below sends control back to 120.
            L1_S(L1_J) = L1_S(L1_T)
            L1_T = L1_T - 1
        End If

        ' SOLVED FOR GIVEN VALUES IF THERE IS NO ROW LEFT TO PIVOT
        If Not L1_Found And L1_Stage1 Then
            ' The parameter cannot enter, so its column is moved to position L and excluded from
            ' now on. Its x keeps the zero set at initialisation.
            For L1_I = 1 To L1_M + 2
                L1_Z = L1_A(L1_I, L1_L)
                L1_A(L1_I, L1_L) = L1_A(L1_I, L1_K)
                L1_A(L1_I, L1_K) = L1_Z
            Next L1_I
            'now fiddle k and L1 as these are used in <do>
            L1_L = L1_L + 1
            'exchange currently coded as elimination here...
            GoTo skip4
        ElseIf Not L1_Found Then
            ' Exit code 2 in A(M+2, N+1) separates this exit from the 0 or 1 set at the normal
            ' end.
            L1_A(L1_M + 2, L1_N + 1) = 2
            GoTo 350
        End If
        '------------------------------------------
        '           STAGE II
        ' PIVOT ON A POSITIVE ELEMENT IN COLUMN K.
        ' test for a cycling situation and take appropriate action (step 130)
        '------------------------------------------
        L1_S1 = L1_A(L1_Q, L1_K)
        ' If the cost would stay positive after passing this row, the row's residual changes sign
        ' instead of pivoting. The cost row is reduced by twice the row, the row and its label are
        ' negated, and the next smallest ratio is tried.
        If L1_A(L1_M + 1, L1_K) - 2 * L1_S1 > L1_C Then
            For L1_J = L1_L To L1_N + 1
                L1_Z = L1_A(L1_Q, L1_J)
                L1_A(L1_M + 1, L1_J) = L1_A(L1_M + 1, L1_J) - 2 * L1_Z
                L1_A(L1_Q, L1_J) = -L1_Z
            Next L1_J
            L1_A(L1_Q, L1_N + 2) = -L1_A(L1_Q, L1_N + 2)
            GoTo 120
        End If

        'do the Gauss-jordan elimination with pivot element L1_A(L1_Q, L1_K)
        ' [changed to L1_S1 here]
        'make the pivot element equal to one and reduce the other elements in column
        ' pivoting on a_qk
        For L1_J = L1_L To L1_N + 1
            ' The pivot row is scaled first because every other row is reduced using its new
            ' values.
            If L1_J <> L1_K Then
                L1_A(L1_Q, L1_J) = L1_A(L1_Q, L1_J) / L1_S1
            End If
        Next L1_J

        ' step 190 is in loop above 
        For L1_I = 1 To L1_M + 1
            ' Column K keeps its old entries until each row's multiplier L1_Z has been read, and
            ' is rewritten only afterwards. Row M+2 holds labels and is never eliminated.
            If L1_I <> L1_Q Then
                L1_Z = L1_A(L1_I, L1_K)
                For L1_J = L1_L To L1_N + 1
                    If L1_J <> L1_K Then
                        L1_A(L1_I, L1_J) = L1_A(L1_I, L1_J) - L1_Z * L1_A(L1_Q, L1_J)
                    End If
                Next L1_J
            End If
        Next L1_I
        'replace s_i_k by -S_i_k/S_j_k
        For L1_I = 1 To L1_M + 1
            If L1_I <> L1_Q Then
                L1_A(L1_I, L1_K) = -L1_A(L1_I, L1_K) / L1_S1
            End If
        Next L1_I
        'replace s_q_k by 1/s_q_k
        L1_A(L1_Q, L1_K) = 1 / L1_S1
        'exchange a_q_n+2 with a_m+2_k
        L1_Z = L1_A(L1_Q, L1_N + 2)
        ' The label swap records which variable is now basic in row Q.
        L1_A(L1_Q, L1_N + 2) = L1_A(L1_M + 2, L1_K)
        L1_A(L1_M + 2, L1_K) = L1_Z

        '       step 200
        L1_Kount = L1_Kount + 1
        If Not L1_Stage1 Then
            GoTo 270
        End If
        L1_L1 = L1_L1 + 1
        For L1_J = L1_L To L1_N + 2
            L1_Z = L1_A(L1_Q, L1_J)
            L1_A(L1_Q, L1_J) = L1_A(L1_Kount, L1_J)
            L1_A(L1_Kount, L1_J) = L1_Z
        Next L1_J

skip4:
skip2:
        ' Condition: Kount + L = N + 1 once every parameter is either basic or dropped.
        If (L1_Kount + L1_L <> L1_N + 1) Then
            GoTo 50
        End If

        If chkDump.Checked = True Then
            txtOut.Text = txtOut.Text & " " & vbCrLf
            txtOut.Text = txtOut.Text & " After Stage I...Partials A matrix (units secs & mm) " & vbCrLf
            For L1_row = 1 To L1_N1
                L1_text = ""
                For L1_col = 1 To L1_N
                    L1_text = L1_text & FN(L1_A(L1_row, L1_col), 6, 2)
                Next L1_col
                L1_text = L1_text & " | " & FN(L1_A(L1_row, L1_N + 1), 11, 3) & FN(L1_A(L1_row, L1_N2), 11, 3)
                txtOut.Text = txtOut.Text & L1_text & vbCrLf
            Next L1_row
        End If

        ' From here pivots no longer move rows, and L1_L1 stays fixed.
        L1_Stage1 = False

        '----------------------------------------------
        '        STAGE III
        '---------------------
        'find the index L1_K of the column of max. marg. cost with a positive 
        'marg. cost
270:
        L1_Test = True
        If L1_Test Then
            ' This takes the largest marginal cost among the remaining columns, all of which now
            ' carry residual labels. A cost of -2 or less counts as -cost - 2, the cost of the
            ' column with its sign turned.
            L1_PIVOT = -L1_Big
            For L1_J = L1_L To L1_N
                L1_Z = L1_A(L1_M + 1, L1_J)
                If L1_Z >= 0 Then
                    If L1_Z > L1_PIVOT Then
                        L1_PIVOT = L1_Z
                        L1_K = L1_J
                    End If
                Else
                    If L1_Z <= -2 Then
                        L1_Z = -L1_Z - 2
                        If L1_Z > L1_PIVOT Then
                            L1_PIVOT = L1_Z
                            L1_K = L1_J
                        End If
                    End If
                End If
            Next L1_J
        End If

        ' the current point is not optimal: pivot on column L1_K again
        If L1_PIVOT > L1_C Then
            If L1_A(L1_M + 1, L1_K) > 0 Then
                GoTo 100
            End If
            For L1_I = 1 To L1_M + 2
                L1_A(L1_I, L1_K) = -L1_A(L1_I, L1_K)
            Next L1_I
            L1_A(L1_M + 1, L1_K) = L1_A(L1_M + 1, L1_K) - 2
            GoTo 100
        End If

        'max marg. cost is <= 0 so MIN Located... so set back 
        L1_Last = L1_L1 - 1
        ' Negative parameter values are negated together with their label, and the sign is undone
        ' when the answer is read out below.
        For L1_I = 1 To L1_Last
            If L1_A(L1_I, L1_N + 1) < 0 Then
                For L1_J = L1_L To L1_N + 2
                    L1_A(L1_I, L1_J) = -L1_A(L1_I, L1_J)
                Next L1_J
            End If
        Next L1_I

        ' adaptation to fix problem discussed in writeup... 
        L1_A(L1_M + 2, L1_N + 1) = 0
        ' The code becomes 1 only when no column was dropped and every marginal cost is more than
        ' L1_C away from both 0 and 2 in absolute value. Otherwise it stays 0.
        If L1_L = 1 Then
            For L1_J = 1 To L1_N
                L1_Z = Math.Abs(L1_A(L1_M + 1, L1_J))
                If L1_Z <= L1_C Or 2 - L1_Z <= L1_C Then
                    GoTo 350
                End If
            Next L1_J
            L1_A(L1_M + 2, L1_N + 1) = 1
        End If

350:    'Return to the original variables and compute the L1 solution.
        For L1_I = 1 To L1_M
            ' A label of zero or less marks a negated row, so both the label and the value are
            ' flipped back.
            L1_T = CInt(L1_A(L1_I, L1_N + 2))
            L1_Z = L1_A(L1_I, L1_N + 1)
            If L1_T <= 0 Then
                L1_T = -L1_T
                L1_Z = -L1_Z
            End If
            ' Rows from L1 onward hold residuals. Label N + j puts the signed residual of equation
            ' j into L1_E(j), and nonbasic residuals keep their initial 0.
            If L1_I >= L1_L1 Then
                L1_T = L1_T - L1_N
                L1_E(L1_T) = L1_Z
            Else
                L1_x(L1_T) = L1_Z
            End If
        Next L1_I

        'find the L1 norm.
        L1_A(L1_M + 2, L1_N + 2) = L1_Kount
        ' The count of pivots goes in A(M+2, N+2), and the number of parameter columns kept goes
        ' in A(M+1, N+2).
        L1_A(L1_M + 1, L1_N + 2) = L1_N + 1 - L1_L
        L1_Sum = 0
        For L1_I = L1_L1 To L1_M
            L1_Sum = L1_Sum + L1_A(L1_I, L1_N + 1)
        Next L1_I
        ' A(M+1, N+1) receives the sum of the residual-row values.
        L1_A(L1_M + 1, L1_N + 1) = L1_Sum
        'The algorithm is completed.
        If chkDump.Checked = True Then
            txtOut.Text = txtOut.Text & " " & vbCrLf
            txtOut.Text = txtOut.Text & " After Stage II...Partials A matrix (units secs & mm) " & vbCrLf
            For L1_row = 1 To L1_N1
                L1_text = ""
                For L1_col = 1 To L1_N
                    L1_text = L1_text & FN(L1_A(L1_row, L1_col), 6, 2)
                Next L1_col
                L1_text = L1_text & " | " & FN(L1_A(L1_row, L1_N + 1), 11, 3) & FN(L1_A(L1_row, L1_N2), 11, 3)
                txtOut.Text = txtOut.Text & L1_text & vbCrLf
            Next L1_row
        End If

        Exit Sub

' Any runtime error ends here, with the arrays left partly updated.
ErrorHandler:
        MsgBox("Problem in L1 subroutine!")

    End Sub

    Private Sub btnL1Test_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnL1Test.Click
        ' Fits y = a + b x by L1_adjust to six points on y = 2 + 0.5 x, point 4 carrying a blunder
        ' of +5. The L1 fit passes through the good points and leaves the blunder's residual whole.
        Const M As Short = 6, N As Short = 2
        Dim A(M + 2, N + 2), b(M), x(N), resid(M) As Double
        Dim S(M) As Integer
        Dim i As Short
        Dim msg As String = "L1 Test: y = a + b x fitted to 6 points, point 4 has a blunder of +5" & vbCrLf
        For i = 1 To M
            A(i, 1) = 1
            A(i, 2) = i
            b(i) = 2 + 0.5 * i
            If i = 4 Then b(i) = b(i) + 5
        Next i
        L1_adjust(A, b, x, M, N, resid, S)
        msg = msg & "Solution: a = " & FN(x(1), 7, 3) & "  b = " & FN(x(2), 7, 3) & vbCrLf & "Residuals:"
        For i = 1 To M
            msg = msg & FN(resid(i), 8, 3)
        Next i
        msg = msg & vbCrLf & "Rank: " & A(M + 1, N + 2) & "  Minimum sum of |v|: " & FN(A(M + 1, N + 1), 7, 3) & "  L1 Exit Code: " & A(M + 2, N + 1) & "  Simplex iterations: " & A(M + 2, N + 2)
        MessageBox.Show(msg, "L1 Test")
    End Sub

    

    'this function written to allow repeated zooms without many changes
    Private Sub btnZoomin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZoomin.Click
        On Error GoTo ErrorHandler
        ' double the size 
        Me.txtsf.Text = 2 * CSng(txtsf.Text)
        ' The scale is doubled before zoomV is read, so the edge shift below uses the new scale.
        Me.Cursor = Cursors.WaitCursor
        ' Plot records 4..numPLines are rewritten. The first three lines are headers and stay as
        ' they are.
        Me.numPLines = Me.txtnPl.Text

        Dim inLine As String
        Dim c As Integer   ' c for counter
        Dim lineText As String
        Dim zoomV As Single = CSng(txtsf.Text)
        Dim StartE, EndE As Single
        ' Each coordinate p becomes 2p - Xmax/2, which keeps the screen centre fixed. For example,
        ' with Xmax = 800 the centre 400 stays at 400 and 100 moves to -200.
        Dim OStartE As Single = Xmax / 2
        Dim StartN, EndN As Single
        Dim OStartN As Single = Ymax / 2
        'define the left and top of the portion to redraw in the same way as the screen initially
        MinE = MinE + OStartE / (zoomV * sfpixperm)
        MaxN = MaxN - OStartN / (zoomV * sfpixperm)
        'then offset start points by the difference between the left/top and the new left/top

        For c = 4 To numPLines
            'Gather the first chanacter of each list, 1 per line of text
            'If text file contains extra info, make Pan preserve the label
            lineText = PlanLines(c)
            ' Records are fixed-width. The prefix is 3, 7, 17 or 3 characters for L, N, P and C
            ' records, followed by 10-character coordinate fields. Records starting with any other
            ' character are not changed.
            inLine = Microsoft.VisualBasic.Left(lineText, 1)

            If inLine = "L" Then '
                'to direct to the plot file L100CAR.PLT
                StartE = CSng(Mid(lineText, 4, 10)) * 2 - OStartE
                StartN = CSng(Mid(lineText, 14, 10)) * 2 - OStartN
                EndE = CSng(Mid(lineText, 24, 10)) * 2 - OStartE
                EndN = CSng(Mid(lineText, 34, 10)) * 2 - OStartN
                ' The prefix is kept and the fields are rebuilt at the same offsets. FN must
                ' return 10 characters here, or the next zoom or pan reads the wrong columns.
                PlanLines(c) = Mid(lineText, 1, 3) & FN(StartE, 10, 3) & FN(StartN, 10, 3) & FN(EndE, 10, 3) & FN(EndN, 10, 3)
            End If
            If inLine = "N" Then '
                'to direct to the plot file LooseStoneAddress.PLT
                StartE = CSng(Mid(lineText, 8, 10)) * 2 - OStartE
                StartN = CSng(Mid(lineText, 18, 10)) * 2 - OStartN
                PlanLines(c) = Mid(lineText, 1, 7) & FN(StartE, 10, 3) & FN(StartN, 10, 3)
            End If
            If inLine = "P" Then '
                'to direct to the plot file InterestPointAddress.PLT
                StartE = CSng(Mid(lineText, 18, 10)) * 2 - OStartE
                StartN = CSng(Mid(lineText, 28, 10)) * 2 - OStartN
                PlanLines(c) = Mid(lineText, 1, 17) & FN(StartE, 10, 3) & FN(StartN, 10, 3)
            End If
            If inLine = "C" Then '
                'to direct to the plot file ControlStationCoord.PLT 3row title
                StartE = CSng(Mid(lineText, 4, 10)) * 2 - OStartE
                StartN = CSng(Mid(lineText, 14, 10)) * 2 - OStartN
                PlanLines(c) = Mid(lineText, 1, 3) & FN(StartE, 10, 3) & FN(StartN, 10, 3)
            End If

        Next c

        Me.Cursor = Cursors.Default
        rePlot()
        Exit Sub
ErrorHandler:
        Me.Cursor = Cursors.Default
        MsgBox("Problem in Zoom subroutine!  Ask Selrora for help")
        Exit Sub

    End Sub

    Private Sub btnzoomout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnzoomout.Click
        On Error GoTo ErrorHandler
        ' halve the size 
        Me.txtsf.Text = CSng(txtsf.Text) / 2
        Me.Cursor = Cursors.WaitCursor
        Me.numPLines = Me.txtnPl.Text

        Dim inLine As String
        Dim c As Integer   ' c for counter
        Dim lineText As String
        Dim zoomV As Single = CSng(txtsf.Text)
        Dim StartE, EndE As Single
        ' Each coordinate p becomes p/2 + Xmax/4, which again keeps the centre fixed. With Xmax =
        ' 800, 400 stays at 400 and 0 moves to 200.
        Dim OStartE As Single = (Xmax / 2) / 2
        Dim StartN, EndN As Single
        Dim OStartN As Single = (Ymax / 2) / 2
        ' The left edge moves west by Xmax/4 pixels at the new halved scale, which is half the old
        ' visible width.
        MinE = MinE - OStartE / (zoomV * sfpixperm)
        MaxN = MaxN + OStartN / (zoomV * sfpixperm)

        For c = 4 To numPLines
            'Gather the first chanacter of each list, 1 per line of text
            'If text file contains extra info, make Pan preserve the label
            lineText = PlanLines(c)
            inLine = Microsoft.VisualBasic.Left(lineText, 1)

            If inLine = "L" Then '
                'to direct to the plot file L100CAR.PLT
                StartE = CSng(Mid(lineText, 4, 10)) / 2 + OStartE
                StartN = CSng(Mid(lineText, 14, 10)) / 2 + OStartN
                EndE = CSng(Mid(lineText, 24, 10)) / 2 + OStartE
                EndN = CSng(Mid(lineText, 34, 10)) / 2 + OStartN
                PlanLines(c) = Mid(lineText, 1, 3) & FN(StartE, 10, 3) & FN(StartN, 10, 3) & FN(EndE, 10, 3) & FN(EndN, 10, 3)
            End If
            If inLine = "N" Then '
                'to direct to the plot file LooseStoneAddress.PLT
                StartE = CSng(Mid(lineText, 8, 10)) / 2 + OStartE
                StartN = CSng(Mid(lineText, 18, 10)) / 2 + OStartN
                PlanLines(c) = Mid(lineText, 1, 7) & FN(StartE, 10, 3) & FN(StartN, 10, 3)
            End If
            If inLine = "P" Then '
                'to direct to the plot file InterestPointAddress.PLT
                StartE = CSng(Mid(lineText, 18, 10)) / 2 + OStartE
                StartN = CSng(Mid(lineText, 28, 10)) / 2 + OStartN
                PlanLines(c) = Mid(lineText, 1, 17) & FN(StartE, 10, 3) & FN(StartN, 10, 3)
            End If
            If inLine = "C" Then '
                'to direct to the plot file ControlStationCoord.PLT 3row title
                StartE = CSng(Mid(lineText, 4, 10)) / 2 + OStartE
                StartN = CSng(Mid(lineText, 14, 10)) / 2 + OStartN
                PlanLines(c) = Mid(lineText, 1, 3) & FN(StartE, 10, 3) & FN(StartN, 10, 3)
            End If

        Next c

        Me.Cursor = Cursors.Default
        rePlot()
        Exit Sub
ErrorHandler:
        Me.Cursor = Cursors.Default
        MsgBox("Problem in Zoom subroutine!  Ask Selrora for help")
        Exit Sub
    End Sub

    Private Sub btnR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnR.Click
        On Error GoTo ErrorHandler
        Me.Cursor = Cursors.WaitCursor
        Me.numPLines = Me.txtnPl.Text

        Dim inLine As String
        Dim c As Integer   ' c for counter
        Dim lineText As String
        Dim StartE, EndE As Single
        ' Panning shifts only the east coordinates, by half the screen: with Xmax = 800, 600
        ' becomes 200. Northings are written back unchanged.
        Dim OStartE As Single = Xmax / 2
        ' MinE advances by the same half screen converted to ground units at the current scale.
        MinE = MinE + OStartE / (sfpixperm * CSng(txtsf.Text))
        Dim StartN, EndN As Single

        For c = 4 To numPLines
            'Gather the first chanacter of each list, 1 per line of text
            'If text file contains extra info, make Pan preserve the label

            lineText = PlanLines(c)
            inLine = Microsoft.VisualBasic.Left(lineText, 1)

            If inLine = "L" Then '
                'to direct to the plot file L100CAR.PLT
                StartE = CSng(Mid(lineText, 4, 10)) - OStartE
                StartN = CSng(Mid(lineText, 14, 10))
                EndE = CSng(Mid(lineText, 24, 10)) - OStartE
                EndN = CSng(Mid(lineText, 34, 10))
                PlanLines(c) = Mid(lineText, 1, 3) & FN(StartE, 10, 3) & FN(StartN, 10, 3) & FN(EndE, 10, 3) & FN(EndN, 10, 3)
            End If
            If inLine = "N" Then '
                'to direct to the plot file LooseStoneAddress.PLT
                StartE = CSng(Mid(lineText, 8, 10)) - OStartE
                StartN = CSng(Mid(lineText, 18, 10))
                PlanLines(c) = Mid(lineText, 1, 7) & FN(StartE, 10, 3) & FN(StartN, 10, 3)
            End If
            If inLine = "P" Then '
                'to direct to the plot file InterestPointAddress.PLT
                StartE = CSng(Mid(lineText, 18, 10)) - OStartE
                StartN = CSng(Mid(lineText, 28, 10))
                PlanLines(c) = Mid(lineText, 1, 17) & FN(StartE, 10, 3) & FN(StartN, 10, 3)
            End If
            If inLine = "C" Then '
                'to direct to the plot file ControlStationCoord.PLT 3row title
                StartE = CSng(Mid(lineText, 4, 10)) - OStartE
                StartN = CSng(Mid(lineText, 14, 10))
                PlanLines(c) = Mid(lineText, 1, 3) & FN(StartE, 10, 3) & FN(StartN, 10, 3)
            End If

        Next c

        Me.Cursor = Cursors.Default
        rePlot()
        Exit Sub
ErrorHandler:
        Me.Cursor = Cursors.Default
        MsgBox("Problem in PanR subroutine!  Ask Selrora for help")
        Exit Sub
    End Sub
End Class
