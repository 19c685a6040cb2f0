Option Explicit On

Partial Public Class TempPat


   'Bino3 all analytics
   Public Shared Function Bino3GetResult(ByVal bBufferIn As Byte()) As String


      ' zBuffer and zBuf1 hold the column and position of the record being scored, dWert the group
      ' value now being scored, DMAX and bX1 the cell count and set-cell count of that group, and
      ' sing their ratio.
      Dim zBuffer As Byte, zBuf1 As Byte, sign As Byte, dWert As Byte
      Dim bX1 As Byte, DMAX As Byte, bY1 As Byte, sing As Double
      Dim bX2 As Integer, i As Integer, s As Integer
      Dim z As Integer, x As Integer, R As Integer, dnX As Integer, StereoNum As Integer
      Dim PhorieNum As Integer, j As Integer, k As Integer, IshiRes As Integer
      Dim IshiMax As Integer, npos As Integer, nold As Integer
      Dim noldd As Integer, npos1 As Integer
      ' Line, Ist and bIst are filled per valid record at the compacted index bX2, so index i in
      ' the later loops always refers to the i-th record whose valid bit was set.
      Dim Temp() As Byte, Line() As Byte, Ist() As Byte, bIst() As Byte
      ' bField is indexed (position, column) and holds the best group value found, with 255
      ' meaning empty; b1Field is indexed (record, row, column) and holds the cell bits; Phoriags
      ' is the schema table.
      Dim bField(,) As Byte, b1Field(,,) As Boolean, Phoriags(,,) As Byte
      ' Stereo and Phorie entries are numbered from 1, because their counters are incremented
      ' before the first write; element 0 stays unused.
      Dim StereoRes() As Byte, StereoVal() As Byte, PhorieRes() As Byte, PhorieVal() As Byte
      Dim strT As String
      strT = ""
      ReDim Temp(104)
      ReDim Line(30)
      ReDim Ist(30)
      ReDim bIst(30)
      ReDim bField(255, 3)
      ReDim b1Field(30, 6, 4)
      ReDim StereoRes(10)
      ReDim StereoVal(10)
      ReDim PhorieRes(10)
      ReDim PhorieVal(10)
      IshiMax = 0
      IshiRes = 0

      're-organize pattern
      Temp = bBufferIn.Clone

      ' Table layout is (line, row, slot): slot 0 is the row's group value and slots 1 to 5 are
      ' the codes of the row's five cells, with 255 in a cell slot meaning there is no cell.
      ' Consecutive rows with the same group value form one scoring group, and a group value of
      ' 255 is never scored.
      Dim BinoSchema(19, 6, 5) As Byte
      BinoSchema(0, 0, 0) = 20 : BinoSchema(0, 0, 1) = 103 : BinoSchema(0, 0, 2) = 255
      BinoSchema(0, 0, 3) = 255 : BinoSchema(0, 0, 4) = 255 : BinoSchema(0, 0, 5) = 107
      BinoSchema(0, 1, 0) = 20 : BinoSchema(0, 1, 1) = 255 : BinoSchema(0, 1, 2) = 255
      BinoSchema(0, 1, 3) = 100 : BinoSchema(0, 1, 4) = 255 : BinoSchema(0, 1, 5) = 255
      BinoSchema(0, 2, 0) = 20 : BinoSchema(0, 2, 1) = 102 : BinoSchema(0, 2, 2) = 255
      BinoSchema(0, 2, 3) = 255 : BinoSchema(0, 2, 4) = 255 : BinoSchema(0, 2, 5) = 104
      BinoSchema(0, 3, 0) = 40 : BinoSchema(0, 3, 1) = 255 : BinoSchema(0, 3, 2) = 107
      BinoSchema(0, 3, 3) = 255 : BinoSchema(0, 3, 4) = 102 : BinoSchema(0, 3, 5) = 255
      BinoSchema(0, 4, 0) = 40 : BinoSchema(0, 4, 1) = 103 : BinoSchema(0, 4, 2) = 255
      BinoSchema(0, 4, 3) = 100 : BinoSchema(0, 4, 4) = 255 : BinoSchema(0, 4, 5) = 105
      BinoSchema(0, 5, 0) = 50 : BinoSchema(0, 5, 1) = 103 : BinoSchema(0, 5, 2) = 101
      BinoSchema(0, 5, 3) = 104 : BinoSchema(0, 5, 4) = 100 : BinoSchema(0, 5, 5) = 106
      BinoSchema(0, 6, 0) = 255 : BinoSchema(0, 6, 1) = 255 : BinoSchema(0, 6, 2) = 255
      BinoSchema(0, 6, 3) = 255 : BinoSchema(0, 6, 4) = 255 : BinoSchema(0, 6, 5) = 255

      BinoSchema(1, 0, 0) = 20 : BinoSchema(1, 0, 1) = 106 : BinoSchema(1, 0, 2) = 255
      BinoSchema(1, 0, 3) = 255 : BinoSchema(1, 0, 4) = 255 : BinoSchema(1, 0, 5) = 100
      BinoSchema(1, 1, 0) = 20 : BinoSchema(1, 1, 1) = 255 : BinoSchema(1, 1, 2) = 255
      BinoSchema(1, 1, 3) = 105 : BinoSchema(1, 1, 4) = 255 : BinoSchema(1, 1, 5) = 255
      BinoSchema(1, 2, 0) = 20 : BinoSchema(1, 2, 1) = 103 : BinoSchema(1, 2, 2) = 255
      BinoSchema(1, 2, 3) = 255 : BinoSchema(1, 2, 4) = 255 : BinoSchema(1, 2, 5) = 107
      BinoSchema(1, 3, 0) = 40 : BinoSchema(1, 3, 1) = 255 : BinoSchema(1, 3, 2) = 105
      BinoSchema(1, 3, 3) = 255 : BinoSchema(1, 3, 4) = 107 : BinoSchema(1, 3, 5) = 255
      BinoSchema(1, 4, 0) = 40 : BinoSchema(1, 4, 1) = 101 : BinoSchema(1, 4, 2) = 255
      BinoSchema(1, 4, 3) = 102 : BinoSchema(1, 4, 4) = 255 : BinoSchema(1, 4, 5) = 104
      BinoSchema(1, 5, 0) = 50 : BinoSchema(1, 5, 1) = 102 : BinoSchema(1, 5, 2) = 103
      BinoSchema(1, 5, 3) = 100 : BinoSchema(1, 5, 4) = 107 : BinoSchema(1, 5, 5) = 105
      BinoSchema(1, 6, 0) = 255 : BinoSchema(1, 6, 1) = 255 : BinoSchema(1, 6, 2) = 255
      BinoSchema(1, 6, 3) = 255 : BinoSchema(1, 6, 4) = 255 : BinoSchema(1, 6, 5) = 255

      BinoSchema(2, 0, 0) = 20 : BinoSchema(2, 0, 1) = 101 : BinoSchema(2, 0, 2) = 255
      BinoSchema(2, 0, 3) = 255 : BinoSchema(2, 0, 4) = 255 : BinoSchema(2, 0, 5) = 105
      BinoSchema(2, 1, 0) = 20 : BinoSchema(2, 1, 1) = 255 : BinoSchema(2, 1, 2) = 255
      BinoSchema(2, 1, 3) = 102 : BinoSchema(2, 1, 4) = 255 : BinoSchema(2, 1, 5) = 255
      BinoSchema(2, 2, 0) = 20 : BinoSchema(2, 2, 1) = 104 : BinoSchema(2, 2, 2) = 255
      BinoSchema(2, 2, 3) = 255 : BinoSchema(2, 2, 4) = 255 : BinoSchema(2, 2, 5) = 100
      BinoSchema(2, 3, 0) = 40 : BinoSchema(2, 3, 1) = 255 : BinoSchema(2, 3, 2) = 103
      BinoSchema(2, 3, 3) = 255 : BinoSchema(2, 3, 4) = 106 : BinoSchema(2, 3, 5) = 255
      BinoSchema(2, 4, 0) = 40 : BinoSchema(2, 4, 1) = 104 : BinoSchema(2, 4, 2) = 255
      BinoSchema(2, 4, 3) = 107 : BinoSchema(2, 4, 4) = 255 : BinoSchema(2, 4, 5) = 101
      BinoSchema(2, 5, 0) = 50 : BinoSchema(2, 5, 1) = 101 : BinoSchema(2, 5, 2) = 103
      BinoSchema(2, 5, 3) = 106 : BinoSchema(2, 5, 4) = 104 : BinoSchema(2, 5, 5) = 100
      BinoSchema(2, 6, 0) = 255 : BinoSchema(2, 6, 1) = 255 : BinoSchema(2, 6, 2) = 255
      BinoSchema(2, 6, 3) = 255 : BinoSchema(2, 6, 4) = 255 : BinoSchema(2, 6, 5) = 255

      BinoSchema(3, 0, 0) = 50 : BinoSchema(3, 0, 1) = 103 : BinoSchema(3, 0, 2) = 101
      BinoSchema(3, 0, 3) = 104 : BinoSchema(3, 0, 4) = 100 : BinoSchema(3, 0, 5) = 106
      BinoSchema(3, 1, 0) = 63 : BinoSchema(3, 1, 1) = 106 : BinoSchema(3, 1, 2) = 103
      BinoSchema(3, 1, 3) = 105 : BinoSchema(3, 1, 4) = 102 : BinoSchema(3, 1, 5) = 107
      BinoSchema(3, 2, 0) = 70 : BinoSchema(3, 2, 1) = 101 : BinoSchema(3, 2, 2) = 106
      BinoSchema(3, 2, 3) = 104 : BinoSchema(3, 2, 4) = 100 : BinoSchema(3, 2, 5) = 105
      BinoSchema(3, 3, 0) = 80 : BinoSchema(3, 3, 1) = 107 : BinoSchema(3, 3, 2) = 100
      BinoSchema(3, 3, 3) = 103 : BinoSchema(3, 3, 4) = 101 : BinoSchema(3, 3, 5) = 106
      BinoSchema(3, 4, 0) = 100 : BinoSchema(3, 4, 1) = 100 : BinoSchema(3, 4, 2) = 106
      BinoSchema(3, 4, 3) = 101 : BinoSchema(3, 4, 4) = 104 : BinoSchema(3, 4, 5) = 105
      BinoSchema(3, 5, 0) = 125 : BinoSchema(3, 5, 1) = 101 : BinoSchema(3, 5, 2) = 106
      BinoSchema(3, 5, 3) = 103 : BinoSchema(3, 5, 4) = 105 : BinoSchema(3, 5, 5) = 104
      BinoSchema(3, 6, 0) = 255 : BinoSchema(3, 6, 1) = 255 : BinoSchema(3, 6, 2) = 255
      BinoSchema(3, 6, 3) = 255 : BinoSchema(3, 6, 4) = 255 : BinoSchema(3, 6, 5) = 255

      BinoSchema(4, 0, 0) = 50 : BinoSchema(4, 0, 1) = 102 : BinoSchema(4, 0, 2) = 104
      BinoSchema(4, 0, 3) = 106 : BinoSchema(4, 0, 4) = 107 : BinoSchema(4, 0, 5) = 105
      BinoSchema(4, 1, 0) = 63 : BinoSchema(4, 1, 1) = 101 : BinoSchema(4, 1, 2) = 106
      BinoSchema(4, 1, 3) = 103 : BinoSchema(4, 1, 4) = 105 : BinoSchema(4, 1, 5) = 102
      BinoSchema(4, 2, 0) = 70 : BinoSchema(4, 2, 1) = 103 : BinoSchema(4, 2, 2) = 105
      BinoSchema(4, 2, 3) = 104 : BinoSchema(4, 2, 4) = 102 : BinoSchema(4, 2, 5) = 107
      BinoSchema(4, 3, 0) = 80 : BinoSchema(4, 3, 1) = 100 : BinoSchema(4, 3, 2) = 107
      BinoSchema(4, 3, 3) = 105 : BinoSchema(4, 3, 4) = 106 : BinoSchema(4, 3, 5) = 101
      BinoSchema(4, 4, 0) = 100 : BinoSchema(4, 4, 1) = 103 : BinoSchema(4, 4, 2) = 101
      BinoSchema(4, 4, 3) = 107 : BinoSchema(4, 4, 4) = 102 : BinoSchema(4, 4, 5) = 100
      BinoSchema(4, 5, 0) = 125 : BinoSchema(4, 5, 1) = 102 : BinoSchema(4, 5, 2) = 100
      BinoSchema(4, 5, 3) = 107 : BinoSchema(4, 5, 4) = 106 : BinoSchema(4, 5, 5) = 105
      BinoSchema(4, 6, 0) = 255 : BinoSchema(4, 6, 1) = 255 : BinoSchema(4, 6, 2) = 255
      BinoSchema(4, 6, 3) = 255 : BinoSchema(4, 6, 4) = 255 : BinoSchema(4, 6, 5) = 255

      BinoSchema(5, 0, 0) = 50 : BinoSchema(5, 0, 1) = 106 : BinoSchema(5, 0, 2) = 105
      BinoSchema(5, 0, 3) = 103 : BinoSchema(5, 0, 4) = 100 : BinoSchema(5, 0, 5) = 107
      BinoSchema(5, 1, 0) = 63 : BinoSchema(5, 1, 1) = 103 : BinoSchema(5, 1, 2) = 101
      BinoSchema(5, 1, 3) = 107 : BinoSchema(5, 1, 4) = 102 : BinoSchema(5, 1, 5) = 104
      BinoSchema(5, 2, 0) = 70 : BinoSchema(5, 2, 1) = 106 : BinoSchema(5, 2, 2) = 103
      BinoSchema(5, 2, 3) = 107 : BinoSchema(5, 2, 4) = 105 : BinoSchema(5, 2, 5) = 104
      BinoSchema(5, 3, 0) = 80 : BinoSchema(5, 3, 1) = 105 : BinoSchema(5, 3, 2) = 106
      BinoSchema(5, 3, 3) = 101 : BinoSchema(5, 3, 4) = 103 : BinoSchema(5, 3, 5) = 100
      BinoSchema(5, 4, 0) = 100 : BinoSchema(5, 4, 1) = 102 : BinoSchema(5, 4, 2) = 104
      BinoSchema(5, 4, 3) = 107 : BinoSchema(5, 4, 4) = 100 : BinoSchema(5, 4, 5) = 105
      BinoSchema(5, 5, 0) = 125 : BinoSchema(5, 5, 1) = 107 : BinoSchema(5, 5, 2) = 104
      BinoSchema(5, 5, 3) = 103 : BinoSchema(5, 5, 4) = 102 : BinoSchema(5, 5, 5) = 100
      BinoSchema(5, 6, 0) = 255 : BinoSchema(5, 6, 1) = 255 : BinoSchema(5, 6, 2) = 255
      BinoSchema(5, 6, 3) = 255 : BinoSchema(5, 6, 4) = 255 : BinoSchema(5, 6, 5) = 255

      BinoSchema(6, 0, 0) = 50 : BinoSchema(6, 0, 1) = 104 : BinoSchema(6, 0, 2) = 101
      BinoSchema(6, 0, 3) = 107 : BinoSchema(6, 0, 4) = 106 : BinoSchema(6, 0, 5) = 100
      BinoSchema(6, 1, 0) = 63 : BinoSchema(6, 1, 1) = 107 : BinoSchema(6, 1, 2) = 103
      BinoSchema(6, 1, 3) = 102 : BinoSchema(6, 1, 4) = 104 : BinoSchema(6, 1, 5) = 105
      BinoSchema(6, 2, 0) = 70 : BinoSchema(6, 2, 1) = 103 : BinoSchema(6, 2, 2) = 100
      BinoSchema(6, 2, 3) = 101 : BinoSchema(6, 2, 4) = 102 : BinoSchema(6, 2, 5) = 104
      BinoSchema(6, 3, 0) = 80 : BinoSchema(6, 3, 1) = 103 : BinoSchema(6, 3, 2) = 100
      BinoSchema(6, 3, 3) = 102 : BinoSchema(6, 3, 4) = 107 : BinoSchema(6, 3, 5) = 105
      BinoSchema(6, 4, 0) = 100 : BinoSchema(6, 4, 1) = 103 : BinoSchema(6, 4, 2) = 105
      BinoSchema(6, 4, 3) = 107 : BinoSchema(6, 4, 4) = 106 : BinoSchema(6, 4, 5) = 100
      BinoSchema(6, 5, 0) = 125 : BinoSchema(6, 5, 1) = 106 : BinoSchema(6, 5, 2) = 104
      BinoSchema(6, 5, 3) = 107 : BinoSchema(6, 5, 4) = 101 : BinoSchema(6, 5, 5) = 102
      BinoSchema(6, 6, 0) = 255 : BinoSchema(6, 6, 1) = 255 : BinoSchema(6, 6, 2) = 255
      BinoSchema(6, 6, 3) = 255 : BinoSchema(6, 6, 4) = 255 : BinoSchema(6, 6, 5) = 255

      BinoSchema(7, 0, 0) = 50 : BinoSchema(7, 0, 1) = 102 : BinoSchema(7, 0, 2) = 101
      BinoSchema(7, 0, 3) = 105 : BinoSchema(7, 0, 4) = 104 : BinoSchema(7, 0, 5) = 100
      BinoSchema(7, 1, 0) = 63 : BinoSchema(7, 1, 1) = 104 : BinoSchema(7, 1, 2) = 102
      BinoSchema(7, 1, 3) = 107 : BinoSchema(7, 1, 4) = 103 : BinoSchema(7, 1, 5) = 101
      BinoSchema(7, 2, 0) = 70 : BinoSchema(7, 2, 1) = 102 : BinoSchema(7, 2, 2) = 107
      BinoSchema(7, 2, 3) = 101 : BinoSchema(7, 2, 4) = 106 : BinoSchema(7, 2, 5) = 103
      BinoSchema(7, 3, 0) = 80 : BinoSchema(7, 3, 1) = 100 : BinoSchema(7, 3, 2) = 105
      BinoSchema(7, 3, 3) = 107 : BinoSchema(7, 3, 4) = 106 : BinoSchema(7, 3, 5) = 103
      BinoSchema(7, 4, 0) = 100 : BinoSchema(7, 4, 1) = 106 : BinoSchema(7, 4, 2) = 107
      BinoSchema(7, 4, 3) = 105 : BinoSchema(7, 4, 4) = 102 : BinoSchema(7, 4, 5) = 100
      BinoSchema(7, 5, 0) = 125 : BinoSchema(7, 5, 1) = 100 : BinoSchema(7, 5, 2) = 105
      BinoSchema(7, 5, 3) = 102 : BinoSchema(7, 5, 4) = 103 : BinoSchema(7, 5, 5) = 101
      BinoSchema(7, 6, 0) = 255 : BinoSchema(7, 6, 1) = 255 : BinoSchema(7, 6, 2) = 255
      BinoSchema(7, 6, 3) = 255 : BinoSchema(7, 6, 4) = 255 : BinoSchema(7, 6, 5) = 255

      BinoSchema(8, 0, 0) = 255 : BinoSchema(8, 0, 1) = 255 : BinoSchema(8, 0, 2) = 255
      BinoSchema(8, 0, 3) = 255 : BinoSchema(8, 0, 4) = 255 : BinoSchema(8, 0, 5) = 255
      BinoSchema(8, 1, 0) = 255 : BinoSchema(8, 1, 1) = 255 : BinoSchema(8, 1, 2) = 255
      BinoSchema(8, 1, 3) = 255 : BinoSchema(8, 1, 4) = 255 : BinoSchema(8, 1, 5) = 255
      BinoSchema(8, 2, 0) = 255 : BinoSchema(8, 2, 1) = 255 : BinoSchema(8, 2, 2) = 255
      BinoSchema(8, 2, 3) = 255 : BinoSchema(8, 2, 4) = 255 : BinoSchema(8, 2, 5) = 255
      BinoSchema(8, 3, 0) = 255 : BinoSchema(8, 3, 1) = 255 : BinoSchema(8, 3, 2) = 255
      BinoSchema(8, 3, 3) = 255 : BinoSchema(8, 3, 4) = 255 : BinoSchema(8, 3, 5) = 255
      BinoSchema(8, 4, 0) = 255 : BinoSchema(8, 4, 1) = 255 : BinoSchema(8, 4, 2) = 255
      BinoSchema(8, 4, 3) = 255 : BinoSchema(8, 4, 4) = 255 : BinoSchema(8, 4, 5) = 255
      BinoSchema(8, 5, 0) = 255 : BinoSchema(8, 5, 1) = 249 : BinoSchema(8, 5, 2) = 255
      BinoSchema(8, 5, 3) = 255 : BinoSchema(8, 5, 4) = 251 : BinoSchema(8, 5, 5) = 255
      BinoSchema(8, 6, 0) = 255 : BinoSchema(8, 6, 1) = 250 : BinoSchema(8, 6, 2) = 255
      BinoSchema(8, 6, 3) = 255 : BinoSchema(8, 6, 4) = 248 : BinoSchema(8, 6, 5) = 255

      BinoSchema(9, 0, 0) = 255 : BinoSchema(9, 0, 1) = 255 : BinoSchema(9, 0, 2) = 255
      BinoSchema(9, 0, 3) = 255 : BinoSchema(9, 0, 4) = 255 : BinoSchema(9, 0, 5) = 255
      BinoSchema(9, 1, 0) = 255 : BinoSchema(9, 1, 1) = 255 : BinoSchema(9, 1, 2) = 255
      BinoSchema(9, 1, 3) = 255 : BinoSchema(9, 1, 4) = 255 : BinoSchema(9, 1, 5) = 255
      BinoSchema(9, 2, 0) = 255 : BinoSchema(9, 2, 1) = 255 : BinoSchema(9, 2, 2) = 255
      BinoSchema(9, 2, 3) = 255 : BinoSchema(9, 2, 4) = 255 : BinoSchema(9, 2, 5) = 255
      BinoSchema(9, 3, 0) = 255 : BinoSchema(9, 3, 1) = 255 : BinoSchema(9, 3, 2) = 255
      BinoSchema(9, 3, 3) = 255 : BinoSchema(9, 3, 4) = 255 : BinoSchema(9, 3, 5) = 255
      BinoSchema(9, 4, 0) = 255 : BinoSchema(9, 4, 1) = 255 : BinoSchema(9, 4, 2) = 255
      BinoSchema(9, 4, 3) = 255 : BinoSchema(9, 4, 4) = 255 : BinoSchema(9, 4, 5) = 255
      BinoSchema(9, 5, 0) = 255 : BinoSchema(9, 5, 1) = 255 : BinoSchema(9, 5, 2) = 255
      BinoSchema(9, 5, 3) = 255 : BinoSchema(9, 5, 4) = 255 : BinoSchema(9, 5, 5) = 255
      BinoSchema(9, 6, 0) = 255 : BinoSchema(9, 6, 1) = 255 : BinoSchema(9, 6, 2) = 252
      BinoSchema(9, 6, 3) = 255 : BinoSchema(9, 6, 4) = 253 : BinoSchema(9, 6, 5) = 255

      BinoSchema(10, 0, 0) = 255 : BinoSchema(10, 0, 1) = 255 : BinoSchema(10, 0, 2) = 255
      BinoSchema(10, 0, 3) = 255 : BinoSchema(10, 0, 4) = 255 : BinoSchema(10, 0, 5) = 255
      BinoSchema(10, 1, 0) = 5 : BinoSchema(10, 1, 1) = 255 : BinoSchema(10, 1, 2) = 102
      BinoSchema(10, 1, 3) = 255 : BinoSchema(10, 1, 4) = 255 : BinoSchema(10, 1, 5) = 255
      BinoSchema(10, 2, 0) = 5 : BinoSchema(10, 2, 1) = 255 : BinoSchema(10, 2, 2) = 255
      BinoSchema(10, 2, 3) = 255 : BinoSchema(10, 2, 4) = 255 : BinoSchema(10, 2, 5) = 255
      BinoSchema(10, 3, 0) = 5 : BinoSchema(10, 3, 1) = 255 : BinoSchema(10, 3, 2) = 255
      BinoSchema(10, 3, 3) = 255 : BinoSchema(10, 3, 4) = 255 : BinoSchema(10, 3, 5) = 255
      BinoSchema(10, 4, 0) = 5 : BinoSchema(10, 4, 1) = 255 : BinoSchema(10, 4, 2) = 255
      BinoSchema(10, 4, 3) = 255 : BinoSchema(10, 4, 4) = 255 : BinoSchema(10, 4, 5) = 255
      BinoSchema(10, 5, 0) = 5 : BinoSchema(10, 5, 1) = 255 : BinoSchema(10, 5, 2) = 255
      BinoSchema(10, 5, 3) = 255 : BinoSchema(10, 5, 4) = 105 : BinoSchema(10, 5, 5) = 255
      BinoSchema(10, 6, 0) = 255 : BinoSchema(10, 6, 1) = 255 : BinoSchema(10, 6, 2) = 255
      BinoSchema(10, 6, 3) = 255 : BinoSchema(10, 6, 4) = 255 : BinoSchema(10, 6, 5) = 255

      BinoSchema(11, 0, 0) = 255 : BinoSchema(11, 0, 1) = 255 : BinoSchema(11, 0, 2) = 255
      BinoSchema(11, 0, 3) = 255 : BinoSchema(11, 0, 4) = 255 : BinoSchema(11, 0, 5) = 255
      BinoSchema(11, 1, 0) = 255 : BinoSchema(11, 1, 1) = 255 : BinoSchema(11, 1, 2) = 255
      BinoSchema(11, 1, 3) = 255 : BinoSchema(11, 1, 4) = 255 : BinoSchema(11, 1, 5) = 255
      BinoSchema(11, 2, 0) = 255 : BinoSchema(11, 2, 1) = 255 : BinoSchema(11, 2, 2) = 255
      BinoSchema(11, 2, 3) = 255 : BinoSchema(11, 2, 4) = 255 : BinoSchema(11, 2, 5) = 255
      BinoSchema(11, 3, 0) = 255 : BinoSchema(11, 3, 1) = 255 : BinoSchema(11, 3, 2) = 255
      BinoSchema(11, 3, 3) = 255 : BinoSchema(11, 3, 4) = 255 : BinoSchema(11, 3, 5) = 255
      BinoSchema(11, 4, 0) = 255 : BinoSchema(11, 4, 1) = 255 : BinoSchema(11, 4, 2) = 255
      BinoSchema(11, 4, 3) = 255 : BinoSchema(11, 4, 4) = 255 : BinoSchema(11, 4, 5) = 255
      BinoSchema(11, 5, 0) = 255 : BinoSchema(11, 5, 1) = 255 : BinoSchema(11, 5, 2) = 255
      BinoSchema(11, 5, 3) = 255 : BinoSchema(11, 5, 4) = 255 : BinoSchema(11, 5, 5) = 255
      BinoSchema(11, 6, 0) = 255 : BinoSchema(11, 6, 1) = 200 : BinoSchema(11, 6, 2) = 255
      BinoSchema(11, 6, 3) = 201 : BinoSchema(11, 6, 4) = 254 : BinoSchema(11, 6, 5) = 255

      BinoSchema(12, 0, 0) = 255 : BinoSchema(12, 0, 1) = 255 : BinoSchema(12, 0, 2) = 255
      BinoSchema(12, 0, 3) = 255 : BinoSchema(12, 0, 4) = 255 : BinoSchema(12, 0, 5) = 255
      BinoSchema(12, 1, 0) = 255 : BinoSchema(12, 1, 1) = 255 : BinoSchema(12, 1, 2) = 255
      BinoSchema(12, 1, 3) = 255 : BinoSchema(12, 1, 4) = 255 : BinoSchema(12, 1, 5) = 255
      BinoSchema(12, 2, 0) = 255 : BinoSchema(12, 2, 1) = 255 : BinoSchema(12, 2, 2) = 255
      BinoSchema(12, 2, 3) = 255 : BinoSchema(12, 2, 4) = 255 : BinoSchema(12, 2, 5) = 255
      BinoSchema(12, 3, 0) = 255 : BinoSchema(12, 3, 1) = 255 : BinoSchema(12, 3, 2) = 255
      BinoSchema(12, 3, 3) = 255 : BinoSchema(12, 3, 4) = 255 : BinoSchema(12, 3, 5) = 255
      BinoSchema(12, 4, 0) = 255 : BinoSchema(12, 4, 1) = 255 : BinoSchema(12, 4, 2) = 255
      BinoSchema(12, 4, 3) = 255 : BinoSchema(12, 4, 4) = 255 : BinoSchema(12, 4, 5) = 255
      BinoSchema(12, 5, 0) = 255 : BinoSchema(12, 5, 1) = 255 : BinoSchema(12, 5, 2) = 255
      BinoSchema(12, 5, 3) = 255 : BinoSchema(12, 5, 4) = 255 : BinoSchema(12, 5, 5) = 255
      BinoSchema(12, 6, 0) = 255 : BinoSchema(12, 6, 1) = 255 : BinoSchema(12, 6, 2) = 202
      BinoSchema(12, 6, 3) = 254 : BinoSchema(12, 6, 4) = 255 : BinoSchema(12, 6, 5) = 255

      BinoSchema(13, 0, 0) = 255 : BinoSchema(13, 0, 1) = 255 : BinoSchema(13, 0, 2) = 255
      BinoSchema(13, 0, 3) = 255 : BinoSchema(13, 0, 4) = 255 : BinoSchema(13, 0, 5) = 255
      BinoSchema(13, 1, 0) = 255 : BinoSchema(13, 1, 1) = 255 : BinoSchema(13, 1, 2) = 255
      BinoSchema(13, 1, 3) = 255 : BinoSchema(13, 1, 4) = 255 : BinoSchema(13, 1, 5) = 255
      BinoSchema(13, 2, 0) = 255 : BinoSchema(13, 2, 1) = 255 : BinoSchema(13, 2, 2) = 255
      BinoSchema(13, 2, 3) = 255 : BinoSchema(13, 2, 4) = 255 : BinoSchema(13, 2, 5) = 255
      BinoSchema(13, 3, 0) = 255 : BinoSchema(13, 3, 1) = 255 : BinoSchema(13, 3, 2) = 255
      BinoSchema(13, 3, 3) = 255 : BinoSchema(13, 3, 4) = 255 : BinoSchema(13, 3, 5) = 255
      BinoSchema(13, 4, 0) = 255 : BinoSchema(13, 4, 1) = 255 : BinoSchema(13, 4, 2) = 255
      BinoSchema(13, 4, 3) = 255 : BinoSchema(13, 4, 4) = 255 : BinoSchema(13, 4, 5) = 255
      BinoSchema(13, 5, 0) = 255 : BinoSchema(13, 5, 1) = 255 : BinoSchema(13, 5, 2) = 255
      BinoSchema(13, 5, 3) = 255 : BinoSchema(13, 5, 4) = 255 : BinoSchema(13, 5, 5) = 255
      BinoSchema(13, 6, 0) = 255 : BinoSchema(13, 6, 1) = 255 : BinoSchema(13, 6, 2) = 203
      BinoSchema(13, 6, 3) = 254 : BinoSchema(13, 6, 4) = 255 : BinoSchema(13, 6, 5) = 255

      BinoSchema(14, 0, 0) = 255 : BinoSchema(14, 0, 1) = 255 : BinoSchema(14, 0, 2) = 255
      BinoSchema(14, 0, 3) = 255 : BinoSchema(14, 0, 4) = 255 : BinoSchema(14, 0, 5) = 255
      BinoSchema(14, 1, 0) = 255 : BinoSchema(14, 1, 1) = 255 : BinoSchema(14, 1, 2) = 255
      BinoSchema(14, 1, 3) = 255 : BinoSchema(14, 1, 4) = 255 : BinoSchema(14, 1, 5) = 255
      BinoSchema(14, 2, 0) = 255 : BinoSchema(14, 2, 1) = 255 : BinoSchema(14, 2, 2) = 255
      BinoSchema(14, 2, 3) = 255 : BinoSchema(14, 2, 4) = 255 : BinoSchema(14, 2, 5) = 255
      BinoSchema(14, 3, 0) = 255 : BinoSchema(14, 3, 1) = 255 : BinoSchema(14, 3, 2) = 255
      BinoSchema(14, 3, 3) = 255 : BinoSchema(14, 3, 4) = 255 : BinoSchema(14, 3, 5) = 255
      BinoSchema(14, 4, 0) = 255 : BinoSchema(14, 4, 1) = 255 : BinoSchema(14, 4, 2) = 255
      BinoSchema(14, 4, 3) = 255 : BinoSchema(14, 4, 4) = 255 : BinoSchema(14, 4, 5) = 255
      BinoSchema(14, 5, 0) = 255 : BinoSchema(14, 5, 1) = 255 : BinoSchema(14, 5, 2) = 255
      BinoSchema(14, 5, 3) = 255 : BinoSchema(14, 5, 4) = 255 : BinoSchema(14, 5, 5) = 255
      BinoSchema(14, 6, 0) = 255 : BinoSchema(14, 6, 1) = 204 : BinoSchema(14, 6, 2) = 205
      BinoSchema(14, 6, 3) = 254 : BinoSchema(14, 6, 4) = 255 : BinoSchema(14, 6, 5) = 255

      BinoSchema(15, 0, 0) = 32 : BinoSchema(15, 0, 1) = 102 : BinoSchema(15, 0, 2) = 107
      BinoSchema(15, 0, 3) = 255 : BinoSchema(15, 0, 4) = 104 : BinoSchema(15, 0, 5) = 101
      BinoSchema(15, 1, 0) = 70 : BinoSchema(15, 1, 1) = 101 : BinoSchema(15, 1, 2) = 107
      BinoSchema(15, 1, 3) = 102 : BinoSchema(15, 1, 4) = 105 : BinoSchema(15, 1, 5) = 106
      BinoSchema(15, 2, 0) = 70 : BinoSchema(15, 2, 1) = 107 : BinoSchema(15, 2, 2) = 100
      BinoSchema(15, 2, 3) = 104 : BinoSchema(15, 2, 4) = 101 : BinoSchema(15, 2, 5) = 103
      BinoSchema(15, 3, 0) = 80 : BinoSchema(15, 3, 1) = 106 : BinoSchema(15, 3, 2) = 104
      BinoSchema(15, 3, 3) = 101 : BinoSchema(15, 3, 4) = 103 : BinoSchema(15, 3, 5) = 100
      BinoSchema(15, 4, 0) = 80 : BinoSchema(15, 4, 1) = 104 : BinoSchema(15, 4, 2) = 107
      BinoSchema(15, 4, 3) = 102 : BinoSchema(15, 4, 4) = 105 : BinoSchema(15, 4, 5) = 103
      BinoSchema(15, 5, 0) = 100 : BinoSchema(15, 5, 1) = 105 : BinoSchema(15, 5, 2) = 104
      BinoSchema(15, 5, 3) = 102 : BinoSchema(15, 5, 4) = 107 : BinoSchema(15, 5, 5) = 105
      BinoSchema(15, 6, 0) = 100 : BinoSchema(15, 6, 1) = 100 : BinoSchema(15, 6, 2) = 103
      BinoSchema(15, 6, 3) = 104 : BinoSchema(15, 6, 4) = 106 : BinoSchema(15, 6, 5) = 101

      BinoSchema(16, 0, 0) = 32 : BinoSchema(16, 0, 1) = 102 : BinoSchema(16, 0, 2) = 107
      BinoSchema(16, 0, 3) = 255 : BinoSchema(16, 0, 4) = 104 : BinoSchema(16, 0, 5) = 101
      BinoSchema(16, 1, 0) = 70 : BinoSchema(16, 1, 1) = 102 : BinoSchema(16, 1, 2) = 103
      BinoSchema(16, 1, 3) = 106 : BinoSchema(16, 1, 4) = 101 : BinoSchema(16, 1, 5) = 107
      BinoSchema(16, 2, 0) = 70 : BinoSchema(16, 2, 1) = 105 : BinoSchema(16, 2, 2) = 102
      BinoSchema(16, 2, 3) = 104 : BinoSchema(16, 2, 4) = 100 : BinoSchema(16, 2, 5) = 101
      BinoSchema(16, 3, 0) = 80 : BinoSchema(16, 3, 1) = 103 : BinoSchema(16, 3, 2) = 106
      BinoSchema(16, 3, 3) = 101 : BinoSchema(16, 3, 4) = 107 : BinoSchema(16, 3, 5) = 102
      BinoSchema(16, 4, 0) = 80 : BinoSchema(16, 4, 1) = 105 : BinoSchema(16, 4, 2) = 100
      BinoSchema(16, 4, 3) = 104 : BinoSchema(16, 4, 4) = 102 : BinoSchema(16, 4, 5) = 101
      BinoSchema(16, 5, 0) = 100 : BinoSchema(16, 5, 1) = 103 : BinoSchema(16, 5, 2) = 101
      BinoSchema(16, 5, 3) = 106 : BinoSchema(16, 5, 4) = 104 : BinoSchema(16, 5, 5) = 103
      BinoSchema(16, 6, 0) = 100 : BinoSchema(16, 6, 1) = 107 : BinoSchema(16, 6, 2) = 102
      BinoSchema(16, 6, 3) = 104 : BinoSchema(16, 6, 4) = 105 : BinoSchema(16, 6, 5) = 100

      BinoSchema(17, 0, 0) = 50 : BinoSchema(17, 0, 1) = 5 : BinoSchema(17, 0, 2) = 9
      BinoSchema(17, 0, 3) = 8 : BinoSchema(17, 0, 4) = 3 : BinoSchema(17, 0, 5) = 6
      BinoSchema(17, 1, 0) = 63 : BinoSchema(17, 1, 1) = 9 : BinoSchema(17, 1, 2) = 8
      BinoSchema(17, 1, 3) = 3 : BinoSchema(17, 1, 4) = 6 : BinoSchema(17, 1, 5) = 5
      BinoSchema(17, 2, 0) = 70 : BinoSchema(17, 2, 1) = 3 : BinoSchema(17, 2, 2) = 5
      BinoSchema(17, 2, 3) = 6 : BinoSchema(17, 2, 4) = 9 : BinoSchema(17, 2, 5) = 8
      BinoSchema(17, 3, 0) = 80 : BinoSchema(17, 3, 1) = 6 : BinoSchema(17, 3, 2) = 8
      BinoSchema(17, 3, 3) = 9 : BinoSchema(17, 3, 4) = 5 : BinoSchema(17, 3, 5) = 3
      BinoSchema(17, 4, 0) = 100 : BinoSchema(17, 4, 1) = 5 : BinoSchema(17, 4, 2) = 3
      BinoSchema(17, 4, 3) = 8 : BinoSchema(17, 4, 4) = 6 : BinoSchema(17, 4, 5) = 9
      BinoSchema(17, 5, 0) = 125 : BinoSchema(17, 5, 1) = 8 : BinoSchema(17, 5, 2) = 6
      BinoSchema(17, 5, 3) = 5 : BinoSchema(17, 5, 4) = 9 : BinoSchema(17, 5, 5) = 3
      BinoSchema(17, 6, 0) = 255 : BinoSchema(17, 6, 1) = 255 : BinoSchema(17, 6, 2) = 255
      BinoSchema(17, 6, 3) = 255 : BinoSchema(17, 6, 4) = 255 : BinoSchema(17, 6, 5) = 255

      BinoSchema(18, 0, 0) = 50 : BinoSchema(18, 0, 1) = 6 : BinoSchema(18, 0, 2) = 3
      BinoSchema(18, 0, 3) = 8 : BinoSchema(18, 0, 4) = 9 : BinoSchema(18, 0, 5) = 5
      BinoSchema(18, 1, 0) = 63 : BinoSchema(18, 1, 1) = 3 : BinoSchema(18, 1, 2) = 9
      BinoSchema(18, 1, 3) = 5 : BinoSchema(18, 1, 4) = 8 : BinoSchema(18, 1, 5) = 6
      BinoSchema(18, 2, 0) = 70 : BinoSchema(18, 2, 1) = 8 : BinoSchema(18, 2, 2) = 6
      BinoSchema(18, 2, 3) = 9 : BinoSchema(18, 2, 4) = 5 : BinoSchema(18, 2, 5) = 3
      BinoSchema(18, 3, 0) = 80 : BinoSchema(18, 3, 1) = 9 : BinoSchema(18, 3, 2) = 5
      BinoSchema(18, 3, 3) = 3 : BinoSchema(18, 3, 4) = 6 : BinoSchema(18, 3, 5) = 8
      BinoSchema(18, 4, 0) = 100 : BinoSchema(18, 4, 1) = 8 : BinoSchema(18, 4, 2) = 3
      BinoSchema(18, 4, 3) = 6 : BinoSchema(18, 4, 4) = 5 : BinoSchema(18, 4, 5) = 9
      BinoSchema(18, 5, 0) = 125 : BinoSchema(18, 5, 1) = 5 : BinoSchema(18, 5, 2) = 8
      BinoSchema(18, 5, 3) = 9 : BinoSchema(18, 5, 4) = 3 : BinoSchema(18, 5, 5) = 6
      BinoSchema(18, 6, 0) = 255 : BinoSchema(18, 6, 1) = 255 : BinoSchema(18, 6, 2) = 255
      BinoSchema(18, 6, 3) = 255 : BinoSchema(18, 6, 4) = 255 : BinoSchema(18, 6, 5) = 255

      BinoSchema(19, 0, 0) = 50 : BinoSchema(19, 0, 1) = 3 : BinoSchema(19, 0, 2) = 6
      BinoSchema(19, 0, 3) = 9 : BinoSchema(19, 0, 4) = 5 : BinoSchema(19, 0, 5) = 8
      BinoSchema(19, 1, 0) = 63 : BinoSchema(19, 1, 1) = 6 : BinoSchema(19, 1, 2) = 5
      BinoSchema(19, 1, 3) = 9 : BinoSchema(19, 1, 4) = 8 : BinoSchema(19, 1, 5) = 3
      BinoSchema(19, 2, 0) = 70 : BinoSchema(19, 2, 1) = 9 : BinoSchema(19, 2, 2) = 8
      BinoSchema(19, 2, 3) = 5 : BinoSchema(19, 2, 4) = 6 : BinoSchema(19, 2, 5) = 3
      BinoSchema(19, 3, 0) = 80 : BinoSchema(19, 3, 1) = 5 : BinoSchema(19, 3, 2) = 3
      BinoSchema(19, 3, 3) = 8 : BinoSchema(19, 3, 4) = 9 : BinoSchema(19, 3, 5) = 6
      BinoSchema(19, 4, 0) = 100 : BinoSchema(19, 4, 1) = 8 : BinoSchema(19, 4, 2) = 9
      BinoSchema(19, 4, 3) = 6 : BinoSchema(19, 4, 4) = 3 : BinoSchema(19, 4, 5) = 5
      BinoSchema(19, 5, 0) = 125 : BinoSchema(19, 5, 1) = 6 : BinoSchema(19, 5, 2) = 8
      BinoSchema(19, 5, 3) = 3 : BinoSchema(19, 5, 4) = 5 : BinoSchema(19, 5, 5) = 9
      BinoSchema(19, 6, 0) = 255 : BinoSchema(19, 6, 1) = 255 : BinoSchema(19, 6, 2) = 255
      BinoSchema(19, 6, 3) = 255 : BinoSchema(19, 6, 4) = 255 : BinoSchema(19, 6, 5) = 255

      ' Phoriags and BinoSchema name the same array from here on; Phoriags is the name used by all
      ' the lookups below.
      Phoriags = BinoSchema

      ' Records are read from offsets 151 to 255, so a shorter buffer skips all decoding and the
      ' function returns an empty string.
      If Temp.Length >= 256 Then
         bX2 = 0
         ' With step 7 the record starts are 151, 158, ... 249, which gives 15 record slots; 249 +
         ' 6 = 255 is the last byte read.
         For i = 151 To 255 Step 7
            Line(bX2) = Temp(i + 0) >> 3
            Ist(bX2) = (Temp(i + 0) And 7) >> 1
            ' Second record byte is the position, which becomes the row index into bField and the
            ' value shown via Bino3Pos2Entf.
            bIst(bX2) = Temp(i + 1)

            ' Line, Ist and bIst were written at bX2 before this check, so an invalid record's
            ' values are simply overwritten by the next valid one because bX2 does not advance.
            If ((Temp(i) And 1) = 1) Then
               ' Bytes 2 to 6 of the record are grid columns 0 to 4. Each pass shifts the byte
               ' right before testing bit 0, so bits 1 to 7 are read in order and bit 0 is never
               ' used; bit 1 lands in row 6 and bit 7 in row 0.
               For j = 0 To 6 Step 1
                  For k = 0 To 4 Step 1
                     dnX = i + k + 2
                     Temp(dnX) = (Temp(dnX) >> 1)
                     If (Temp(dnX) And 1) = 1 Then
                        b1Field(bX2, 6 - j, k) = True
                     Else
                        b1Field(bX2, 6 - j, k) = False
                     End If

                  Next

               Next

               ' bX2 ends as the number of valid records and bounds all later record loops.
               bX2 += 1

            End If
         Next

         'delete previous contents
         For i = 0 To 255
            For s = 0 To 3
               bField(i, s) = 255
            Next
         Next

         ' Result?
         For i = 0 To bX2 - 1
            zBuffer = Ist(i)
            zBuf1 = bIst(i)
            bY1 = Line(i)
            ' Scoring starts in the group of row 0; for lines whose row 0 is group 255 this dummy
            ' group is skipped later because it has no cells or its ratio is never taken.
            dWert = Phoriags(bY1, 0, 0)
            DMAX = 0
            bX1 = 0
            For j = 0 To 7 Step 1
               For z = 0 To 4 Step 1
                  x = j
                  If j = 7 Then
                     x = 6
                     sign = 255
                  Else
                     sign = Phoriags(bY1, x, 0)
                  End If
                  ' Same group as before: count each existing cell and each set bit; cells with
                  ' code 255 are not part of the test and are ignored.
                  If sign = dWert Then
                     If (Phoriags(bY1, x, z + 1) < 255 And j < 7) Then
                        DMAX += 1
                        If b1Field(i, x, z) Then
                           bX1 += 1
                        End If
                     End If
                  Else
                     If DMAX > 0 Then
                        sing = bX1
                        sing /= DMAX
                     Else
                        sing = 0
                     End If
                     ' A group that reaches 60% replaces the stored value when that is empty or
                     ' lower, so bField ends with the highest passed group, also across several
                     ' records for the same position and column.
                     If sing >= 0.6 Then
                        If (bField(zBuf1, zBuffer) < dWert) Or (bField(zBuf1, zBuffer) = 255) Then
                           bField(zBuf1, zBuffer) = dWert
                        End If
                     ElseIf sing > 0.0 AndAlso bField(zBuf1, zBuffer) = 255 Then
                        bField(zBuf1, zBuffer) = dWert - 1
                     End If

                     ' The cell at the current row and column already belongs to the new group, so
                     ' it is counted here as the first cell of that group instead of being lost.
                     DMAX = 0
                     bX1 = 0
                     If (Phoriags(bY1, x, z + 1) < 255 And j < 7) Then
                        DMAX = 1
                        If b1Field(i, x, z) Then
                           bX1 += 1
                        End If
                     End If
                     ' From here on the rows are compared with the new group value; at j = 7 this
                     ' is 255, which no later comparison uses.
                     dWert = sign
                  End If

               Next
            Next
         Next

         PhorieNum = 0
         StereoNum = 0

         For i = 0 To bX2 - 1
            ' Both markers are reset for each record, and a record's position is fixed, so each
            ' record with at least one set bit opens exactly one new entry; a set bit on a
            ' position with code 255 opens the entry without changing its result.
            noldd = -1
            nold = -1
            bY1 = Line(i)
            Select Case bY1
               ' Stereo: the codes of the set cells are summed, with 249 worth 1, 250 worth 2 and
               ' 251 worth 4.
               Case 8
                  For j = 0 To 6 Step 1
                     For k = 0 To 4 Step 1
                        If (b1Field(i, j, k)) Then
                           npos = bIst(i)
                           If (nold <> npos) Then
                              nold = npos
                              StereoNum = StereoNum + 1
                              StereoRes(StereoNum) = 0
                           End If
                           StereoVal(StereoNum) = bIst(i)
                           ' Cells are visited row 5 then row 6, left to right, so the order is
                           ' 249, 251, 250, 248; the 248 cell comes last and clears any sum when
                           ' set.
                           Select Case Phoriags(bY1, j, k + 1)

                              Case 248
                                 StereoRes(StereoNum) = 0
                              Case 249
                                 StereoRes(StereoNum) = StereoRes(StereoNum) + 1
                              Case 250
                                 StereoRes(StereoNum) = StereoRes(StereoNum) + 2
                              Case 251
                                 StereoRes(StereoNum) = StereoRes(StereoNum) + 4
                           End Select
                        End If
                     Next
                  Next
                  ' Only the entry this record just opened is mapped; nold = -1 means no entry was
                  ' opened and makes the loop empty. Mapping an older entry again would turn an
                  ' already mapped 60 into 1.
                  For j = If(nold = -1, StereoNum + 1, StereoNum) To StereoNum
                     ' The sum becomes the displayed code: 1 (249 only) gives 60, 3 (249 and 250)
                     ' gives 16, 7 (all three) gives 8, 0 stays 0, and any other combination
                     ' becomes 1, which is reported as contradictory.
                     Select Case StereoRes(j)
                        Case 0
                           StereoRes(j) = 0
                        Case 1
                           StereoRes(j) = 60
                        Case 3
                           StereoRes(j) = 16
                        Case 7
                           StereoRes(j) = 8
                        Case Else
                           StereoRes(j) = 1
                     End Select
                  Next

               ' Phorie: one entry per record with any set bit. Its result starts at 0 from ReDim
               ' and is changed only by the two coded cells.
               Case 9
                  For j = 0 To 6 Step 1
                     For k = 0 To 4 Step 1
                        If (b1Field(i, j, k)) Then
                           npos1 = bIst(i)
                           If (noldd <> npos1) Then
                              noldd = npos1
                              PhorieNum = PhorieNum + 1
                           End If
                           PhorieVal(PhorieNum) = bIst(i)
                           ' 252 is visited before 253 in the same row, so when both are set the
                           ' 253 result of 0 is the one kept.
                           Select Case Phoriags(bY1, j, k + 1)
                              Case 252
                                 PhorieRes(PhorieNum) = 1
                              Case 253
                                 PhorieRes(PhorieNum) = 0
                           End Select
                        End If
                     Next
                  Next
               ' Ishihara: every set cell with a right-answer code adds to both counters, a set
               ' cell with another code adds only to the total, and unset cells count nowhere.
               Case 11, 12, 13, 14
                  For j = 0 To 6 Step 1
                     For k = 0 To 4 Step 1
                        Select Case Phoriags(bY1, j, k + 1)
                           Case 200, 202, 203, 204
                              If (b1Field(i, j, k)) Then
                                 IshiRes = IshiRes + 1
                                 IshiMax = IshiMax + 1
                              End If
                           Case 201, 205, 254
                              If (b1Field(i, j, k)) Then
                                 IshiMax = IshiMax + 1
                              End If
                        End Select

                     Next
                  Next
            End Select

         Next

         ' One report line per position that has any value in columns 0 to 2; 765 = 3 × 255 means
         ' all three are empty. Column 3 is not read here, so values stored under Ist 3 never
         ' appear.
         For i = 0 To 255
            R = bField(i, 0)
            R += bField(i, 1)
            R += bField(i, 2)
            If R <> 765 Then
               If strT = "" Then
                  ' The header is added only before the first position line, so a report without
                  ' Visus values has no header.
                  strT = Language.T(21600, "Visus R/L/B (Distance)") + ": " + vbNewLine
               End If
               ' Stored group values are hundredths, for example 63 prints as 0.63 and 125 as
               ' 1.25; an empty column prints nothing but keeps its slash.
               If bField(i, 0) <> 255 Then strT &= Format$(bField(i, 0) * 0.01, "##0.00")
               strT += "/"
               If bField(i, 1) <> 255 Then strT &= Format$(bField(i, 1) * 0.01, "##0.00")
               strT &= "/"
               If bField(i, 2) <> 255 Then strT &= Format$(bField(i, 2) * 0.01, "##0.00")
               ' Each line ends with the text Bino3Pos2Entf gives for the position index.
               strT += " (" + Bino3Pos2Entf(i) + ") " + vbNewLine

            End If
         Next


         ' Printed as right answers over total, for example 3/4.
         If IshiMax > 0 Then
            strT += vbNewLine + "Ishihara: " + Format$(IshiRes, "#0") + "/" + Format$(IshiMax, "##") + vbNewLine
         End If


         ' Entries print in the order the records were read. Codes 0 and 1 get fixed texts, and
         ' any other code is multiplied by 10 and followed by a double quote mark, so 60, 16 and 8
         ' show as 600", 160" and 80".
         If StereoNum > 0 Then
            strT &= vbNewLine
            For i = 1 To StereoNum
               strT += "Stereo (" + Bino3Pos2Entf(StereoVal(i)) + "): "
               Select Case StereoRes(i)
                  Case 0
                     strT += Language.T(21603, "not exists")
                  Case 1
                     strT += Language.T(21604, "Contradictory result")
                  Case Else
                     strT += Format((StereoRes(i) * 10), "####") + """"
               End Select


               strT += vbNewLine
            Next
         End If

         ' PhorieRes is only ever 0 or 1, so each entry prints one of the two texts.
         If PhorieNum > 0 Then
            strT &= vbNewLine
            For i = 1 To PhorieNum
               strT += "Phorie (" + Bino3Pos2Entf(PhorieVal(i)) + "): "
               Select Case PhorieRes(i)
                  Case 0
                     strT += Language.T(21605, "not passed")
                  Case 1
                     strT += Language.T(21606, "passed")
               End Select
               strT += vbNewLine
            Next
         End If

      End If

      ' Empty when the buffer was too short or no record produced any result; otherwise the report
      ' parts are joined with vbNewLine.
      Return strT


   End Function


End Class
