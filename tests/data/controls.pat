; Hatch patterns for the controls tests
*LINES45, Lines at 45 degrees
45, 0,0, 0,.125
*DASHED,Dashed horizontal lines ; dash .25, gap .125
0, 0,0, .125,.25, .25,-.125
*GRID, Dotted grid
0, 0,0, 0,.5, 0,-.25
90, 0,0, 0,.5
