' Builds a fixed 20-by-27 table of Single coefficients, removes repeated fixed-temperature surface
' records, and keeps a short most-recent-first list of file names. It also evaluates material
' viscosity, computes element volumes and maps real coordinates onto figure coordinates, all as
' members of the shared FlowTh3DCom module. The routines mostly work on module-level state rather
' than on arguments: KsurfTrest, TempFixS and NBtempS for the fixed-temperature records, UFileA
' with the DirOpen folder for the file list, Kvisc and Avisc for viscosity, VolE and Nelem for
' volumes, and the axis and scale values for plotting. UFileAddA needs the new name placed in
' UFileA(0) before it is called, and it then writes the list to disk through UseFileAOut.
' UseFileAIn reads that same temporary file back into UFileA(1) onward.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.IO

Partial Module FlowTh3DCom

'add βR8.1

    'KsurfTrest(NBtempS, 2) の最初の添え数字で節点番号が決まる：温度固定面を指示

    Public Sub TrSet(ByRef tr(,) As Single)
        ' Writes constant coefficients into tr by index and never reads it. The array must accept
        ' row indexes up to 20 and column indexes up to 27; otherwise an IndexOutOfRangeException
        ' is raised part way through. Entries the code does not name keep whatever the caller had
        ' in them, so the caller must supply a cleared array when those entries have to be zero.
        ' Calling it again rewrites the same entries with the same values.
        Dim i As Integer, j As Integer

        ' The outer index chooses a row group. i = 1 fills rows 1, 3, 5, 7, 13, 15, 17 and 19, and
        ' i = 2 fills rows 2, 4, 6, 8, 9, 10, 11, 12, 14, 16, 18 and 20, so the two passes
        ' together cover rows 1 to 20.
        For i = 1 To 2
            ' The inner index only selects which block of assignments runs, and each block runs at
            ' most once per call. Each label is the column that block writes in the first row of
            ' its group; for example, Case 3 under i = 1 sets tr(1, 3), and Case 12 under i = 2
            ' sets tr(2, 12).
            For j = 1 To 27
                Select Case i
                    'First half
                    Case 1
                        ' Row 1 receives one value in each of its 27 columns. They add up to
                        ' 3(-0.1255884) + 3(-0.3124648) + 2.374992 + 6(0.3148157) + 3(-0.4882397)
                        ' + 3(-0.1614496) + 3(0.2289803) - 0.2962959 + 3(-0.16902) + 0.1157502 ≈
                        ' 0.99999, a total worth rechecking after editing any constant in this
                        ' group.
                        Select Case j
                            ' Row 1 columns 6, 8, 9, 10, 11, 12 and 15 are written by Case 2, Case
                            ' 4, Case 1, Case 4, Case 5, Case 2 and Case 5 respectively, so these
                            ' labels only stop those j values from doing anything. j values with
                            ' no label at all, such as 17 to 24, 26 and 27, likewise fall through
                            ' without a write.
                            Case 6, 8, 9, 10, 11, 12, 15 'ゼロのとき（処理しない）
                            ' Each case writes one shared value into a fixed pattern of positions.
                            ' Case 1 puts -0.1255884 into three columns of each of the eight rows,
                            ' 24 entries in all.
                            Case 1
                                tr(1, 1) = -0.1255884
                                tr(1, 9) = -0.1255884
                                tr(1, 21) = -0.1255884
                                tr(3, 3) = -0.1255884
                                tr(3, 19) = -0.1255884
                                tr(3, 27) = -0.1255884
                                tr(5, 9) = -0.1255884
                                tr(5, 21) = -0.1255884
                                tr(5, 25) = -0.1255884
                                tr(7, 3) = -0.1255884
                                tr(7, 7) = -0.1255884
                                tr(7, 27) = -0.1255884
                                tr(13, 3) = -0.1255884
                                tr(13, 7) = -0.1255884
                                tr(13, 19) = -0.1255884
                                tr(15, 1) = -0.1255884
                                tr(15, 21) = -0.1255884
                                tr(15, 25) = -0.1255884
                                tr(17, 7) = -0.1255884
                                tr(17, 19) = -0.1255884
                                tr(17, 27) = -0.1255884
                                tr(19, 1) = -0.1255884
                                tr(19, 9) = -0.1255884
                                tr(19, 25) = -0.1255884
                            Case 2
                                tr(1, 2) = -0.3124648
                                tr(1, 6) = -0.3124648
                                tr(1, 12) = -0.3124648
                                tr(3, 12) = -0.3124648
                                tr(3, 20) = -0.3124648
                                tr(3, 24) = -0.3124648
                                tr(5, 18) = -0.3124648
                                tr(5, 24) = -0.3124648
                                tr(5, 26) = -0.3124648
                                tr(7, 6) = -0.3124648
                                tr(7, 8) = -0.3124648
                                tr(7, 18) = -0.3124648
                                tr(13, 2) = -0.3124648
                                tr(13, 4) = -0.3124648
                                tr(13, 10) = -0.3124648
                                tr(15, 10) = -0.3124648
                                tr(15, 20) = -0.3124648
                                tr(15, 22) = -0.3124648
                                tr(17, 16) = -0.3124648
                                tr(17, 22) = -0.3124648
                                tr(17, 26) = -0.3124648
                                tr(19, 4) = -0.3124648
                                tr(19, 8) = -0.3124648
                                tr(19, 16) = -0.3124648
                            ' Gives each of the eight rows exactly one entry of 2.374992, the
                            ' largest coefficient in this group, in a different column for each
                            ' row.
                            Case 3
                                tr(1, 3) = 2.374992
                                tr(3, 21) = 2.374992
                                tr(5, 27) = 2.374992
                                tr(7, 9) = 2.374992
                                tr(13, 1) = 2.374992
                                tr(15, 19) = 2.374992
                                tr(17, 25) = 2.374992
                                tr(19, 7) = 2.374992
                            ' Puts 0.3148157 into six columns of every row of the group, 48
                            ' entries, more than any other case in this group.
                            Case 4
                                tr(1, 4) = 0.3148157
                                tr(1, 8) = 0.3148157
                                tr(1, 10) = 0.3148157
                                tr(1, 18) = 0.3148157
                                tr(1, 20) = 0.3148157
                                tr(1, 24) = 0.3148157
                                tr(3, 2) = 0.3148157
                                tr(3, 6) = 0.3148157
                                tr(3, 10) = 0.3148157
                                tr(3, 18) = 0.3148157
                                tr(3, 22) = 0.3148157
                                tr(3, 26) = 0.3148157
                                tr(5, 6) = 0.3148157
                                tr(5, 8) = 0.3148157
                                tr(5, 12) = 0.3148157
                                tr(5, 16) = 0.3148157
                                tr(5, 20) = 0.3148157
                                tr(5, 22) = 0.3148157
                                tr(7, 2) = 0.3148157
                                tr(7, 4) = 0.3148157
                                tr(7, 12) = 0.3148157
                                tr(7, 16) = 0.3148157
                                tr(7, 24) = 0.3148157
                                tr(7, 26) = 0.3148157
                                tr(13, 6) = 0.3148157
                                tr(13, 8) = 0.3148157
                                tr(13, 12) = 0.3148157
                                tr(13, 16) = 0.3148157
                                tr(13, 20) = 0.3148157
                                tr(13, 22) = 0.3148157
                                tr(15, 2) = 0.3148157
                                tr(15, 4) = 0.3148157
                                tr(15, 12) = 0.3148157
                                tr(15, 16) = 0.3148157
                                tr(15, 24) = 0.3148157
                                tr(15, 26) = 0.3148157
                                tr(17, 4) = 0.3148157
                                tr(17, 8) = 0.3148157
                                tr(17, 10) = 0.3148157
                                tr(17, 18) = 0.3148157
                                tr(17, 20) = 0.3148157
                                tr(17, 24) = 0.3148157
                                tr(19, 2) = 0.3148157
                                tr(19, 6) = 0.3148157
                                tr(19, 10) = 0.3148157
                                tr(19, 18) = 0.3148157
                                tr(19, 22) = 0.3148157
                                tr(19, 26) = 0.3148157
                            Case 5
                                tr(1, 5) = -0.4882397
                                tr(1, 11) = -0.4882397
                                tr(1, 15) = -0.4882397
                                tr(3, 11) = -0.4882397
                                tr(3, 15) = -0.4882397
                                tr(3, 23) = -0.4882397
                                tr(5, 15) = -0.4882397
                                tr(5, 17) = -0.4882397
                                tr(5, 23) = -0.4882397
                                tr(7, 5) = -0.4882397
                                tr(7, 15) = -0.4882397
                                tr(7, 17) = -0.4882397
                                tr(13, 5) = -0.4882397
                                tr(13, 11) = -0.4882397
                                tr(13, 13) = -0.4882397
                                tr(15, 11) = -0.4882397
                                tr(15, 13) = -0.4882397
                                tr(15, 23) = -0.4882397
                                tr(17, 13) = -0.4882397
                                tr(17, 17) = -0.4882397
                                tr(17, 23) = -0.4882397
                                tr(19, 5) = -0.4882397
                                tr(19, 13) = -0.4882397
                                tr(19, 17) = -0.4882397
                            Case 7
                                tr(1, 7) = -0.1614496
                                tr(1, 19) = -0.1614496
                                tr(1, 27) = -0.1614496
                                tr(3, 1) = -0.1614496
                                tr(3, 9) = -0.1614496
                                tr(3, 25) = -0.1614496
                                tr(5, 3) = -0.1614496
                                tr(5, 7) = -0.1614496
                                tr(5, 19) = -0.1614496
                                tr(7, 1) = -0.1614496
                                tr(7, 21) = -0.1614496
                                tr(7, 25) = -0.1614496
                                tr(13, 9) = -0.1614496
                                tr(13, 21) = -0.1614496
                                tr(13, 25) = -0.1614496
                                tr(15, 3) = -0.1614496
                                tr(15, 7) = -0.1614496
                                tr(15, 27) = -0.1614496
                                tr(17, 1) = -0.1614496
                                tr(17, 9) = -0.1614496
                                tr(17, 21) = -0.1614496
                                tr(19, 3) = -0.1614496
                                tr(19, 19) = -0.1614496
                                tr(19, 27) = -0.1614496
                            Case 13
                                tr(1, 13) = 0.2289803
                                tr(1, 17) = 0.2289803
                                tr(1, 23) = 0.2289803
                                tr(3, 5) = 0.2289803
                                tr(3, 13) = 0.2289803
                                tr(3, 17) = 0.2289803
                                tr(5, 5) = 0.2289803
                                tr(5, 11) = 0.2289803
                                tr(5, 13) = 0.2289803
                                tr(7, 11) = 0.2289803
                                tr(7, 13) = 0.2289803
                                tr(7, 23) = 0.2289803
                                tr(13, 15) = 0.2289803
                                tr(13, 17) = 0.2289803
                                tr(13, 23) = 0.2289803
                                tr(15, 5) = 0.2289803
                                tr(15, 15) = 0.2289803
                                tr(15, 17) = 0.2289803
                                tr(17, 5) = 0.2289803
                                tr(17, 11) = 0.2289803
                                tr(17, 15) = 0.2289803
                                tr(19, 11) = 0.2289803
                                tr(19, 15) = 0.2289803
                                tr(19, 23) = 0.2289803
                            ' Every row of the group gets -0.2962959 in column 14; this is the
                            ' only case here that keeps to a single column.
                            Case 14
                                tr(1, 14) = -0.2962959
                                tr(3, 14) = -0.2962959
                                tr(5, 14) = -0.2962959
                                tr(7, 14) = -0.2962959
                                tr(13, 14) = -0.2962959
                                tr(15, 14) = -0.2962959
                                tr(17, 14) = -0.2962959
                                tr(19, 14) = -0.2962959
                            Case 16
                                tr(1, 16) = -0.16902
                                tr(1, 22) = -0.16902
                                tr(1, 26) = -0.16902
                                tr(3, 4) = -0.16902
                                tr(3, 8) = -0.16902
                                tr(3, 16) = -0.16902
                                tr(5, 2) = -0.16902
                                tr(5, 4) = -0.16902
                                tr(5, 10) = -0.16902
                                tr(7, 10) = -0.16902
                                tr(7, 20) = -0.16902
                                tr(7, 22) = -0.16902
                                tr(13, 18) = -0.16902
                                tr(13, 24) = -0.16902
                                tr(13, 26) = -0.16902
                                tr(15, 6) = -0.16902
                                tr(15, 8) = -0.16902
                                tr(15, 18) = -0.16902
                                tr(17, 2) = -0.16902
                                tr(17, 6) = -0.16902
                                tr(17, 12) = -0.16902
                                tr(19, 12) = -0.16902
                                tr(19, 20) = -0.16902
                                tr(19, 24) = -0.16902
                            ' Like Case 3, this writes one entry per row: 0.1157502 in columns 25,
                            ' 7, 1, 19, 27, 9, 3 and 21 of rows 1, 3, 5, 7, 13, 15, 17 and 19 in
                            ' turn.
                            Case 25
                                tr(1, 25) = 0.1157502
                                tr(3, 7) = 0.1157502
                                tr(5, 1) = 0.1157502
                                tr(7, 19) = 0.1157502
                                tr(13, 27) = 0.1157502
                                tr(15, 9) = 0.1157502
                                tr(17, 3) = 0.1157502
                                tr(19, 21) = 0.1157502
                        End Select
                    ' Second group, twelve rows. Row 2 again receives one value in each of its 27
                    ' columns, summing to 4(0.1111112) + 4(-0.2707217) + 2(0.3262776) +
                    ' 4(0.1596107) + 2(-0.2222226) + 2(-0.1040551) + 2(-0.194445) + 2(0.05555563)
                    ' + 1.284386 + 2(0.05555541) - 0.111111 - 0.006608076 ≈ 0.9999996, close to
                    ' the row 1 total.
                    Case 2
                        ' This group has no do-nothing labels; j values 6, 8, 9, 15 and 17 to 27
                        ' simply match no case. Row 2's columns with those numbers are filled by
                        ' Case 2, Case 4, Case 1, Case 11, Case 13 and others.
                        Select Case j
                            ' Writes 0.1111112 into four columns of each of the twelve rows, 48
                            ' entries. Columns within a row are not always written in ascending
                            ' order, which has no effect because each entry is assigned
                            ' independently.
                            Case 1
                                tr(2, 1) = 0.1111112
                                tr(2, 9) = 0.1111112
                                tr(2, 19) = 0.1111112
                                tr(2, 27) = 0.1111112
                                tr(4, 3) = 0.1111112
                                tr(4, 9) = 0.1111112
                                tr(4, 19) = 0.1111112
                                tr(4, 25) = 0.1111112
                                tr(6, 3) = 0.1111112
                                tr(6, 21) = 0.1111112
                                tr(6, 7) = 0.1111112
                                tr(6, 25) = 0.1111112
                                tr(8, 1) = 0.1111112
                                tr(8, 7) = 0.1111112
                                tr(8, 21) = 0.1111112
                                tr(8, 27) = 0.1111112
                                tr(9, 7) = 0.1111112
                                tr(9, 9) = 0.1111112
                                tr(9, 19) = 0.1111112
                                tr(9, 21) = 0.1111112
                                tr(10, 1) = 0.1111112
                                tr(10, 3) = 0.1111112
                                tr(10, 25) = 0.1111112
                                tr(10, 27) = 0.1111112
                                tr(11, 7) = 0.1111112
                                tr(11, 9) = 0.1111112
                                tr(11, 19) = 0.1111112
                                tr(11, 21) = 0.1111112
                                tr(12, 1) = 0.1111112
                                tr(12, 3) = 0.1111112
                                tr(12, 25) = 0.1111112
                                tr(12, 27) = 0.1111112
                                tr(14, 3) = 0.1111112
                                tr(14, 21) = 0.1111112
                                tr(14, 7) = 0.1111112
                                tr(14, 25) = 0.1111112
                                tr(16, 1) = 0.1111112
                                tr(16, 7) = 0.1111112
                                tr(16, 21) = 0.1111112
                                tr(16, 27) = 0.1111112
                                tr(18, 1) = 0.1111112
                                tr(18, 19) = 0.1111112
                                tr(18, 9) = 0.1111112
                                tr(18, 27) = 0.1111112
                                tr(20, 3) = 0.1111112
                                tr(20, 9) = 0.1111112
                                tr(20, 19) = 0.1111112
                                tr(20, 25) = 0.1111112
                            Case 2
                                tr(2, 2) = -0.2707217
                                tr(2, 20) = -0.2707217
                                tr(2, 6) = -0.2707217
                                tr(2, 24) = -0.2707217
                                tr(4, 12) = -0.2707217
                                tr(4, 18) = -0.2707217
                                tr(4, 20) = -0.2707217
                                tr(4, 26) = -0.2707217
                                tr(6, 6) = -0.2707217
                                tr(6, 24) = -0.2707217
                                tr(6, 8) = -0.2707217
                                tr(6, 26) = -0.2707217
                                tr(8, 2) = -0.2707217
                                tr(8, 8) = -0.2707217
                                tr(8, 12) = -0.2707217
                                tr(8, 18) = -0.2707217
                                tr(9, 4) = -0.2707217
                                tr(9, 6) = -0.2707217
                                tr(9, 10) = -0.2707217
                                tr(9, 12) = -0.2707217
                                tr(10, 10) = -0.2707217
                                tr(10, 12) = -0.2707217
                                tr(10, 22) = -0.2707217
                                tr(10, 24) = -0.2707217
                                tr(11, 16) = -0.2707217
                                tr(11, 18) = -0.2707217
                                tr(11, 22) = -0.2707217
                                tr(11, 24) = -0.2707217
                                tr(12, 4) = -0.2707217
                                tr(12, 6) = -0.2707217
                                tr(12, 16) = -0.2707217
                                tr(12, 18) = -0.2707217
                                tr(14, 2) = -0.2707217
                                tr(14, 20) = -0.2707217
                                tr(14, 4) = -0.2707217
                                tr(14, 22) = -0.2707217
                                tr(16, 10) = -0.2707217
                                tr(16, 16) = -0.2707217
                                tr(16, 20) = -0.2707217
                                tr(16, 26) = -0.2707217
                                tr(18, 4) = -0.2707217
                                tr(18, 22) = -0.2707217
                                tr(18, 8) = -0.2707217
                                tr(18, 26) = -0.2707217
                                tr(20, 2) = -0.2707217
                                tr(20, 8) = -0.2707217
                                tr(20, 10) = -0.2707217
                                tr(20, 16) = -0.2707217

                            ' Case 3, Case 5, Case 7, Case 10, Case 11 and Case 13 each give two
                            ' columns per row of this group, 24 entries apiece.
                            Case 3
                                tr(2, 3) = 0.3262776
                                tr(2, 21) = 0.3262776
                                tr(4, 21) = 0.3262776
                                tr(4, 27) = 0.3262776
                                tr(6, 9) = 0.3262776
                                tr(6, 27) = 0.3262776
                                tr(8, 3) = 0.3262776
                                tr(8, 9) = 0.3262776
                                tr(9, 1) = 0.3262776
                                tr(9, 3) = 0.3262776
                                tr(10, 19) = 0.3262776
                                tr(10, 21) = 0.3262776
                                tr(11, 25) = 0.3262776
                                tr(11, 27) = 0.3262776
                                tr(12, 7) = 0.3262776
                                tr(12, 9) = 0.3262776
                                tr(14, 1) = 0.3262776
                                tr(14, 19) = 0.3262776
                                tr(16, 19) = 0.3262776
                                tr(16, 25) = 0.3262776
                                tr(18, 7) = 0.3262776
                                tr(18, 25) = 0.3262776
                                tr(20, 1) = 0.3262776
                                tr(20, 7) = 0.3262776
                            Case 4
                                ' Four columns per row, 48 entries, the same count as Case 1 and
                                ' Case 2 of this group.
                                tr(2, 4) = 0.1596107
                                tr(2, 22) = 0.1596107
                                tr(2, 8) = 0.1596107
                                tr(2, 26) = 0.1596107
                                tr(4, 2) = 0.1596107
                                tr(4, 8) = 0.1596107
                                tr(4, 10) = 0.1596107
                                tr(4, 16) = 0.1596107
                                tr(6, 2) = 0.1596107
                                tr(6, 20) = 0.1596107
                                tr(6, 4) = 0.1596107
                                tr(6, 22) = 0.1596107
                                tr(8, 10) = 0.1596107
                                tr(8, 16) = 0.1596107
                                tr(8, 20) = 0.1596107
                                tr(8, 26) = 0.1596107
                                tr(9, 16) = 0.1596107
                                tr(9, 18) = 0.1596107
                                tr(9, 22) = 0.1596107
                                tr(9, 24) = 0.1596107
                                tr(10, 4) = 0.1596107
                                tr(10, 6) = 0.1596107
                                tr(10, 16) = 0.1596107
                                tr(10, 18) = 0.1596107
                                tr(11, 4) = 0.1596107
                                tr(11, 6) = 0.1596107
                                tr(11, 10) = 0.1596107
                                tr(11, 12) = 0.1596107
                                tr(12, 10) = 0.1596107
                                tr(12, 12) = 0.1596107
                                tr(12, 22) = 0.1596107
                                tr(12, 24) = 0.1596107
                                tr(14, 6) = 0.1596107
                                tr(14, 24) = 0.1596107
                                tr(14, 8) = 0.1596107
                                tr(14, 26) = 0.1596107
                                tr(16, 2) = 0.1596107
                                tr(16, 8) = 0.1596107
                                tr(16, 12) = 0.1596107
                                tr(16, 18) = 0.1596107
                                tr(18, 2) = 0.1596107
                                tr(18, 20) = 0.1596107
                                tr(18, 6) = 0.1596107
                                tr(18, 24) = 0.1596107
                                tr(20, 12) = 0.1596107
                                tr(20, 18) = 0.1596107
                                tr(20, 20) = 0.1596107
                                tr(20, 26) = 0.1596107
                            Case 5
                                tr(2, 5) = -0.2222226
                                tr(2, 23) = -0.2222226
                                tr(4, 11) = -0.2222226
                                tr(4, 17) = -0.2222226
                                tr(6, 5) = -0.2222226
                                tr(6, 23) = -0.2222226
                                tr(8, 11) = -0.2222226
                                tr(8, 17) = -0.2222226
                                tr(9, 13) = -0.2222226
                                tr(9, 15) = -0.2222226
                                tr(10, 13) = -0.2222226
                                tr(10, 15) = -0.2222226
                                tr(11, 13) = -0.2222226
                                tr(11, 15) = -0.2222226
                                tr(12, 13) = -0.2222226
                                tr(12, 15) = -0.2222226
                                tr(14, 5) = -0.2222226
                                tr(14, 23) = -0.2222226
                                tr(16, 11) = -0.2222226
                                tr(16, 17) = -0.2222226
                                tr(18, 5) = -0.2222226
                                tr(18, 23) = -0.2222226
                                tr(20, 11) = -0.2222226
                                tr(20, 17) = -0.2222226
                            Case 7
                                tr(2, 7) = -0.1040551
                                tr(2, 25) = -0.1040551
                                tr(4, 1) = -0.1040551
                                tr(4, 7) = -0.1040551
                                tr(6, 1) = -0.1040551
                                tr(6, 19) = -0.1040551
                                tr(8, 19) = -0.1040551
                                tr(8, 25) = -0.1040551
                                tr(9, 25) = -0.1040551
                                tr(9, 27) = -0.1040551
                                tr(10, 7) = -0.1040551
                                tr(10, 9) = -0.1040551
                                tr(11, 1) = -0.1040551
                                tr(11, 3) = -0.1040551
                                tr(12, 19) = -0.1040551
                                tr(12, 21) = -0.1040551
                                tr(14, 9) = -0.1040551
                                tr(14, 27) = -0.1040551
                                tr(16, 3) = -0.1040551
                                tr(16, 9) = -0.1040551
                                tr(18, 3) = -0.1040551
                                tr(18, 21) = -0.1040551
                                tr(20, 21) = -0.1040551
                                tr(20, 27) = -0.1040551
                            Case 10
                                tr(2, 10) = -0.194445
                                tr(2, 18) = -0.194445
                                tr(4, 6) = -0.194445
                                tr(4, 22) = -0.194445
                                tr(6, 12) = -0.194445
                                tr(6, 16) = -0.194445
                                tr(8, 4) = -0.194445
                                tr(8, 24) = -0.194445
                                tr(9, 8) = -0.194445
                                tr(9, 20) = -0.194445
                                tr(10, 2) = -0.194445
                                tr(10, 26) = -0.194445
                                tr(11, 8) = -0.194445
                                tr(11, 20) = -0.194445
                                tr(12, 2) = -0.194445
                                tr(12, 26) = -0.194445
                                tr(14, 12) = -0.194445
                                tr(14, 16) = -0.194445
                                tr(16, 4) = -0.194445
                                tr(16, 24) = -0.194445
                                tr(18, 10) = -0.194445
                                tr(18, 18) = -0.194445
                                tr(20, 6) = -0.194445
                                tr(20, 22) = -0.194445
                            Case 11
                                ' Case 11 and Case 13 use nearly equal but separate constants,
                                ' 0.05555563 and 0.05555541, each written to its own set of
                                ' positions.
                                tr(2, 11) = 0.05555563
                                tr(2, 15) = 0.05555563
                                tr(4, 15) = 0.05555563
                                tr(4, 23) = 0.05555563
                                tr(6, 15) = 0.05555563
                                tr(6, 17) = 0.05555563
                                tr(8, 5) = 0.05555563
                                tr(8, 15) = 0.05555563
                                tr(9, 5) = 0.05555563
                                tr(9, 11) = 0.05555563
                                tr(10, 11) = 0.05555563
                                tr(10, 23) = 0.05555563
                                tr(11, 17) = 0.05555563
                                tr(11, 23) = 0.05555563
                                tr(12, 5) = 0.05555563
                                tr(12, 17) = 0.05555563
                                tr(14, 11) = 0.05555563
                                tr(14, 13) = 0.05555563
                                tr(16, 13) = 0.05555563
                                tr(16, 23) = 0.05555563
                                tr(18, 13) = 0.05555563
                                tr(18, 17) = 0.05555563
                                tr(20, 5) = 0.05555563
                                tr(20, 13) = 0.05555563
                            ' One entry per row of 1.284386, the largest value in the second
                            ' group.
                            Case 12
                                tr(2, 12) = 1.284386
                                tr(4, 24) = 1.284386
                                tr(6, 18) = 1.284386
                                tr(8, 6) = 1.284386
                                tr(9, 2) = 1.284386
                                tr(10, 20) = 1.284386
                                tr(11, 26) = 1.284386
                                tr(12, 8) = 1.284386
                                tr(14, 10) = 1.284386
                                tr(16, 22) = 1.284386
                                tr(18, 16) = 1.284386
                                tr(20, 4) = 1.284386
                            Case 13
                                tr(2, 13) = 0.05555541
                                tr(2, 17) = 0.05555541
                                tr(4, 5) = 0.05555541
                                tr(4, 13) = 0.05555541
                                tr(6, 11) = 0.05555541
                                tr(6, 13) = 0.05555541
                                tr(8, 13) = 0.05555541
                                tr(8, 23) = 0.05555541
                                tr(9, 17) = 0.05555541
                                tr(9, 23) = 0.05555541
                                tr(10, 5) = 0.05555541
                                tr(10, 17) = 0.05555541
                                tr(11, 5) = 0.05555541
                                tr(11, 11) = 0.05555541
                                tr(12, 11) = 0.05555541
                                tr(12, 23) = 0.05555541
                                tr(14, 15) = 0.05555541
                                tr(14, 17) = 0.05555541
                                tr(16, 5) = 0.05555541
                                tr(16, 15) = 0.05555541
                                tr(18, 11) = 0.05555541
                                tr(18, 15) = 0.05555541
                                tr(20, 15) = 0.05555541
                                tr(20, 23) = 0.05555541
                            ' Column 14 again takes a single shared value, -0.111111, in all
                            ' twelve rows.
                            Case 14
                                tr(2, 14) = -0.111111
                                tr(4, 14) = -0.111111
                                tr(6, 14) = -0.111111
                                tr(8, 14) = -0.111111
                                tr(9, 14) = -0.111111
                                tr(10, 14) = -0.111111
                                tr(11, 14) = -0.111111
                                tr(12, 14) = -0.111111
                                tr(14, 14) = -0.111111
                                tr(16, 14) = -0.111111
                                tr(18, 14) = -0.111111
                                tr(20, 14) = -0.111111
                            ' One entry per row of -0.006608076, the constant with the smallest
                            ' magnitude in the whole table.
                            Case 16
                                tr(2, 16) = -0.006608076
                                tr(4, 4) = -0.006608076
                                tr(6, 10) = -0.006608076
                                tr(8, 22) = -0.006608076
                                tr(9, 26) = -0.006608076
                                tr(10, 8) = -0.006608076
                                tr(11, 2) = -0.006608076
                                tr(12, 20) = -0.006608076
                                tr(14, 18) = -0.006608076
                                tr(16, 6) = -0.006608076
                                tr(18, 12) = -0.006608076
                                tr(20, 24) = -0.006608076
                        End Select
                End Select
            Next j
        Next i
    End Sub

    'SYS法
    'add 熱伝導の研究　温度固定面に重複指定がある場合のデータの重複を削除する
    'beta140 add
    Public Sub TSDatDupCheck(ByRef nd As Integer)
        ' Removes repeated fixed-temperature records. Two rows of KsurfTrest count as the same
        ' record when both of their columns match, and only the first occurrence is kept, in its
        ' original position. nd is reset and returns how many rows were dropped; when it is zero,
        ' the arrays and NBtempS are left as they were. Example: with NBtempS = 4, rows (3,1),
        ' (5,2), (3,1), (3,1) and TempFixS values 10, 20, 30, 40, the result is (3,1) with 40 and
        ' (5,2) with 20, nd = 2 and NBtempS = NBtempSb = 2.
        Dim i As Integer, j As Integer, k As Integer, k1 As Integer
        ' KD is freshly allocated with indexes 0 to NBtempS and starts all zero, so a nonzero
        ' KD(j) only means row j repeats an earlier row. KSurfT and Tfix stay unallocated until a
        ' duplicate has been found.
        Dim KD(NBtempS) As Integer, KSurfT(,) As Integer
        Dim Tfix() As Single

        'ND初期化
        nd = 0

        ' The loop stops at NBtempS - 1 because each row is compared only with later rows. With
        ' NBtempS of 0 or 1 no pair exists, and nd stays 0.
        For i = 1 To NBtempS - 1
            'KDは、削除レコード対象配列
            If KD(i) <> 0 Then GoTo Label470
            ' A row already marked is skipped as a starting point, because its later matches were
            ' already marked by the earlier row that shares its key. As a result, every duplicate
            ' is marked and counted exactly once.
            For j = i + 1 To NBtempS
                If KsurfTrest(i, 1) = KsurfTrest(j, 1) Then
                    If KsurfTrest(i, 2) = KsurfTrest(j, 2) Then
                        nd = nd + 1
                        ' Marking j and copying its temperature into the kept row i both happen
                        ' before the rebuild discards row j. When a key appears three or more
                        ' times, j runs upward, so the kept row ends with the temperature of the
                        ' last repeat.
                        KD(j) = -1
                        'beta140 add
                        TempFixS(i) = TempFixS(j)
                    End If
                End If
            Next j
' Target of the skip for rows already marked as repeats; control moves on to the next i.
Label470:
        Next i

        ' Rebuild only when something was marked, since the ReDim without Preserve below empties
        ' KsurfTrest and TempFixS.
        If nd > 0 Then
            ' Full copies of the old records and temperatures are taken first, because the
            ' following ReDim discards the originals.
            ReDim KSurfT(NBtempS, 2), Tfix(NBtempS)
            For i = 1 To NBtempS
                For k = 1 To 2
                    KSurfT(i, k) = KsurfTrest(i, k)
                Next k
                Tfix(i) = TempFixS(i)
            Next i
            '新しいレコード数
            k1 = NBtempS - nd
            'fixT102 k1行にする 'SYS315A
            ReDim KsurfTrest(k1, 2), TempFixS(k1)
            ' k1 first held the new row count for sizing the arrays and now restarts as the write
            ' position. Kept rows are therefore packed from index 1 in their original order.
            k1 = 0
            For i = 1 To NBtempS
                ' Rows marked in KD are passed over. Exactly nd rows are marked, so k1 ends at
                ' NBtempS - nd, which matches the new array size.
                If KD(i) <> 0 Then GoTo Label880
                k1 = k1 + 1
                KsurfTrest(k1, 1) = KSurfT(i, 1)
                KsurfTrest(k1, 2) = KSurfT(i, 2)
                TempFixS(k1) = Tfix(i)
Label880:
            Next i
            ' NBtempS and NBtempSb both now equal the packed row count.
            NBtempS = k1

'add 附則 βR8.1
            NBtempSb = k1
        End If
    End Sub

    'beta53　dllプロジェクト化
    'beta48
    Public Sub UFileAddA()
        ' Moves the name in UFileA(0) to slot 1 of the list held in slots 1 to 6, then saves the
        ' list. If the same name is found in slots 2 to 6, it is removed by shifting the entries
        ' above it down by one; otherwise every entry moves down one slot and the old slot 6 is
        ' lost. Example: slots 1 to 6 holding A, B, C, D, E, F with UFileA(0) = D become D, A, B,
        ' C, E, F.
        Dim i As Integer, i1 As Integer

        '上に、最新の履歴を挿入する
        i = 0
        ' The search starts at slot 2 and leaves at the first match.
        For i1 = 2 To 6
            If UFileA(i1) = UFileA(0) Then
                'Ufilea(i1)=ufilea(0)なので、Ufilea(0)の入れ替えは省略
                For i = i1 - 1 To 0 Step -1
                    ' Copies run from the highest index downward so each entry is read before it
                    ' is overwritten. The matched slot i1 is written first, which removes the old
                    ' copy of the name.
                    UFileA(i + 1) = UFileA(i)
                Next i
                ' After the downward loop, i would be -1; setting it to 1 records that a match was
                ' handled, so the general shift below is skipped.
                i = 1
                GoTo Label50
            End If
        Next i1
Label50:
        ' i is still 0 only when no slot from 2 to 6 matched. In that case slots 0 to 5 all move
        ' down one; for example, A to F with new name N becomes N, A, B, C, D, E.
        If i = 0 Then
            '最後は消されて、上に挿入される
            For i = 5 To 0 Step -1
                UFileA(i + 1) = UFileA(i)
            Next i
        End If

        'Ufilea()を一時ファイルに出力する
        UseFileAOut()
    End Sub

    'beta53　dllプロジェクト化
    'beta48
    Public Sub UseFileAIn()
        'Ufilea()の内容を、一時ファイルから読み込む
        Dim sFilePath As String
        ' Reloads the list saved by UseFileAOut, one line per entry starting at UFileA(1), in file
        ' order. Slots past the number of lines read keep their earlier contents.
        Dim wdat As String, i As Integer

        'Ufilea(1)からセットされる
        sFilePath = DirOpen & "\FlowTh3DUFileA.tmp"
        ' Any exception, such as a missing file or more lines than UFileA can hold, is swallowed
        ' by the empty Catch. Entries read before the failure remain, and the caller sees no
        ' error.
        Try
            Dim objReader As New StreamReader(sFilePath)
            i = 0
            ' Peek returns -1 at the end of the stream, so an empty file leaves UFileA untouched.
            While objReader.Peek() <> -1
                i = i + 1
                wdat = objReader.ReadLine()
                UFileA(i) = wdat
            End While
            objReader.Close()
        Catch
        End Try
    End Sub

    'beta48
    Public Sub UseFileAOut()
        'Ufilea()の内容を、一時ファイルに書き込む
        Dim objWriter As StreamWriter
        ' Writes UFileA(1) to UFileA(6), one per line, to the same temporary file that UseFileAIn
        ' reads. Any earlier contents are replaced, because the StreamWriter is opened on the path
        ' without appending.
        Dim sFilePath As String, i As Integer
        sFilePath = DirOpen & "\FlowTh3DUFileA.tmp"
        ' Unlike UseFileAIn there is no Try block here, so a failure to create the file in DirOpen
        ' propagates to the caller.
        objWriter = New StreamWriter(sFilePath)
        For i = 1 To 6
            'ufileano最大数を見つけるために、データが空になる場合がある。
            If UFileA(i) = "" Then Exit For
            objWriter.WriteLine(UFileA(i))
        Next i
        objWriter.Close()
    End Sub

'add beta140 kcomtemp固定面の矢印を、ベクトルコマンドコールから削除
'Elemダミー節点のため、temp固定面の矢印表示はなし。
    Public Sub VecMaxCalc(ByVal k1 As Integer, ByVal k2 As Integer, ByRef vecmax As Single)
        ' Scans elements k1 to k2, skipping any whose KdrawElem entry is zero or negative, and
        ' visits the first n nodes listed in NNelem for each. The largest per-node gsum is kept,
        ' and its square root is returned in vecmax. vecmax is reset to 0 first, so with k1
        ' greater than k2, or no drawable element, the result is Sqrt(0) = 0.
        Dim k As Integer, id As Integer, n As Integer, i As Integer
Dim n1 As Integer, j As Integer
Dim gsum As Single

'add デフォルト20
        n = 20

        vecmax = 0
        For k = k1 To k2
            If KdrawElem(k) <= 0 Then GoTo Label100
            For i = 1 To n
                id = NNelem(k, i)
                n1 = 3 * (id - 1)
                gsum = 0
                For j = 1 To 3
                Next j
                If gsum > vecmax Then
                    vecmax = gsum
                End If
            Next i
Label100:
        Next k
        ' Maxima are compared before the root is taken, so one square root serves the whole scan.
        ' Sqrt works in Double, and CSng narrows the result back to Single.
        vecmax = CSng(Sqrt(vecmax))
    End Sub

    'Beta2-6-0 ubfileプロジェクト化
    'Beta2-5-0
    'randum.dllのビスコシティインデックスから、当モジュールに移動。
    'ネットイニシャルでは、初期値設定時に必要。
'PELELMNETで呼ばれる。
    Public Sub ViscEqua(ByVal kmat As Integer, ByRef et As Double, ByVal gd As Double, ByVal temp As Double)
        ' Returns the viscosity for material kmat in et. The formula is chosen by the model number
        ' in Kvisc(kmat) and uses coefficients from Avisc(kmat, 0) upward, together with the shear
        ' rate gd and the temperature temp. et is written only for model numbers 1 to 4; for any
        ' other number it keeps the value the caller passed in.
        Dim vari As Double, expr As Double
        Dim vitype As Double, gdd As Double

        ' Select Case compares this Double numerically, so only exactly 1, 2, 3 or 4 selects a
        ' model.
        vitype = Kvisc(kmat)
        gdd = gd
        ' Shear rates below 1, including zero and negatives, are raised to 1 so the logarithms in
        ' models 2 and 3 stay defined and non-negative; for example, gd = 0.2 gives a log term of
        ' 0. gd itself is passed ByVal and is not changed.
        If gdd < 1 Then gdd = 1
        If vitype <= 0 Then Exit Sub
        Select Case vitype
            Case 1
                'Ostwald-Dewaele型
                'η= A1・exp(A2・T)・gd^A3
                expr = Avisc(kmat, 0) * Exp(Avisc(kmat, 1) * temp)
                ' A1, A2 and A3 in the comment are Avisc(kmat, 0), Avisc(kmat, 1) and Avisc(kmat,
                ' 2). Example: coefficients 1000, 0 and -0.5 with gd = 100 give et = 1000 ×
                ' 100^-0.5 = 100.
                et = expr * (gdd ^ Avisc(kmat, 2))
            Case 2
                'Carreauの式の改訂版
                'Log η= A1 + A2・log(gd) + A3・T + A4・log(gd)^2 + A5・log(gd)*T + A6・T^2
                vari = Log(gdd) / Log(10)
                ' Log is the natural logarithm from System.Math, so dividing by Log(10) gives the
                ' base-10 log; gd = 100 gives vari = 2. A1 to A6 in the comment are Avisc(kmat, 0)
                ' to Avisc(kmat, 5).
                expr = Avisc(kmat, 0) + Avisc(kmat, 1) * vari + Avisc(kmat, 2) * temp
                expr = expr + Avisc(kmat, 3) * vari * vari
                expr = expr + Avisc(kmat, 4) * vari * temp + Avisc(kmat, 5) * temp * temp
                ' The fitted value is a base-10 logarithm, so it is raised back; for example, expr
                ' = 3 gives et = 1000. A very large expr gives positive infinity rather than an
                ' exception.
                et = 10 ^ expr
            Case 3
                'Castroの式の改訂版
                'Ln η= A1 + A2・ln(gd) + A3・T + A4・ln(gd)^2 + A5・ln(gd)*T + A6・T^2
                vari = Log(gdd)
                expr = Avisc(kmat, 0) + Avisc(kmat, 1) * vari + Avisc(kmat, 2) * temp
                expr = expr + Avisc(kmat, 3) * vari * vari
                expr = expr + Avisc(kmat, 4) * vari * temp + Avisc(kmat, 5) * temp * temp
                ' Same polynomial as model 2 but in natural logarithms, so Exp undoes it. Exp of a
                ' very large expr also yields positive infinity.
                et = Exp(expr)
            ' Model 4 ignores the shear rate; et is a quadratic in temp alone and can come out
            ' zero or negative if the coefficients allow it.
            Case 4
                'Isothermal型
                'η= A1 + A2・T + A3・T^2
                et = Avisc(kmat, 0) + Avisc(kmat, 1) * temp + Avisc(kmat, 2) * temp * temp
        End Select
    End Sub

    '要素体積の計算　--- (1.10)式
    'SYS035B
    Public Sub VolumeCalc()
        ' Fills VolE(1..Nelem) with each element's volume, as left in vol by ElemCalc. ReDim
        ' without Preserve discards any earlier VolE and sizes it 0 to Nelem, leaving VolE(0)
        ' unused. With Nelem of 0 the loop does not run.
        Dim k As Integer
        Dim vol As Single

        ReDim VolE(Nelem)
        For k = 1 To Nelem
            ElemCalc(k, vol)
            ' Zero as well as negative volumes stop the run. The message names the element, and
            ' End then terminates the whole program at once, so later elements are never computed.
            If vol <= 0 Then
                ' Str puts a leading space before a positive number, which LTrim removes; element
                ' 12 therefore appears as 12 in the message.
                MsgBox("要素番号" & LTrim(Str(k)) & "で、体積計算が負になりました！", MsgBoxStyle.OkOnly, "データエラー")
                End
            End If
            VolE(k) = vol
        Next k
    End Sub

    '実座標（X,Y) -> 図ファイル座標（XB,YB)に座標変換します
    'SYS035B
    Public Sub XYCalc(ByRef xb As Single, ByRef yb As Single)
        ' Converts a point in place: xb and yb carry the real coordinates in and the figure
        ' coordinates out. The point is first shifted so that XaxisMin and YaxisMin map to zero,
        ' then scaled by XYscale. It is placed from Xlower and subtracted from Yupper, so a larger
        ' real y gives a smaller figure y. Cfix squeezes one axis: below 1 it scales y, otherwise
        ' it divides x.
        Dim x As Single, y As Single
        x = xb - XaxisMin
        y = yb - YaxisMin
        'SYS035B
'mastperfでは、cfixは常に１ xb, ybは実座標となって戻り、描画に使われる。
        If Cfix < 1 Then
            ' Example with XaxisMin = YaxisMin = 0, XYscale = 10, Xlower = 50, Yupper = 400 and
            ' real point (3, 4): Cfix = 0.5 gives (80, 380). Cfix = 0 also takes this branch and
            ' sets every y to Yupper.
            xb = x * XYscale + Xlower
            yb = Yupper - (y * XYscale * Cfix)
        Else
            ' Cfix = 2 gives (65, 360) for the same example. Cfix of exactly 1 takes this branch
            ' and gives (80, 360), with both axes at the same scale.
            xb = (x * XYscale) / Cfix + Xlower
            yb = Yupper - y * XYscale
        End If
    End Sub


End Module
