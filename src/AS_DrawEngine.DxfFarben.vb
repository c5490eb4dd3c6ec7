Imports Tao.OpenGl
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Security.Permissions

Partial Public Class AS_DrawEngine

#Region " DXF support Functions "

    ''' <summary>
    ''' Maps a drawing color index to a QbColor value. The parameter has no declared type, so it is
    ''' Object and each Case compares it at run time against an Integer constant. The result comes
    ''' only from assignments to the function name.
    ''' </summary>
    Function DXFSetQbColor(ByVal pColorIndex) As Integer

        ' There is no Case Else, so any index not listed leaves the result at the Integer default
        ' of 0. That includes negatives, values above 255, and the unlisted runs 80 to 89 and 180
        ' to 189. A Nothing argument compares equal to 0 and takes the first branch. Select Case
        ' runs only the first clause that matches, so a second Case for an index already listed
        ' would never be reached.
        Select Case pColorIndex
            ' Indexes 0 to 9 give the base colors one to one, and both 0 and 7 give Black.
            Case 0
                ' Because pColorIndex is Object, a Double such as 7.5 matches no Case and returns
                ' 0, while 7.0 compares equal to the Integer 7 and gives Black.
                DXFSetQbColor = QbColor.Black
            Case 1
                DXFSetQbColor = QbColor.Red
            Case 2
                DXFSetQbColor = QbColor.Yellow
            Case 3
                DXFSetQbColor = QbColor.Green
            Case 4
                DXFSetQbColor = QbColor.Cyan
            Case 5
                DXFSetQbColor = QbColor.Blue
            Case 6
                DXFSetQbColor = QbColor.Magenta
            Case 7
                DXFSetQbColor = QbColor.Black
            Case 8
                ' Indexes 8 and 9 are the only ones below 10 that give gray shades, DarkGray and
                ' Gray in that order.
                DXFSetQbColor = QbColor.DarkGray
            Case 9
                DXFSetQbColor = QbColor.Gray

            ' From 10 upward the indexes run in blocks of ten by hue. A last digit of 0 or 1
            ' mostly gives the bright color, most even digits give a dark shade, and most odd
            ' digits from 3 up give DarkGray or Gray. For example, 24 gives DarkRed and 25 gives
            ' DarkGray. Several entries break this pattern, so read each Case rather than working
            ' the result out from the last digit.
            Case 10
                ' Index 10 gives Red, but 11 gives Magenta rather than Red, so the bright slots of
                ' this first block split across two hues.
                DXFSetQbColor = QbColor.Red
            Case 11
                DXFSetQbColor = QbColor.Magenta
            Case 12
                DXFSetQbColor = QbColor.DarkRed

            ' Index 13 also gives Magenta, not the gray that a last digit of 3 gives in most other
            ' blocks. Index 23, for example, gives Gray.
            Case 13
                DXFSetQbColor = QbColor.Magenta
            Case 14
                DXFSetQbColor = QbColor.DarkRed
            Case 15
                DXFSetQbColor = QbColor.DarkGray

            Case 16
                DXFSetQbColor = QbColor.DarkRed
            Case 17
                DXFSetQbColor = QbColor.DarkGray
            Case 18
                DXFSetQbColor = QbColor.DarkRed
            Case 19
                DXFSetQbColor = QbColor.DarkGray
            ' The block from 20 to 29 opens with DarkBlue at 20 and White at 21 rather than a red.
            ' Only from 22 does it return to the DarkRed and DarkGray alternation.
            Case 20
                DXFSetQbColor = QbColor.DarkBlue
            Case 21
                DXFSetQbColor = QbColor.White
            Case 22
                DXFSetQbColor = QbColor.DarkRed
            Case 23
                DXFSetQbColor = QbColor.Gray
            Case 24
                DXFSetQbColor = QbColor.DarkRed
            Case 25
                DXFSetQbColor = QbColor.DarkGray
            Case 26
                DXFSetQbColor = QbColor.DarkRed

            Case 27
                DXFSetQbColor = QbColor.DarkGray

            Case 28
                DXFSetQbColor = QbColor.DarkRed

            Case 29
                DXFSetQbColor = QbColor.DarkGray


            ' Indexes 30 to 59 hold the yellow hues, with DarkYellow on most of the darker even
            ' indexes and DarkGray on most odd ones from 5 up.
            Case 30
                ' In the yellow blocks, a last digit of 0 or 1 gives Yellow and a last digit of 3
                ' gives Gray, at 33, 43 and 53 alike.
                DXFSetQbColor = QbColor.Yellow
            Case 31
                DXFSetQbColor = QbColor.Yellow
            Case 32
                DXFSetQbColor = QbColor.DarkYellow
            Case 33
                DXFSetQbColor = QbColor.Gray
            Case 34
                DXFSetQbColor = QbColor.DarkYellow
            Case 35
                DXFSetQbColor = QbColor.DarkGray
            ' Index 36 gives DarkRed, the only red inside the yellow range. Indexes 46 and 56 give
            ' DarkYellow at the same position.
            Case 36
                DXFSetQbColor = QbColor.DarkRed

            Case 37
                DXFSetQbColor = QbColor.DarkGray
            Case 38
                DXFSetQbColor = QbColor.DarkYellow
            Case 39
                DXFSetQbColor = QbColor.DarkGray
            Case 40
                DXFSetQbColor = QbColor.Yellow
            Case 41
                DXFSetQbColor = QbColor.Yellow
            Case 42
                DXFSetQbColor = QbColor.DarkYellow

            Case 43
                DXFSetQbColor = QbColor.Gray

            Case 44
                DXFSetQbColor = QbColor.DarkYellow

            Case 45
                DXFSetQbColor = QbColor.DarkGray


            Case 46
                DXFSetQbColor = QbColor.DarkYellow
            Case 47
                DXFSetQbColor = QbColor.DarkGray
            Case 48
                DXFSetQbColor = QbColor.DarkYellow
            Case 49
                DXFSetQbColor = QbColor.DarkGray
            Case 50
                DXFSetQbColor = QbColor.Yellow
            Case 51
                DXFSetQbColor = QbColor.Yellow
            Case 52
                DXFSetQbColor = QbColor.DarkYellow

            Case 53
                DXFSetQbColor = QbColor.Gray
            Case 54
                DXFSetQbColor = QbColor.DarkYellow
            Case 55
                DXFSetQbColor = QbColor.DarkGray
            Case 56
                DXFSetQbColor = QbColor.DarkYellow
            Case 57
                DXFSetQbColor = QbColor.DarkGray
            Case 58
                DXFSetQbColor = QbColor.DarkYellow
            Case 59
                DXFSetQbColor = QbColor.DarkGray

            ' Indexes 60 to 79 hold the greens, with DarkGreen on the darker even indexes. Index
            ' 61 gives Yellow.
            Case 60
                ' Index 62 gives Green rather than DarkGreen, so the dark green shades of this
                ' block start only at 64.
                DXFSetQbColor = QbColor.Green
            Case 61
                DXFSetQbColor = QbColor.Yellow
            Case 62
                DXFSetQbColor = QbColor.Green
            Case 63
                DXFSetQbColor = QbColor.Gray


            Case 64
                DXFSetQbColor = QbColor.DarkGreen
            Case 65
                DXFSetQbColor = QbColor.DarkGray
            Case 66
                DXFSetQbColor = QbColor.DarkGreen
            Case 67
                DXFSetQbColor = QbColor.DarkGray

            Case 68
                DXFSetQbColor = QbColor.DarkGreen
            Case 69
                DXFSetQbColor = QbColor.DarkGray
            ' Indexes 70 and 71 both give Green, the same pairing that 90 and 91 and 110 and 111
            ' use.
            Case 70
                DXFSetQbColor = QbColor.Green
            Case 71
                DXFSetQbColor = QbColor.Green
            Case 72
                DXFSetQbColor = QbColor.DarkGreen
            Case 73
                DXFSetQbColor = QbColor.DarkGray
            Case 74
                DXFSetQbColor = QbColor.DarkGreen
            Case 75
                DXFSetQbColor = QbColor.DarkGray

            Case 76
                DXFSetQbColor = QbColor.DarkGreen
            Case 77
                DXFSetQbColor = QbColor.DarkGray
            Case 78
                DXFSetQbColor = QbColor.DarkGreen
            Case 79
                DXFSetQbColor = QbColor.DarkGray

            ' Indexes 80 to 89 have no Case, so they return 0 and not a green.
            Case 90
                DXFSetQbColor = QbColor.Green
            Case 91
                DXFSetQbColor = QbColor.Green
            Case 92
                DXFSetQbColor = QbColor.DarkGreen
            Case 93
                DXFSetQbColor = QbColor.DarkGray
            Case 94
                DXFSetQbColor = QbColor.DarkGreen
            Case 95
                DXFSetQbColor = QbColor.DarkGray

            Case 96
                DXFSetQbColor = QbColor.DarkGreen
            Case 97
                DXFSetQbColor = QbColor.DarkGray
            Case 98
                DXFSetQbColor = QbColor.DarkGreen
            Case 99
                DXFSetQbColor = QbColor.DarkGray


            ' Indexes 100 to 102 all give Green, and 103 gives Gray rather than DarkGray.
            Case 100
                DXFSetQbColor = QbColor.Green
            Case 101
                DXFSetQbColor = QbColor.Green
            Case 102
                DXFSetQbColor = QbColor.Green
            Case 103
                DXFSetQbColor = QbColor.Gray

            ' Apart from 109 to 111 and 113, the indexes 104 to 119 alternate DarkGreen on even
            ' and DarkGray on odd last digits.
            Case 104
                DXFSetQbColor = QbColor.DarkGreen
            Case 105
                DXFSetQbColor = QbColor.DarkGray
            Case 106
                DXFSetQbColor = QbColor.DarkGreen
            Case 107
                DXFSetQbColor = QbColor.DarkGray


            Case 108

                DXFSetQbColor = QbColor.DarkGreen

            ' Index 109 gives Blue, the only blue among the green indexes 60 to 119.
            Case 109
                DXFSetQbColor = QbColor.Blue
            Case 110
                DXFSetQbColor = QbColor.Green
            Case 111
                DXFSetQbColor = QbColor.Green

            Case 112
                DXFSetQbColor = QbColor.DarkGreen
            Case 113
                DXFSetQbColor = QbColor.Gray

            Case 114
                DXFSetQbColor = QbColor.DarkGreen
            Case 115
                DXFSetQbColor = QbColor.DarkGray
            Case 116
                DXFSetQbColor = QbColor.DarkGreen
            Case 117
                DXFSetQbColor = QbColor.DarkGray

            Case 118
                DXFSetQbColor = QbColor.DarkGreen

            Case 119
                DXFSetQbColor = QbColor.DarkGray


            ' Indexes 120 to 139 run from Cyan toward DarkCyan, with a few Blue, DarkGreen and
            ' Black entries mixed in.
            Case 120
                DXFSetQbColor = QbColor.Cyan
            Case 121
                DXFSetQbColor = QbColor.Cyan
            ' Indexes 122 to 124 give DarkCyan three in a row, so 123 does not give a gray as a
            ' last digit of 3 does elsewhere.
            Case 122
                DXFSetQbColor = QbColor.DarkCyan
            Case 123
                DXFSetQbColor = QbColor.DarkCyan

            Case 124
                DXFSetQbColor = QbColor.DarkCyan
            Case 125
                DXFSetQbColor = QbColor.Gray
            ' Index 126 gives DarkGreen, while 125 gives Gray. In this block the lighter gray sits
            ' on a last digit of 5, not 3.
            Case 126
                DXFSetQbColor = QbColor.DarkGreen
            Case 127
                DXFSetQbColor = QbColor.DarkGray

            Case 128
                DXFSetQbColor = QbColor.DarkCyan
            Case 129
                DXFSetQbColor = QbColor.Blue

            Case 130
                DXFSetQbColor = QbColor.Cyan
            Case 131
                DXFSetQbColor = QbColor.Cyan
            ' Index 132 gives Black, and 133 and 134 give Cyan, so this block reaches DarkCyan
            ' only at 136.
            Case 132
                DXFSetQbColor = QbColor.Black
            Case 133
                DXFSetQbColor = QbColor.Cyan

            Case 134
                DXFSetQbColor = QbColor.Cyan
            Case 135
                DXFSetQbColor = QbColor.DarkGray

            Case 136
                DXFSetQbColor = QbColor.DarkCyan
            Case 137
                DXFSetQbColor = QbColor.DarkGray
            Case 138
                DXFSetQbColor = QbColor.DarkCyan
            Case 139
                DXFSetQbColor = QbColor.DarkGray

            ' Indexes 140 to 179 hold the blues, mixing Blue, Cyan and DarkBlue, with DarkGray or
            ' Gray on most odd indexes.
            Case 140
                ' Indexes 140 and 141 give Cyan and 142 gives Blue. Unlike the other blue blocks,
                ' 143 gives DarkGray rather than Gray.
                DXFSetQbColor = QbColor.Cyan
            Case 141
                DXFSetQbColor = QbColor.Cyan
            Case 142
                DXFSetQbColor = QbColor.Blue
            Case 143
                DXFSetQbColor = QbColor.DarkGray

            ' Indexes 144 to 149 alternate DarkBlue and DarkGray. In the next block, 152 and 154
            ' stay Blue before DarkBlue returns at 156.
            Case 144
                DXFSetQbColor = QbColor.DarkBlue
            Case 145
                DXFSetQbColor = QbColor.DarkGray
            Case 146
                DXFSetQbColor = QbColor.DarkBlue
            Case 147
                DXFSetQbColor = QbColor.DarkGray

            Case 148
                DXFSetQbColor = QbColor.DarkBlue
            Case 149
                DXFSetQbColor = QbColor.DarkGray
            ' From 150 to 171, a last digit of 0 gives Blue and a last digit of 1 gives Cyan.
            ' Examples are 160 and 161, and 170 and 171.
            Case 150
                DXFSetQbColor = QbColor.Blue
            Case 151
                DXFSetQbColor = QbColor.Cyan

            Case 152
                DXFSetQbColor = QbColor.Blue
            Case 153
                DXFSetQbColor = QbColor.Gray
            Case 154
                DXFSetQbColor = QbColor.Blue
            Case 155
                DXFSetQbColor = QbColor.DarkGray

            Case 156
                DXFSetQbColor = QbColor.DarkBlue
            Case 157
                DXFSetQbColor = QbColor.DarkGray
            Case 158
                DXFSetQbColor = QbColor.DarkBlue
            Case 159
                DXFSetQbColor = QbColor.DarkGray

            Case 160
                DXFSetQbColor = QbColor.Blue
            Case 161
                DXFSetQbColor = QbColor.Cyan

            Case 162
                DXFSetQbColor = QbColor.Blue
            Case 163
                DXFSetQbColor = QbColor.Gray
            Case 164
                DXFSetQbColor = QbColor.DarkBlue
            ' Index 165 gives Gray, where the neighbouring blocks give DarkGray at 155 and 175.
            Case 165
                DXFSetQbColor = QbColor.Gray

            Case 166
                DXFSetQbColor = QbColor.DarkBlue
            Case 167
                DXFSetQbColor = QbColor.DarkGray
            Case 168
                DXFSetQbColor = QbColor.DarkBlue
            Case 169
                DXFSetQbColor = QbColor.DarkGray

            Case 170
                DXFSetQbColor = QbColor.Blue
            Case 171
                DXFSetQbColor = QbColor.Cyan
            Case 172
                DXFSetQbColor = QbColor.DarkBlue
            Case 173
                DXFSetQbColor = QbColor.Gray

            Case 174
                DXFSetQbColor = QbColor.DarkBlue
            Case 175
                DXFSetQbColor = QbColor.DarkGray
            Case 176
                DXFSetQbColor = QbColor.DarkBlue
            Case 177
                DXFSetQbColor = QbColor.DarkGray

            Case 178
                DXFSetQbColor = QbColor.DarkBlue
            Case 179
                DXFSetQbColor = QbColor.DarkGray

            ' Indexes 180 to 189 have no Case, so they return 0 and not a blue.
            Case 190
                ' After the gap from 180 to 189, this block opens with Magenta at 190 and 191 but
                ' then turns to Blue and DarkBlue. Index 195 gives DarkBlue rather than a gray.
                DXFSetQbColor = QbColor.Magenta
            Case 191
                DXFSetQbColor = QbColor.Magenta

            Case 192
                DXFSetQbColor = QbColor.Blue
            Case 193
                DXFSetQbColor = QbColor.Gray
            Case 194
                DXFSetQbColor = QbColor.DarkBlue
            Case 195
                DXFSetQbColor = QbColor.DarkBlue
            Case 196
                DXFSetQbColor = QbColor.DarkBlue
            Case 197
                DXFSetQbColor = QbColor.DarkGray
            Case 198
                DXFSetQbColor = QbColor.DarkBlue
            Case 199
                DXFSetQbColor = QbColor.DarkGray

            ' From 200 to 239, a last digit of 0 or 1 gives Magenta and the even digits from 2
            ' give DarkMagenta. Most odd digits give DarkGray, but 203 gives Gray.
            Case 200
                DXFSetQbColor = QbColor.Magenta
            Case 201
                DXFSetQbColor = QbColor.Magenta
            Case 202
                DXFSetQbColor = QbColor.DarkMagenta
            Case 203
                DXFSetQbColor = QbColor.Gray
            Case 204
                DXFSetQbColor = QbColor.DarkMagenta
            Case 205
                DXFSetQbColor = QbColor.DarkGray

            Case 206
                DXFSetQbColor = QbColor.DarkMagenta
            Case 207
                DXFSetQbColor = QbColor.DarkGray
            Case 208
                DXFSetQbColor = QbColor.DarkMagenta
            Case 209
                DXFSetQbColor = QbColor.DarkGray

            Case 210
                DXFSetQbColor = QbColor.Magenta
            Case 211
                DXFSetQbColor = QbColor.Magenta
            Case 212
                DXFSetQbColor = QbColor.DarkMagenta
            ' Indexes 213 and 223 give Magenta rather than a gray, while 233 returns to DarkGray.
            Case 213
                DXFSetQbColor = QbColor.Magenta

            Case 214
                DXFSetQbColor = QbColor.DarkMagenta
            Case 215
                DXFSetQbColor = QbColor.DarkGray

            Case 216
                DXFSetQbColor = QbColor.DarkMagenta
            Case 217
                DXFSetQbColor = QbColor.DarkGray

            Case 218
                DXFSetQbColor = QbColor.DarkMagenta
            ' Index 219 gives DarkYellow, the only DarkYellow above index 59.
            Case 219
                DXFSetQbColor = QbColor.DarkYellow

            Case 220
                DXFSetQbColor = QbColor.Magenta
            Case 221
                DXFSetQbColor = QbColor.Magenta

            Case 222
                DXFSetQbColor = QbColor.DarkMagenta
            Case 223
                DXFSetQbColor = QbColor.Magenta

            Case 224
                DXFSetQbColor = QbColor.DarkMagenta
            Case 225
                DXFSetQbColor = QbColor.DarkGray

            Case 226
                DXFSetQbColor = QbColor.DarkMagenta
            Case 227
                DXFSetQbColor = QbColor.DarkGray

            Case 228
                DXFSetQbColor = QbColor.DarkMagenta
            Case 229
                DXFSetQbColor = QbColor.DarkGray

            ' The block from 230 to 239 has no exceptions: Magenta at 0 and 1, then strict
            ' DarkMagenta and DarkGray alternation.
            Case 230
                DXFSetQbColor = QbColor.Magenta
            Case 231
                DXFSetQbColor = QbColor.Magenta

            Case 232
                DXFSetQbColor = QbColor.DarkMagenta
            Case 233
                DXFSetQbColor = QbColor.DarkGray

            Case 234
                DXFSetQbColor = QbColor.DarkMagenta
            Case 235
                DXFSetQbColor = QbColor.DarkGray

            Case 236
                DXFSetQbColor = QbColor.DarkMagenta
            Case 237
                DXFSetQbColor = QbColor.DarkGray

            Case 238
                DXFSetQbColor = QbColor.DarkMagenta
            Case 239
                DXFSetQbColor = QbColor.DarkGray

            ' Indexes 240 to 249 do not follow a single hue, so each one maps to its own entry.
            Case 240
                ' Indexes 240 to 244 are red shades apart from Magenta at 241. Index 243 gives
                ' DarkRed, while most odd indexes elsewhere give a gray.
                DXFSetQbColor = QbColor.Red
            Case 241
                DXFSetQbColor = QbColor.Magenta

            Case 242
                DXFSetQbColor = QbColor.DarkRed
            Case 243
                DXFSetQbColor = QbColor.DarkRed

            Case 244
                DXFSetQbColor = QbColor.DarkRed
            Case 245
                DXFSetQbColor = QbColor.DarkGray

            Case 246
                DXFSetQbColor = QbColor.DarkBlue
            Case 247
                DXFSetQbColor = QbColor.DarkGray

            Case 248
                DXFSetQbColor = QbColor.DarkMagenta
            Case 249
                DXFSetQbColor = QbColor.DarkGray

            ' Indexes 250 to 255 form a gray ramp from DarkGray up to White, except 251, which
            ' gives Black.
            Case 250
                ' Indexes 250 and 252 both give DarkGray, and 253 and 254 both give Gray. The ramp
                ' therefore has only two gray steps before White.
                DXFSetQbColor = QbColor.DarkGray
            Case 251
                DXFSetQbColor = QbColor.Black

            Case 252
                DXFSetQbColor = QbColor.DarkGray
            Case 253
                DXFSetQbColor = QbColor.Gray

            Case 254
                DXFSetQbColor = QbColor.Gray
            ' Index 255 is the highest one with a Case. In the face, solid, circle and arc import
            ' routines, an entity index of 256 is swapped for its layer's index. If that layer
            ' index is itself 256, it falls through here and yields 0.
            Case 255
                DXFSetQbColor = QbColor.White

        End Select

    End Function

#End Region


End Class
