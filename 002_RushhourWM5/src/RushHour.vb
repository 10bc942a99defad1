' Runs a sliding-block puzzle in a Windows Forms window: a 6 by 6 grid of two- and three-square
' cars, in which one car must be dragged out through the gap in the right side of row 2. setGame
' turns a compact puzzle string into the car array, checkMap projects the cars onto the occupancy
' grid, and recalcMinMax turns that grid into pixel drag limits for each car. The mouse handlers
' move the held car within those limits and snap it to a square on release. The Paint handler acts
' on the drawBoard, reDrawBoard and reDrawCar flags those handlers set, then tests whether the
' exit row is clear. A solved puzzle is slid off the board, timed and recorded in the game array,
' which ReadScore and writeScore mirror to a text file; many methods share class-level counters,
' so a call made inside another method's loop can change that loop's counter.
Imports System.IO


Public Class RushHour
    ''' <summary>
    ''' Relative file name, so the score file is resolved against the process's current directory;
    ''' ReadScore, writeScore and the delete-scores menu all use it.
    ''' </summary>
    Public Const scoreFile As String = "RushHour_score.txt"
    ''' <summary>
    ''' writeScore writes the whole score text here first, then replaces the score file with a copy
    ''' of it and deletes this file.
    ''' </summary>
    Public Const tempFile As String = "RushHour_Temp.txt"
    ''' <summary>
    ''' Highest index of the game array, which therefore holds maxGame + 1 records; setGame only has
    ''' puzzle strings for indices 0 to 239, while the score loops run over every record.
    ''' </summary>
    Public Const maxGame As Integer = 241
    ''' <summary>
    ''' ReadScore compares this with the tail of the score file's version line and deletes a file
    ''' written with a different value, so changing it discards saved scores.
    ''' </summary>
    Public Const version As String = "4.4"
    Public Const VersionDate As String = "29 Sept 2008"
    Public Const credits As String = "Special thanks to Mia Jansen for developing set 5 & 6"

    ''' <summary>
    ''' Side of one grid square in pixels; SetSizes recomputes it from the window on each full
    ''' redraw, and every car position, limit and drag snap is a multiple of it offset by X0 or Y0.
    ''' </summary>
    Private boxsize As Integer = 35
    ''' <summary>
    ''' Pixel origin of the grid's top-left square; a car's column is (xPos - X0) / boxsize, and its
    ''' row is the same with Y0.
    ''' </summary>
    Private X0 As Integer = 10
    Private Y0 As Integer = 30
    ''' <summary>
    ''' Extra horizontal offset used only by writeGameStatus; SetSizes makes it 2 * boxsize in
    ''' landscape and 0 in portrait, which also switches on the extra text line below the board.
    ''' </summary>
    Private Xsq As Integer = 0

    ''' <summary>
    ''' Seconds from DateAndTime.Timer taken at the first press on the board; the win branch in
    ''' Paint stores endTime - startTime as the solving time.
    ''' </summary>
    Private startTime As Double
    Private endTime As Double
    ''' <summary>
    ''' Cleared on each full redraw so that the next MouseDown on the board restarts the clock.
    ''' </summary>
    Private started As Boolean

    ''' <summary>
    ''' Region passed to Invalidate after a car is pressed or dragged; during a drag it spans both
    ''' the last painted and the new position, so the pixels the car leaves are repainted too.
    ''' </summary>
    Private RcDraw As Rectangle
    ''' <summary>
    ''' Scratch fields shared by checkMap, freePath, MouseDown and MouseUp: a and b hold a car's
    ''' column and row, c its length.
    ''' </summary>
    Public a As Integer
    Public b As Integer
    Public c As Integer

    ''' <summary>
    ''' Also shared: i, j, k and cnt serve as loop counters in several methods and l as a car length
    ''' in the exit tests, so a method looping on one of them must not call another that loops on
    ''' the same one.
    ''' </summary>
    Public l As Integer
    Public i As Integer
    Public j As Integer
    Public k As Integer
    Public cnt As Integer
    ''' <summary>
    ''' Copies of the two selector values, taken on each full redraw.
    ''' </summary>
    Public selectedCardSet As Integer
    Public selectedGame As Integer

    ''' <summary>
    ''' Pointer position at MouseDown; drag offsets are measured from it, not from the previous
    ''' move.
    ''' </summary>
    Public posX As Integer
    Public posY As Integer

    ''' <summary>
    ''' Car's pixel position when pressed; MouseMove adds the drag to it, MouseUp snaps from it, and
    ''' Paint compares it with the current position to find the vacated squares.
    ''' </summary>
    Public prevCarX As Integer
    Public prevCarY As Integer
    ''' <summary>
    ''' Position at which the dragged car was last painted, used to size RcDraw so that the area it
    ''' leaves is included.
    ''' </summary>
    Public lastCarX As Integer
    Public lastCarY As Integer

    ''' <summary>
    ''' Grid column and row of the pressed car, where Paint's reDrawCar branch starts erasing.
    ''' </summary>
    Public prevCarA As Integer
    Public prevCarB As Integer
    ''' <summary>
    ''' Paint handles these flags in order: drawBoard reloads sizes, scores and the selected puzzle
    ''' from scratch, reDrawBoard repaints board and cars at their current positions, and reDrawCar
    ''' repaints only car reDrawCarNr; each flag is cleared once handled.
    ''' </summary>
    Public drawBoard As Boolean = True
    Public reDrawBoard As Boolean = False
    Public reDrawCar As Boolean = False
    Public reDrawCarNr As Integer
    ''' <summary>
    ''' Index of the car held during a drag, or -1 when none is held; MouseUp resets it.
    ''' </summary>
    Public carNr As Integer
    ''' <summary>
    ''' Pixel offset of the latest drag move from the press point along the car's axis; MouseMove
    ''' zeroes both at each move and sets only the one for the held car's axis, and MouseUp snaps
    ''' whichever is nonzero.
    ''' </summary>
    Public dragX As Integer = 0
    Public dragY As Integer = 0
    ''' <summary>
    ''' Grid square under the press point; Paint declares locals of the same names, which hide these
    ''' there.
    ''' </summary>
    Public fieldX As Integer = 0
    Public fieldY As Integer = 0

    Public movesCount As Integer = 0
    Public movesCountTG As Integer = 0
    ''' <summary>
    ''' True between press and release; while it is set, freePath returns False and Paint skips both
    ''' exit animations.
    ''' </summary>
    Public mouse As Boolean = False

    ''' <summary>
    ''' Index of the car that must leave through row 2, the first X, W or Y car in the puzzle
    ''' string, or -1 until setGame finds one.
    ''' </summary>
    Public redCarNr As Integer
    ''' <summary>
    ''' Index of a second car that may also slide out of row 2; setGame sets it, and freePathZ and
    ''' Paint only use it when it is greater than 0.
    ''' </summary>
    Public ZCarNr As Integer
    Public YcarNr As Integer
    Public WcarNr As Integer

    ''' <summary>
    ''' Line feed followed by carriage return, used to break lines in message boxes.
    ''' </summary>
    Public nl As String = Chr(10) & Chr(13)

    ''' <summary>
    ''' One car: xPos and yPos are its top-left corner in pixels, dir 2 means horizontal and 1
    ''' vertical, and min and max are pixel limits filled by recalcMinMax, min for its near edge and
    ''' max for its far edge along its axis.
    ''' </summary>
    Public Structure RHcar
        Dim type As Char
        Dim nr As Integer
        Dim color As Color
        Dim length As Integer
        Dim xPos As Integer
        Dim yPos As Integer
        Dim max As Integer
        Dim min As Integer
        Dim dir As Integer
        Dim selected As Boolean
    End Structure


    ''' <summary>
    ''' Car slots 0 to 20; setGame fills 0 to amount - 1, and every loop over the cars stops at
    ''' amount - 1, so slots past that are not visited.
    ''' </summary>
    Public car(20) As RHcar

    ''' <summary>
    ''' One puzzle's record: Won, wonDateTime and wonTime are saved by writeScore, while ReqMoves
    ''' and the level fields come from setGame.
    ''' </summary>
    Public Structure RHgame
        Dim Nr As Integer
        Dim cardSet As Integer
        Dim card As Integer
        Dim Won As Boolean
        Dim wonDateTime As String
        Dim wonTime As String
        Dim Moves As Integer
        Dim ReqMoves As Integer
        Dim Level As Char
        Dim levelDesc As String
        Dim levelColor As Color
    End Structure
    ''' <summary>
    ''' Indexed by (card set - 1) * 40 + card - 1, so card set 2, card 5 is record 44.
    ''' </summary>
    Public game(maxGame) As RHgame
    ''' <summary>
    ''' Occupancy grid indexed (column, row): checkMap sets cells 0 to 5 to -1 for empty and 1 for
    ''' covered; the array is declared 0 to 6, so lookups one square past the board stay in range.
    ''' </summary>
    Public map(6, 6) As Integer
    ''' <summary>
    ''' Number of cars in the current puzzle.
    ''' </summary>
    Public amount As Integer
    Public level As Char
    Public minMoves As Integer
    Public maxMoves As Integer

    ''' <summary>
    ''' Starts the message loop on the form's default instance.
    ''' </summary>
    Public Shared Sub Main()
        Application.Run(RushHour)
    End Sub

    ''' <summary>
    ''' Sizes the board to the window: portrait splits the width into 7 squares and places the grid
    ''' near the top, while landscape splits the height into 8.3 squares, lowers the grid and sets
    ''' Xsq. For a window 240 pixels wide in portrait, boxsize is Int(240 / 7) = 34 and Y0 is Int(34
    ''' * 0.86) = 29.
    ''' </summary>
    Sub SetSizes()
        Dim screenWidth As Integer
        Dim screenHeight As Integer

        screenWidth = Me.Bounds.Width
        screenHeight = Me.Bounds.Height

        If screenWidth < screenHeight Then 'Portrait mode
            boxsize = Int(screenWidth / 7)
            X0 = 10
            Xsq = 0
            Y0 = Int(boxsize * 0.86)
        Else 'landscape mode
            ' For a window 240 pixels high in landscape: boxsize Int(240 / 8.3) = 28, Y0 Int(36.4)
            ' = 36, Xsq 56.
            boxsize = Int(screenHeight / 8.3)
            X0 = 10
            Y0 = Int(boxsize * 1.3)
            Xsq = 2 * boxsize
        End If
    End Sub

    ''' <summary>
    ''' Loads wins from the score file into the game array. It skips to the first line starting with
    ''' "ver" in any case and deletes the file if that line does not end with the version constant.
    ''' It then skips to "Scores:" and parses one comma-separated record per line until the end of
    ''' the stream or an "END OF FILE" line. It only sets the records it reads, so Paint clears
    ''' every record with ResetGamesWon before calling it.
    ''' </summary>
    Sub ReadScore()
        If Not File.Exists(scoreFile) Then Exit Sub

        Dim myChar As Char
        Dim myText As String

        ' Starts from a value that cannot match, so the loop below reads at least one line.
        Dim myTempStr As String = "---"
        Dim myTempVal As Integer
        Using sr As StreamReader = File.OpenText(scoreFile)
            Do While UCase(Strings.Left(myTempStr, 3)) <> "VER"
                myTempStr = sr.ReadLine()
            Loop
            ' Compares only the last Len(version) characters, so the label before the version on
            ' that line is ignored.
            If Strings.Right(myTempStr, Len(version)) <> version Then
                sr.Close()
                File.Delete(scoreFile)
                Exit Sub
            End If
            Do While myTempStr <> "Scores:"
                myTempStr = sr.ReadLine()
            Loop
            ' The first read skips the column header that writeScore puts after "Scores:"; the
            ' second reads the first record, which the loop handles before reading the next line.
            myTempStr = sr.ReadLine() 'skip comment
            myTempStr = sr.ReadLine() 'skip comment

            ' Each field below is read alike: characters are taken until the separator, leaving j
            ' one past it, and Right(len - j) then drops the field, the separator and the
            ' following space. For "5, True, 0, ..." the first pass collects "5", stops with j = 3
            ' and leaves "True, 0, ...".
            Do Until (sr.EndOfStream) Or (Strings.Left(myTempStr, 11) = "END OF FILE")
                ' get game number
                myChar = ""
                myText = ""
                j = 1
                Do Until myChar = "," Or j >= Len(myTempStr)
                    ' Mid returns the rest of the string from position j, and assigning that to a
                    ' Char keeps only its first character.
                    myChar = Mid(myTempStr, j)
                    If myChar <> "," Then myText = myText & myChar
                    j += 1
                Loop
                ' Val of the index field selects the record to fill; writeScore writes each
                ' record's array index here.
                myTempVal = Val(myText)
                myTempStr = Strings.Right(myTempStr, Len(myTempStr) - j)
                'get game found yes/no
                j = 1
                myText = ""
                myChar = ""
                Do Until myChar = "," Or j >= Len(myTempStr)
                    myChar = Mid(myTempStr, j)
                    If myChar <> "," Then myText = myText & myChar
                    j += 1
                Loop
                ' writeScore writes the Boolean as "True", and the upper-case comparison also
                ' accepts other capitalisations.
                If UCase(myText) = "TRUE" Then
                    game(myTempVal).Won = True
                Else
                    game(myTempVal).Won = False
                End If
                myTempStr = Strings.Right(myTempStr, Len(myTempStr) - j)
                'get number of moves
                j = 1
                myText = ""
                myChar = ""
                Do Until myChar = "," Or j >= Len(myTempStr)
                    myChar = Mid(myTempStr, j)
                    If myChar <> "," Then myText = myText & myChar
                    j += 1
                Loop
                game(myTempVal).Moves = Val(myText)  'Won in x moves
                myTempStr = Strings.Right(myTempStr, Len(myTempStr) - j)
                'get solved at date/time
                j = 1
                myText = ""
                myChar = ""
                Do Until myChar = "," Or j >= Len(myTempStr)
                    myChar = Mid(myTempStr, j)
                    If myChar <> "," Then myText = myText & myChar
                    j += 1
                Loop
                ' Trim removes the spaces that writeScore puts around each field.
                game(myTempVal).wonDateTime = Trim(myText)
                myTempStr = Strings.Right(myTempStr, Len(myTempStr) - j)
                'get solving time
                j = 1
                myText = ""
                myChar = ""
                ' The last field ends at "#" instead of a comma, the marker writeScore appends
                ' after the time.
                Do Until myChar = "#" Or j >= Len(myTempStr)
                    myChar = Mid(myTempStr, j)
                    If myChar <> "#" Then myText = myText & myChar
                    j += 1
                Loop
                game(myTempVal).wonTime = Trim(myText)
                ' The next line is read at the bottom so the loop condition sees it, which is how
                ' the "END OF FILE" line stops the loop.
                myTempStr = sr.ReadLine()
            Loop
        End Using

    End Sub

    ''' <summary>
    ''' Rewrites the score file from the game array: header lines including the version line
    ''' ReadScore checks, then the "Scores:" line and a column header, then one record per won game,
    ''' then "END OF FILE". Games not won are left out, so on the next load ReadScore leaves their
    ''' records as ResetGamesWon cleared them.
    ''' </summary>
    Sub writeScore()
        ' A temp file left over from an earlier run is removed before CreateText.
        If File.Exists(tempFile) Then File.Delete(tempFile)
        Dim allGamesText As String
        Using outFile As StreamWriter = File.CreateText(tempFile)
            outFile.WriteLine("RushHour game overview")
            outFile.WriteLine("------------------------------------")
            ' ReadScore finds this line by its first three letters and checks that it ends with
            ' the version constant.
            outFile.Write("version : ")
            outFile.WriteLine(version)
            outFile.Write("Author: J. Smit, ")
            outFile.Write(VersionDate)
            outFile.WriteLine(", NL")
            outFile.WriteLine("")
            outFile.WriteLine("")
            outFile.WriteLine(credits)
            outFile.WriteLine("------------------------------------")
            outFile.WriteLine("")
            outFile.WriteLine("Scores:")
            outFile.WriteLine("#, Done, Moves, DateTime, Score")

            ' Uses the shared counter i; nothing called inside this loop touches it.
            For i = 0 To maxGame
                If game(i).Won Then
                    ' Fields are separated by ", " and the line ends with " #", matching the
                    ' separators that ReadScore scans for.
                    allGamesText = i & ", " & game(i).Won & ", " & "0" & ", " & game(i).wonDateTime & ", " & game(i).wonTime & " #"
                    outFile.WriteLine(allGamesText)
                End If
            Next i
            outFile.WriteLine("END OF FILE")
            outFile.Close()
        End Using

        ' File.Copy without the overwrite flag fails when the target exists, so the old score file
        ' is deleted first.
        If File.Exists(scoreFile) Then File.Delete(scoreFile)
        File.Copy(tempFile, scoreFile)
        File.Delete(tempFile)
    End Sub

    ''' <summary>
    ''' Turns the occupancy grid into pixel drag limits for every car. A horizontal car starts with
    ''' the whole row, X0 to X0 + 6 * boxsize, and each occupied square in its row narrows the limit
    ''' to that square's edge nearest the car; vertical cars do the same down their column. It reads
    ''' map as checkMap last left it and skips the car's own squares; Paint refreshes map through
    ''' freePath on every paint.
    ''' </summary>
    Sub recalcMinMax()
        Dim carX As Integer
        Dim carY As Integer

        Dim length As Integer
        Dim carIndex As Integer
        Dim square As Integer

        ' The pixel offset divided by boxsize is a Double, and assigning it to the Integer rounds
        ' it; after a snap the cars rest on square boundaries, so this gives their exact column
        ' and row.
        For carIndex = 0 To amount - 1
            'calculate car's position in terms of whole squares
            carX = (car(carIndex).xPos - X0) / boxsize
            carY = (car(carIndex).yPos - Y0) / boxsize
            length = car(carIndex).length
            If car(carIndex).dir = 2 Then 'horizontal
                car(carIndex).min = X0
                car(carIndex).max = X0 + 6 * boxsize
                ' Scanning from column 5 down towards the car means the blocker nearest the car is
                ' assigned last and wins. With X0 10, boxsize 35, a two-square car at column 1 and
                ' cars at columns 4 and 5, max becomes 185 and then 150, so the car's far edge may
                ' reach 150 and its start column 2.
                For square = 5 To carX + length Step -1
                    If map(square, carY) = 1 Then car(carIndex).max = X0 + square * boxsize
                Next square
                ' Scanning up from column 0 also leaves the nearest blocker last; min is that
                ' square's far edge, one square past its start.
                For square = 0 To carX - 1
                    If map(square, carY) = 1 Then car(carIndex).min = X0 + (square + 1) * boxsize
                Next square
            Else 'vertical
                ' Same limits along the column for vertical cars; any dir other than 2 is treated
                ' as vertical here.
                car(carIndex).min = Y0
                car(carIndex).max = Y0 + 6 * boxsize
                For square = 5 To carY + length Step -1
                    If map(carX, square) = 1 Then car(carIndex).max = Y0 + square * boxsize
                Next square
                For square = 0 To carY - 1
                    If map(carX, square) = 1 Then car(carIndex).min = Y0 + (square + 1) * boxsize
                Next square
            End If
        Next carIndex
    End Sub
    ''' <summary>
    ''' Clears the flag that makes drawCar use the thicker outline.
    ''' </summary>
    Sub deselectAllCars()
        Dim carIndex As Integer
        For carIndex = 0 To amount - 1
            car(carIndex).selected = False
        Next carIndex
    End Sub
    ''' <summary>
    ''' Clears the won state and times of every record; used before ReadScore reloads them and when
    ''' the user deletes all scores, while ReqMoves and the level fields are kept.
    ''' </summary>
    Sub ResetGamesWon()
        For i = 0 To maxGame
            game(i).Won = False
            game(i).wonTime = ""
            game(i).wonDateTime = ""
        Next i
    End Sub

    ''' <summary>
    ''' Outlines a square with sides of Size pixels from (x, y) in colour c, so the right and bottom
    ''' lines fall at x + Size and y + Size.
    ''' </summary>
    Sub DrawBox(ByVal g As Graphics, ByVal x As Integer, _
       ByVal y As Integer, ByVal Size As Integer, ByVal c As Color)
        g.DrawLine(New Pen(c), x, y, x + Size, y)
        g.DrawLine(New Pen(c), x, y + Size, x + Size, y + Size)
        g.DrawLine(New Pen(c), x, y, x, y + Size)
        g.DrawLine(New Pen(c), x + Size, y, x + Size, y + Size)
    End Sub

    ''' <summary>
    ''' Clears a grey strip above the right end of the board and, for a won game, writes "DONE"
    ''' three times with 1 to 3 pixel offsets in dark grey, white and green, giving the green text a
    ''' shadow and a highlight.
    ''' </summary>
    Sub writeGameStatus(ByVal g As Graphics, ByVal game As RHgame)
        g.FillRectangle(New SolidBrush(Color.LightGray), 5 * boxsize + X0 + Xsq, 0, 2 * boxsize, CInt(Int(boxsize * 0.6)))
        If game.Won Then
            g.DrawString("DONE", New Font("arial", 11, FontStyle.Bold), New SolidBrush(Color.DarkGray), 5 * boxsize + X0 + Xsq + 5, 2)
            g.DrawString("DONE", New Font("arial", 11, FontStyle.Bold), New SolidBrush(Color.White), 5 * boxsize + X0 + Xsq + 3, 0)
            g.DrawString("DONE", New Font("arial", 11, FontStyle.Bold), New SolidBrush(Color.Green), 5 * boxsize + X0 + Xsq + 2, 1)
        End If
        ' Xsq is nonzero only in landscape, where there is room for an extra line of text under
        ' the board.
        If Xsq > 0 Then
            g.DrawString("www.puzzlesite.example", New Font("arial", 10, FontStyle.Bold), New SolidBrush(Color.Black), Int(2.8 * boxsize + X0 + Xsq + 5), 6 * boxsize + Y0 + 10)
        End If
    End Sub

    ''' <summary>
    ''' Writes the level description under the board on a grey strip in the same three-pass style,
    ''' with the last pass in the level's own colour.
    ''' </summary>
    Sub writeGameLevel(ByVal g As Graphics, ByVal game As RHgame)
        Dim levelY As Integer
        levelY = Int(6 * boxsize + Y0)
        g.FillRectangle(New SolidBrush(Color.LightGray), 1, levelY + 10, 115, 21)
        g.DrawString(game.levelDesc, New Font("arial", 11, FontStyle.Bold), New SolidBrush(Color.DarkGray), 4, levelY + 10)
        g.DrawString(game.levelDesc, New Font("arial", 11, FontStyle.Bold), New SolidBrush(Color.White), 4, levelY + 8)
        g.DrawString(game.levelDesc, New Font("arial", 11, FontStyle.Bold), New SolidBrush(game.levelColor), 3, levelY + 9)
    End Sub

    ''' <summary>
    ''' Draws the empty board: a grey backing, a frame of three blue outlines, a grey gap cut into
    ''' the right side of the frame at row 2 as the exit, and the 6 by 6 grid of black squares, then
    ''' the status and level of the selected game.
    ''' </summary>
    Sub DrawPlayField(ByVal g As Graphics)
        Dim Neutral As New SolidBrush(Color.LightGray)


        g.FillRectangle(Neutral, X0 - 7, Y0 - 7, 15 + boxsize * 6, 15 + boxsize * 6)
        DrawBox(g, X0 - 5, Y0 - 5, boxsize * 6 + 10, Color.Blue)
        DrawBox(g, X0 - 4, Y0 - 4, boxsize * 6 + 8, Color.Blue)
        DrawBox(g, X0 - 3, Y0 - 3, boxsize * 6 + 6, Color.Blue)
        ' The strip starts at X0 + 2 + 6 * boxsize, over the frame lines, and covers row 2 from Y0
        ' - 1 + 2 * boxsize for boxsize + 2 pixels; this is the row that freePath checks.
        g.FillRectangle(Neutral, X0 + 2 + 6 * boxsize, Y0 - 1 + 2 * boxsize, 5, boxsize + 2)

        For X As Integer = X0 To X0 + 5 * boxsize Step boxsize
            For Y As Integer = Y0 To Y0 + 5 * boxsize Step boxsize
                DrawBox(g, X, Y, boxsize, Color.Black)
            Next Y
        Next X
        ' Same record index that setGame uses, (set - 1) * 40 + card - 1, read from the two
        ' selectors.
        writeGameStatus(g, game((Int(CardSet_Selection.Value) - 1) * 40 + Int(Game_Selection.Value) - 1))
        writeGameLevel(g, game((Int(CardSet_Selection.Value) - 1) * 40 + Int(Game_Selection.Value) - 1))
    End Sub

    ''' <summary>
    ''' Gives car carNr its colour and length from its type letter: O, P, Q, R, S and Y are three
    ''' squares long and every other listed letter two. A letter that is not listed leaves the
    ''' colour empty and the length 0, and drawCar draws nothing for length 0.
    ''' </summary>
    Sub setCar(ByVal carType As Char, ByVal carNr As Integer)
        Dim carColor As Color
        Dim carLength As Integer

        Select Case carType
            Case ("A")
                carColor = Color.LightGreen
                carLength = 2
            Case ("B")
                carColor = Color.Orange
                carLength = 2
            Case ("C")
                carColor = Color.LightBlue
                carLength = 2
            Case ("D")
                carLength = 2
                carColor = Color.Pink
            Case ("E")
                carLength = 2
                carColor = Color.Purple
            Case ("F")
                carLength = 2
                carColor = Color.Green
            Case ("G")
                carLength = 2
                carColor = Color.DarkGray
            Case ("H")
                carLength = 2
                carColor = Color.Beige
            Case ("I")
                carLength = 2
                carColor = Color.WhiteSmoke
            Case ("J")
                carLength = 2
                carColor = Color.Brown
            Case ("K")
                carLength = 2
                carColor = Color.DarkGreen
            Case ("L")
                carLength = 2
                carColor = Color.Red
            Case ("O")
                carLength = 3
                carColor = Color.Yellow
            Case ("P")
                carLength = 3
                carColor = Color.Purple
            Case ("Q")
                carLength = 3
                carColor = Color.Blue
            Case ("R")
                carLength = 3
                carColor = Color.Green
            Case ("S")
                carLength = 3
                carColor = Color.White
            Case ("T") 'fire fighter truck
                carLength = 2
                carColor = Color.Yellow

            Case ("X") 'red car
                carLength = 2
                carColor = Color.Red
            Case ("Z") 'second red car
                carLength = 2
                carColor = Color.Red
            Case ("Y") 'third red car
                carLength = 3
                carColor = Color.White

            Case ("W") 'red truck
                carLength = 2
                carColor = Color.Yellow

        End Select
        ' The parameter carNr hides the field of the same name, so this writes the slot given by
        ' the caller, not the dragged car's.
        car(carNr).color = carColor
        car(carNr).length = carLength
    End Sub
    ''' <summary>
    ''' Loads puzzle (cardset_selection, game_selection) into the car array and fills that game's
    ''' record. Each puzzle string is a run of four-character car entries followed by "-", two
    ''' digits of required moves and a level letter. An entry holds the type letter, a column digit,
    ''' a row digit and the direction, 1 for vertical or 2 for horizontal. An index without a string
    ''' loads a single placeholder car instead.
    ''' </summary>
    Sub setGame(ByVal cardset_selection As Integer, ByVal game_selection As Integer)
        Dim ug As Integer
        Dim gameData As String = ""
        Dim myRealGame As Integer 'the internal game number
        ' Forty cards per set, so set 1 card 1 is index 0 and set 6 card 40 is index 239, the last
        ' case below.
        myRealGame = (cardset_selection - 1) * 40 + game_selection - 1
        Select Case myRealGame
            Case 0
                gameData = "X122A002O501P011Q311B041C442R252-07B"
            Case 1
                gameData = "A001O302B311P511X022C421Q032D241E442F052K352-07B"
            Case 2
                gameData = "X122O321A132P531B141C252-13B"
            Case 3
                gameData = "O001P301X122A231Q332B541R252-08B"
            Case 4
                gameData = "A002O301B501P011Q411X122K521R132D041E442F452-08B"
            Case 5
                gameData = "A002B301C012O411P511X122Q321D032E231F041R352-08B"
            Case 6
                gameData = "A101B202C401D501E311X122F521I232H341-12B"
            Case 7
                gameData = "A302O501B212C411X022D221E321F032K432H042I241P342G052Q352-11B"
            Case 8
                gameData = "A101B202C402D311E412X022O421F521P031Q132G241H541-11B"
            Case 9
                gameData = "A002B201C402D012O511P021X122Q132E341F442G052H452-16B"
            Case 10
                gameData = "O001A102P301X122B231Q332E541R252-24I"
            Case 11
                gameData = "A001B102O501P211X022Q332C441R052-16I"
            Case 12
                gameData = "A002B202C401D211O511E121X322P031F332G341H442I152J452-15I"
            Case 13
                gameData = "A002B201C412D021E121X222F421G521H232I241J442K052-16I"
            Case 14
                gameData = "A102B302C012D212O411P511Q021R121X222E231F331G442H152I352-22I"
            Case 15
                gameData = "A002B202C401O501D011E212F121P221X322Q332G052-20I"
            Case 16
                gameData = "A001O102B212C412X022D221E032P331Q042F441G541R052-23I"
            Case 17
                gameData = "A002B201O301C012P021X122Q132D142R052-24I"
            Case 18
                gameData = "A201B302E411D121X222E232F431O142-21I"
            Case 19
                gameData = "A001O302B112C311X022D221P521E241F342Q352-09I"
            Case 20
                gameData = "A002B201O301P011X122Q132R352-20A"
            Case 21
                gameData = "A201O302B011P311C412X122D131E432F041G242H541Q152-25A"
            Case 22
                gameData = "O202P501A211B312X322C231D331E432F442Q252-28A"
            Case 23
                gameData = "A201B302C111D021X222E421F132O042G441H052-24A"
            Case 24
                gameData = "A002B201C402D012O511P021X122E421Q132F141G341H442I452-26A"
            Case 25
                gameData = "A101O302B011C311P411X122D521E031R132F241G541H352-27A"
            Case 26
                gameData = "A001B102O301C112X022D221P521E332F241R352-27A"
            Case 27
                gameData = "O002A301P211B412X022C031D131E332Q531R242F052G252-29A"
            Case 28
                gameData = "O002P401A211X022B521C031D132E332F142K341H541R052-30A"
            Case 29
                gameData = "O001A201P302B311X122C032D232Q531E052F252-31A"
            Case 30
                gameData = "A002O302B311C412D021X122P521Q231E332F042R352-36E"
            Case 31
                gameData = "A002O201B301C402X022D031E132F332P531G341H052-36E"
            Case 32
                gameData = "A101R201B402X022I031D132E332P531F142G341H441Q052-39E"
            Case 33
                gameData = "A001R302B311P511X022C421Q032D331E241F442I052H352-42E"
            Case 34
                gameData = "O201A302P501B311X022K031Q132D142E341F441G052-42E"
            Case 35
                gameData = "O001P102A402B111C212Q511X222R032D331E241F442G052-43E"
            Case 36
                gameData = "A002B201C402D012O411P511Q021X122R132E341F442G052H452-46E"
            Case 37
                gameData = "A001O302B112C311X022D221R521E332F241G342Q352-47E"
            Case 38
                gameData = "A201O302B311X022C221R521D032E332F041G141H242I252-49E"
            Case 39
                gameData = "O001A102B401C111D211P511X322Q032E331F241G442H052I352-50E"
            Case 40
                gameData = "X122A102O301P511B021Q231C332D352-21I"
            Case 41
                gameData = "X122A201O302P311B412C131D432E041F242G541Q152-21I"
            Case 42
                gameData = "X222A002B201C111D312O511P021E131F232G241H341I442J052-22I"
            Case 43
                gameData = "X022O002P301A401B501C211D421E032F232G531H041I342Q352-22I"
            Case 44
                gameData = "X122A101O302P011B311C411D132E332Q531F241G342H052-23I"
            Case 45
                gameData = "X122A201O302B012C411D021E131F231G332P531I342Q152-23I"
            Case 46
                gameData = "X322O002A401B501C011P112Q221D521E032F341G442R052-24I"
            Case 47
                gameData = "X322A102B302O501P012C221D032E331F432Q042G252H452-24I"
            Case 48
                gameData = "X222O101A301B402C011D411E511F031G132H331I531J241P352-24I"
            Case 49
                gameData = "X322A102B301C402D112E511O221F032P531G041H152I352-24I"
            Case 50
                gameData = "X122A002B201C301D011E412F321G421H032I231J342K541L052O252-24A"
            Case 51
                gameData = "X022Z322A101O201B402C412P521D031Q132E142F341G452-29A"
            Case 52
                gameData = "X022A001B102O301C401D221E131P332F241G342H541I052-25A"
            Case 53
                gameData = "X022A001O202B501P221C321D421E521F032G041H141Q342I252J452-27A"
            Case 54
                gameData = "X022A001O102P401Q112B221C321D432R242E541F352-27A"
            Case 55
                gameData = "X122O001A101B201C302P501G411E321F231G432H341Q052-27A"
            Case 56
                gameData = "X222A002B201O011C111P411Q511R132D341E442F052G452-27A"
            Case 57
                gameData = "X322O001A102B301C401D111P511Q032E331F241G442H052I352-28A"
            Case 58
                gameData = "X022Z052A001B102C402D112E312O511F421E131H232I241J341K442-28A"
            Case 59
                gameData = "X022A101B202C401D211E511F032G231H332O531I041J342P252-29A"
            Case 60
                gameData = "X222A001B102C301O501D111E421F032P231G331H442I052J352-29E"
            Case 61
                gameData = "X022A001B202O401P112C221D321E432Q242F541R252-29E"
            Case 62
                gameData = "X022Z541A101B202C402D212E511F221G321H432I041J242K441O152-30E"
            Case 63
                gameData = "X022Z322A001B102C301D402E511F221H032I331J432G041K142O352-28E"
            Case 64
                gameData = "X022A001B102C302D211O312P321E521F031G132H431I141J541Q252-31E"
            Case 65
                gameData = "X122O001A101P202B501Q411C521D032E231R342F252G452-31E"
            Case 66
                gameData = "X122O002A301B401C112P021D321E231F432G342H541Q052-31E"
            Case 67
                gameData = "X022A102B302C501D211E311P521O031F231G332H342I152Q352-31E"
            Case 68
                gameData = "X022A001O102B211P311C412D521E032F231G141H541Q252-32E"
            Case 69
                gameData = "X022Z322A001B101C202O501P221E032F331G432H041I441Q152-33E"

            Case 70
                gameData = "X022Z322A001B101C202D402E412O211P521F032G331H041I142Q352-37G"
            Case 71
                gameData = "X022A101B202C402D211E312O511P031F132G331H442Q152-35G"
            Case 72
                gameData = "X022A001O201B402C411P511D131Q232E041F341G442H152-37G"
            Case 73
                gameData = "X022Z322O102A402B211C312D511E031G132H331I431P531J142K052Q252-39G"
            Case 74
                gameData = "X022Z052O002A301B401C501D012E321F031G132H432I241J342K541-38G"
            Case 75
                gameData = "X022A102B302O211C311D032E331F432G041H142I541P152-38G"
            Case 76
                gameData = "X322O202P501A211B032C231D331E041F141G442Q252-41G"
            Case 77
                gameData = "X022A101B202C402D311E412O421P031Q132R531F241G352-42G"
            Case 78
                gameData = "X022A002B201C402D412E221G521F332O031H142I341K541J152-42G"
            Case 79
                gameData = "X022Z322O002A301P501B211D131E232F432G041H241I442J452-51G"

            Case 80
                gameData = "Y122A201B302C501D312E521F032G331H141O001P421Q352-00I"
            Case 81
                gameData = "Y122A101B402C312D421E032F231G331H442I152J352O001P511-00I"
            Case 82
                gameData = "X022A312B321C432D441O202P501Q211R142S152-00I"
            Case 83
                gameData = "X022A501B212C221D332E141K252G452O102P401Q521R031S242-00I"
            Case 84
                gameData = "Y022A402B031C231D332O301P511Q052-00I"
            Case 85
                gameData = "Y122A131B232C432D241K442G052L341O002P501R021Q012-00I"
            Case 86
                gameData = "X322A001B401C221D032E442O102P501Q112R331S052-00I"
            Case 87
                gameData = "Y222A202B402C011D312E031F132G331H241I442J052K352O101P511-00I"
            Case 88
                gameData = "Y022A031B131C231D341E442G152O002P501Q332-00I"
            Case 89
                gameData = "X122A101B311C241D352O302P411Q021R132S531-00I"
            Case 90
                gameData = "Y022A201B302C501D311E411F521G132H332I141J442K452O031-00A"
            Case 91
                gameData = "Y222A002B201C301D011E412F521G042H541I052J252O032P431-00A"
            Case 92
                gameData = "X222A102B111C421D241E052F452O001P302Q511R032S342-00A"
            Case 93
                gameData = "X122A201B012C311D232E252F452O302P411Q511R021S131-00A"
            Case 94
                gameData = "Y022A402B012C411D231E332F041O301P531Q252-00A"
            Case 95
                gameData = "Y122A101B202C402D132E332F241G341H442I052O212P511Q021-00A"
            Case 96
                gameData = "X122A112B321C032D342O001P102Q501R231S352-00A"
            Case 97
                gameData = "X022A311B412C031D232E431F052O201P302Q531R142S252-00A"
            Case 98
                gameData = "Y122A101B301C402D412E421F132G241H342I052O021P531-00A"
            Case 99
                gameData = "X122A002B201C441D541O301P011Q332R042S052-00A"
            Case 100
                gameData = "Y022A002B302C012D212E411F321G432H142I342J452O501P031Q152-00E"
            Case 101
                gameData = "X122A101B501C212D521E032F231O001P202Q411R342S152-00E"
            Case 102
                gameData = "Y122A101B301C402D421E032F231G342H052O001P531Q252-00E"
            Case 103
                gameData = "Y022A101B202C401D501E311F521G032H231I332J041K341L152-00E"
            Case 104
                gameData = "X022A001B221C321D432E541O102P401Q112R242S252-00E"
            Case 105
                gameData = "X022A001B102C401D501E211F421O301P521Q132R242S352-00E"
            Case 106
                gameData = "X122A101B311C232D241E342F052G452O001P202Q411R521-00E"
            Case 107
                gameData = "X122A002B201C402D012E421F341G442H052I452O511P021Q132-00E"
            Case 108
                gameData = "X322A401B501C011D221E521F032G442O002P112Q331R052-00E"
            Case 109
                gameData = "X122A002B011Z322D032E231F432G041H152O202P501Q212R342S352-00E"
            Case 110
                gameData = "X022A211B312C132D442O202P501Q321R031S352-00G"
            Case 111
                gameData = "X322A301B011C112D032O002P501Q221R342S252-00G"
            Case 112
                gameData = "Y022A201B302C501D321E132F141G342H252I452O411P521Q031-00G"
            Case 113
                gameData = "X322A001B202C401D501E211F521G241H442I052O032P331-00G"
            Case 114
                gameData = "X022A311B411C031D132E332F241G341H442I052O102P501-00G"
            Case 115
                gameData = "X322A002B401C432D041E142F152O201P501Q331-00G"
            Case 116
                gameData = "X322A002B202C401D501E012F521G241H341I442J052O021P232-00G"
            Case 117
                gameData = "X122A101B202C402D212E321F241G342H352O001P411Q032R531-00G"
            Case 118
                gameData = "X322A301B011C112D331E432F152G352O002P501Q221-00G"
            Case 119
                gameData = "X022A002B201C402D412E221F521G332H142I341J541K152O031-00G"
            Case 120
                gameData = "W122A201B011C412D031E132F431G141H242I541O302P311Q252-23I"
            Case 121
                gameData = "W022A001B201C402D411E221F032G332H341I152J452O511P042-24I"
            Case 122
                gameData = "W222A301B501C012D521E241F052G452O002P401Q021R342-24I"
            Case 123
                gameData = "W122A001B201C302D312E021F321G432H042I341J052K452O501-24I"
            Case 124
                gameData = "W122A101B202C402D132E332F241G341H442I052O011P511-24I"
            Case 125
                gameData = "W022A101B201C312D511E221F032G431H531I041J142K452O302P331-25I"
            Case 126
                gameData = "W022A101B402C412D031E142F341G452O201P521Q132-25I"
            Case 127
                gameData = "W122A301B402C321D421E141F241G342O001P032Q531-25I"
            Case 128
                gameData = "W122A302B112C311D231E331F432G041H152I352O002P501Q011-27I"
            Case 129
                gameData = "W222A201B402C011D312E032F231G331H442I152J352O101P511-27I"
            Case 130
                gameData = "W222A002B201C402D421E341F442G052O011P511Q132-28A"
            Case 131
                gameData = "W022A001B211C412D131E432F242G441H541O102P311Q052-28A"
            Case 132
                gameData = "W122A201B312C511D321E421F032G341H442I452O001P302-28A"
            Case 133
                gameData = "W022A001B101C202D402E211F421G032H232I341J442K152O511-28A"
            Case 134
                gameData = "W122A401B501C521D131E241F341G442H052I452O002P021Q232-29A"
            Case 135
                gameData = "W022A301B412C031D131E332F052G252O002P211Q531R242-29A"
            Case 136
                gameData = "W122A002B401C231D342E541O301P021Q332R052-29A"
            Case 137
                gameData = "W322A002B301C011D112E032O511P221Q342R252-29A"
            Case 138
                gameData = "W122A201B012C411D021E432F042G242H541I052J252O302P311-30A"
            Case 139
                gameData = "W022A001B202C221D321E432F541O401P112Q242R252-29A"
            Case 140
                gameData = "W222A102B301C011D111E421F031G132H331I241J442O501P352-29E"
            Case 141
                gameData = "W122A101B202C402D311E412F241G342H052O021P132Q531-30E"

            Case 142
                gameData = "W122A301B401C112D321E231F432G342H541O002P021Q052-31E"
            Case 143
                gameData = "W022A001B102C302D211E521F031G132H431I141J541O312P321Q252-31E"
            Case 144
                gameData = "W222A102B301C111D412E421F032G231H342I052J252O001P531-31E"
            Case 145
                gameData = "W222A101B202C402D212E241F341G452O011P411Q511R132-32E"
            Case 146
                gameData = "W022A101B202C402D311E412F421G241H342I352O521P031Q132-33E"
            Case 147
                gameData = "W122A101B501C411D521E231F332G341H442O202P021Q052-33E"
            Case 148
                gameData = "W122A102B301C402D112E321F032G231H342I541J152K352O001P411-33E"
            Case 149
                gameData = "W122A101B202C402D311E032F231G342H152I352O001P411Q531-34E"
            Case 150
                gameData = "W322A002B202C401D501E521F241G341H442I452O031P232-34G"
            Case 151
                gameData = "W022A001B101C202D402E412F032G331H041I142O211P531Q152-35G"
            Case 152
                gameData = "W022A301B402C411D031E132F332G142H341O201P531Q052-36G"
            Case 153
                gameData = "W222A301B402C111D411E132F332G241H342I052J452O011P521-37G"
            Case 154
                gameData = "W022A102B302C311D032E331F432G041H142I541O211P152-38G"
            Case 155
                gameData = "W122A201B411C321D032E231F141G342O302P531Q252-38G"
            Case 156
                gameData = "W322A211B312C021D231E331F432G442O202P501Q252-38G"
            Case 157
                gameData = "W122A101B501C321D421E032F041G342O202P521Q231R352-39G"
            Case 158
                gameData = "W022A001B102C301D402E332F341G442O211P511Q052-41G"
            Case 159
                gameData = "W222A002B201C402D012E531F341G052H452O411P021Q132-44G"
            Case 160
                gameData = "X022A132B341C202D211E311F001G412H541I521J152O042-27I"
            Case 161
                gameData = "X022A152B012C041D341E211F321G442H452O411P501R102-27I"
            Case 162
                gameData = "X022A201B431C242D412E541F221G101O031P301Q152-27I"
            Case 163
                gameData = "X022A212B241C031D511E321F442G432H341O102Q401-27I"
            Case 164
                gameData = "X022A241B341C041D132E311F442G521O102P401Q012-27I"
            Case 165
                gameData = "X022A302B321C041D242E421F002G032O252P521Q201-27I"
            Case 166
                gameData = "X022A321B432C202D031E341F241G442O212Q501-27I"
            Case 167
                gameData = "X022A452B252C041D311E531F012G132H242I211J141O411P302-27I"
            Case 168
                gameData = "X122A011B102C541D332E052F412G342H521O231P301-27I"
            Case 169
                gameData = "X122A031B311C442D331E501F241G521O102P012Q352R411-27I"
            Case 170
                gameData = "X322A031B132C352D301E211F442G331H401O511P002Q052-27A"
            Case 171
                gameData = "X022A002B501C211D442E452F341G202O411P031Q132-28A"
            Case 172
                gameData = "X022A012B452C332D231E442F031G152H411I301J341O002P501-28A"
            Case 173
                gameData = "X022A231B041C212D321E442F341G421H032I401J452O511P002-28A"
            Case 174
                gameData = "X022A242B212C411D152E432F041G541H012I302J321K221O002-28A"
            Case 175
                gameData = "X022A301B152C401D341E211F031G442O501P132Q002-28A"
            Case 176
                gameData = "X022A452B131C401D232E212F501G031H421I342J241O521P002-28A"
            Case 177
                gameData = "X122A032B141C452D421E401F002G531H041I231J342K501O012-28A"
            Case 178
                gameData = "X122A131B511C541D012E311F342G201O252P021Q302R411-28A"
            Case 179
                gameData = "X222A021B342C241D141E132F352G421H401O002P521Q112-28A"
            Case 180
                gameData = "X122A511B241C021D421E132F342G531H401I102J452K141O112-29E"
            Case 181
                gameData = "X222A441B201C541D302E252F232G511H421I021J101K312O042-29E"
            Case 182
                gameData = "X022A241B342C401D031E332F112G221H311I501J052K521O002-30E"
            Case 183
                gameData = "X022A331B041C411D311E132F442G402H101O252P511R201-30E"
            Case 184
                gameData = "X022A342B241C131D432E221F031G052H212I411J501K321O002-30E"
            Case 185
                gameData = "X022A402B152C412D211E301F421G441H331I132J001O042P521-30E"
            Case 186
                gameData = "X022A421B031C101D352E242F152G402H301O132P201R531-30E"
            Case 187
                gameData = "X022A511B452C012D332E442F152G221H311I031J341O002P401-30E"
            Case 188
                gameData = "X122A052B241C442D112E341F332G301H501I452J521K031O002-30E"
            Case 189
                gameData = "X122A241B342C032D521E101F452G311H052O411P302R001-30E"
            Case 190
                gameData = "X022A041B101C232D032E442F421G301H402O201P152Q511-34G"
            Case 191
                gameData = "X022A232B131C311D201E241F041G442O511P302Q352-34G"
            Case 192
                gameData = "X022A311B032C041D242E101F402G421H232O201P152Q531-34G"
            Case 193
                gameData = "X022A211B442C001D311E032F501G421H521I401J052K341O102-35G"
            Case 194
                gameData = "X122A231B031C341D311E442F332G152O012P501Q102-35G"
            Case 195
                gameData = "X122A342B001C032D241E201F141G311O511P352Q302-35G"
            Case 196
                gameData = "X022A301B232C031D341E442F421G241H052O012P002Q511-36G"
            Case 197
                gameData = "X122A031B341C132D301E442F241G052O002P501Q411R012-36G"
            Case 198
                gameData = "X022A211B452C242D312E141F521G032H321I001J252O202P421-38G"
            Case 199
                gameData = "X022A112B221C442D152E331F001G411H032I452J311O501P102-39G"
            Case 200
                gameData = "X122A052B442C311D002E021F341G401O231P501Q332-27I"
            Case 201
                gameData = "X122A141B431C201D242E511F001G021H531O302P311-27I"
            Case 202
                gameData = "X122A231B101C052D501E302F331G442H311I252J032O001P411-27I"
            Case 203
                gameData = "X122A402B321C021D201E152F511G421H132I541J341O042-27I"
            Case 204
                gameData = "X122A521B242C041D321E541F141G201H412I352J132O302P421-27I"
            Case 205
                gameData = "X122A521B252C421D242E201F141G541O021P302Q311-27I"
            Case 206
                gameData = "X122A531B032C401D241E342F421G352H141I202J511O112-27I"
            Case 207
                gameData = "X222A301B012C511D342E541F231G131O031P252Q401R002-27I"
            Case 208
                gameData = "X222A441B201C402D001E101F312G421H232I252O521P042-27I"
            Case 209
                gameData = "X222A442B432C302D232E121F152G501H411I112J341O011P002-27I"
            Case 210
                gameData = "X222A401B521C501D421E452F011G241H112I232J141K342O002-28A"
            Case 211
                gameData = "X022A031B352C402D152E101F431G311H142O132P201Q511-29A"
            Case 212
                gameData = "X022A102B052C442D401E252F511G001H221O332P042Q301-29A"
            Case 213
                gameData = "X022A221B442C252D202E401F501G311H331I032J041K421O012-29A"
            Case 214
                gameData = "X022A301B041C221D142E341F332G002O012Q511-29A"
            Case 215
                gameData = "X022A321B442C052D452E231F341G001O302P511Q112-29A"
            Case 216
                gameData = "X022A401B211C102D001E052F252G521H441O232P301Q042-29A"
            Case 217
                gameData = "X022A442B341C002D421E031F311G521H132I241J401O012-29A"
            Case 218
                gameData = "X122A102B342C411D521E042F241G011O301P232Q352-29A"
            Case 219
                gameData = "X122A442B411C011D231E331F311G032O002P511Q252-29A"
            Case 220
                gameData = "X122A311B001C442D501E231F032G331O052P401Q102-30E"
            Case 221
                gameData = "X122A432B411C052D202E442F241G132H321I452J101O001P501-30E"
            Case 222
                gameData = "X222A341B421C032D231E301F442G501H112I452J011K521O002-30E"
            Case 223
                gameData = "X322A102B501C442D001E032F231G521O331Q112R052-30E"
            Case 224
                gameData = "X022A232B452C312D031E421F252G511H531O302P142Q201-31E"
            Case 225
                gameData = "X122A101B302C411D352E241F432G442H052I311J032O501P001-31E"
            Case 226
                gameData = "X122A411B101C032D231E302F052G442H432I252J331O001P501-31E"
            Case 227
                gameData = "X022A142B511C101D031E232F311G431O152P302Q531R201-33E"
            Case 228
                gameData = "X022A152B442C221D341E332F301G031O401P501Q002R012-33E"
            Case 229
                gameData = "X022A401B301C142D331E031F221G432H252O012P501R002-33E"
            Case 230
                gameData = "X022A231B411C442D521E311F341G032H112I501J001O102Q052-39G"
            Case 231
                gameData = "X122A011B441C201D232E421F412G002O042P531Q301-39G"
            Case 232
                gameData = "X022A442B311C331D032E421F231G152H112I001J352O501Q202-40G"
            Case 233
                gameData = "X122A442B112C152D331E001F311G452H501I032J231O102P411-40G"
            Case 234
                gameData = "X022A342B041C221D032E421F511G311H201O531P252R302-41G"
            Case 235
                gameData = "X022A421B052C311D341E002F142G031O511P132Q201-41G"
            Case 236
                gameData = "X022A331B112C521D452E001F442G032H311I221J152O411P302-42G"
            Case 237
                gameData = "X122A021B432C331D012E201F541G311H411I252J402K132P042-44G"
            Case 238
                gameData = "X322A002B132C211D401E152F142G432H021I331J202O352P501-44G"
            Case 239
                gameData = "X322A011B331C042D352E401F002G211H432I132J202O501P052-44G"
        End Select

        ' A string of n entries is 4n + 4 characters long, so (length - 4) / 4 is exactly n.
        If gameData.Length > 0 Then
            amount = (gameData.Length - 4) / 4
            ' The special car indices are reset so that none carries over from the previous
            ' puzzle.
            ZCarNr = -1
            YcarNr = -1
            WcarNr = -1
            redCarNr = -1
            ' i steps over the entry starts 0, 4, ... 4(n - 1), which equals length - 8, so the
            ' four trailing characters are not read as a car.
            For i = 0 To gameData.Length - 8 Step 4
                ug = i / 4
                ' car(ug) is overwritten field by field rather than recreated, so selected, min
                ' and max keep their old values until deselectAllCars and recalcMinMax run.
                car(ug).type = gameData(i)
                ' Create a red car
                If redCarNr = -1 And (car(ug).type = "X" Or car(ug).type = "W" Or car(ug).type = "Y") Then redCarNr = ug
                ' Tested after the red-car line, so a W or Y car that has just become the red car
                ' also becomes ZCarNr; when it is the first entry, the ZCarNr > 0 tests in
                ' freePathZ and Paint exclude it.
                If redCarNr > -1 And (car(ug).type = "Z" Or car(ug).type = "W" Or car(ug).type = "Y") Then ZCarNr = ug
                ' Each digit becomes a pixel position: for the entry "X122", with X0 10, Y0 30 and
                ' boxsize 35, xPos is 45, yPos is 100 and dir is 2, a horizontal car at column 1,
                ' row 2.
                car(ug).xPos = X0 + boxsize * Int(Val(gameData(i + 1)))
                car(ug).yPos = Y0 + boxsize * Int(Val(gameData(i + 2)))
                car(ug).dir = Int(Val(gameData(i + 3)))
                car(ug).nr = ug
                setCar(car(ug).type, car(ug).nr)
            Next i
            game(myRealGame).Nr = myRealGame
            ' Mid from length - 2 takes the two digits before the level letter, and the assignment
            ' converts them to an Integer, so "07" gives 7.
            game(myRealGame).ReqMoves = Mid(gameData, gameData.Length - 2, 2)
            game(myRealGame).cardSet = cardset_selection
            game(myRealGame).card = game_selection
            ' Select the current game level

            Select Case Mid(gameData, gameData.Length, 1)
                ' The last character of the string picks the description and colour that
                ' writeGameLevel shows; an unlisted letter leaves the description the record
                ' already had.
                Case "B"
                    game(myRealGame).Level = "B"
                    game(myRealGame).levelDesc = "Beginner"
                    game(myRealGame).levelColor = Color.DarkGreen
                Case "I"
                    game(myRealGame).Level = "I"
                    game(myRealGame).levelDesc = "Intermediate"
                    game(myRealGame).levelColor = Color.Orange
                Case "A"
                    game(myRealGame).Level = "A"
                    game(myRealGame).levelDesc = "Advanced"
                    game(myRealGame).levelColor = Color.DarkBlue
                Case "E"
                    game(myRealGame).Level = "E"
                    game(myRealGame).levelDesc = "Expert"
                    game(myRealGame).levelColor = Color.Red
                Case "G"
                    game(myRealGame).Level = "G"
                    game(myRealGame).levelDesc = "Grand master"
                    game(myRealGame).levelColor = Color.Purple
            End Select
            game(myRealGame).Level = Mid(gameData, gameData.Length, 1)


        Else
            ' With no puzzle string the array holds one bare car of type X; setCar is not called,
            ' so its length stays 0 and drawCar draws nothing for it.
            amount = 1
            car(1) = New RHcar
            car(0) = New RHcar
            car(0).type = "X"
            car(0).xPos = 0
            car(0).yPos = boxsize * 2
            car(0).dir = boxsize * 2
            car(0).nr = 1
        End If
    End Sub

    ''' <summary>
    ''' Marks every board square empty and requests a full reload on the next paint.
    ''' </summary>
    Sub fillMap()
        drawBoard = True
        For i = 0 To 5
            For j = 0 To 5
                map(i, j) = -1
            Next
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the occupancy grid from the car positions. Every square starts empty (-1) and
    ''' becomes 1 when a car covers it: a horizontal car covers columns a to a + c - 1 of its row,
    ''' and a vertical car rows b to b + c - 1 of its column. It checks every car for each of the 36
    ''' squares.
    ''' </summary>
    Sub checkMap()
        For i = 0 To 5
            For j = 0 To 5
                map(i, j) = -1
            Next
        Next
        For i = 0 To 5
            For j = 0 To 5
                For cnt = 0 To amount - 1
                    ' Positions are turned back into squares by rounding the pixel offset, so in
                    ' the middle of a drag this gives the square nearest the car's current pixels.
                    a = (car(cnt).xPos - X0) / boxsize
                    b = (car(cnt).yPos - Y0) / boxsize
                    c = car(cnt).length
                    ' Horizontal is tested with dir = 2 and vertical with dir = 1, so a car with
                    ' any other dir marks no squares.
                    If car(cnt).dir = 2 And i >= a And i <= a + c - 1 And j = b Then
                        map(i, j) = 1
                    ElseIf car(cnt).dir = 1 And j >= b And j <= b + c - 1 And i = a Then
                        map(i, j) = 1
                    End If
                Next cnt
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Draws one car at its pixel position: a body inset 2 pixels from its squares, a black outline
    ''' inset by the line width, a cross line half a square from the far end, two extra window lines
    ''' for two-square cars, and two slanted wheel lines at the far end. Cars with dir 1 are drawn
    ''' down the column and every other dir along the row; a car of length 0 draws nothing.
    ''' </summary>
    Sub drawCar(ByVal g As Graphics, ByVal car As RHcar)
        Dim lineWidth As Integer = 2
        ' A selected car gets a 3-pixel outline instead of 2, the only visible sign of selection.
        If car.selected Then lineWidth = 3
        If car.dir = 1 And car.length > 0 Then
            g.FillRectangle(New SolidBrush(car.color), 2 + car.xPos, 2 + car.yPos, boxsize - 4, boxsize * car.length - 4)
            g.DrawRectangle(New Pen(Color.Black, lineWidth), 2 + car.xPos + lineWidth, 2 + car.yPos + lineWidth, boxsize - 4 - 2 * lineWidth, boxsize * car.length - 4 - 2 * lineWidth)
            g.DrawLine(New Pen(Color.Black, 1), car.xPos + lineWidth + 2, CInt(car.yPos + car.length * boxsize - 0.5 * boxsize), car.xPos + boxsize - lineWidth - 2, CInt(car.yPos + car.length * boxsize - 0.5 * boxsize))
            If car.length = 2 Then 'windows on length =2 cars
                g.DrawLine(New Pen(Color.Black, 1), car.xPos + lineWidth + 2, CInt(car.yPos + car.length * boxsize - 0.7 * boxsize), car.xPos + boxsize - lineWidth - 2, CInt(car.yPos + car.length * boxsize - 0.7 * boxsize))
                g.DrawLine(New Pen(Color.Black, 1), car.xPos + lineWidth + 2, CInt(car.yPos + 0.5 * boxsize), car.xPos + boxsize - lineWidth - 2, CInt(car.yPos + 0.5 * boxsize))
            End If 'wheels
            g.DrawLine(New Pen(Color.Black, 1), CInt(car.xPos + 0.2 * boxsize + lineWidth + 2), car.yPos + car.length * boxsize - lineWidth - 2, car.xPos + lineWidth + 2, CInt(car.yPos + car.length * boxsize - 0.5 * boxsize))
            g.DrawLine(New Pen(Color.Black, 1), CInt(car.xPos + 0.8 * boxsize - lineWidth - 2), car.yPos + car.length * boxsize - lineWidth - 2, car.xPos + boxsize - lineWidth - 2, CInt(car.yPos + car.length * boxsize - 0.5 * boxsize))

        ElseIf car.length > 0 Then

            g.FillRectangle(New SolidBrush(car.color), 2 + car.xPos, 2 + car.yPos, boxsize * car.length - 4, boxsize - 4)
            g.DrawRectangle(New Pen(Color.Black, lineWidth), 2 + car.xPos + lineWidth, 2 + car.yPos + lineWidth, boxsize * car.length - 4 - 2 * lineWidth, boxsize - 4 - 2 * lineWidth)
            g.DrawLine(New Pen(Color.Black, 1), CInt(car.xPos + car.length * boxsize - 0.5 * boxsize), car.yPos + lineWidth + 2, CInt(car.xPos + car.length * boxsize - 0.5 * boxsize), car.yPos + boxsize - lineWidth - 2)
            If car.length = 2 Then 'windows on length =2 cars
                g.DrawLine(New Pen(Color.Black, 1), CInt(car.xPos + car.length * boxsize - 0.7 * boxsize), car.yPos + lineWidth + 2, CInt(car.xPos + car.length * boxsize - 0.7 * boxsize), car.yPos + boxsize - lineWidth - 2)
                g.DrawLine(New Pen(Color.Black, 1), CInt(car.xPos + 0.5 * boxsize), car.yPos + lineWidth + 2, CInt(car.xPos + 0.5 * boxsize), car.yPos + boxsize - lineWidth - 2)
            End If
            'wheels
            g.DrawLine(New Pen(Color.Black, 1), car.xPos + car.length * boxsize - lineWidth - 2, CInt(car.yPos + 0.2 * boxsize + lineWidth + 2), CInt(car.xPos + car.length * boxsize - 0.5 * boxsize), car.yPos + lineWidth + 2)
            g.DrawLine(New Pen(Color.Black, 1), car.xPos + car.length * boxsize - lineWidth - 2, CInt(car.yPos + 0.8 * boxsize - lineWidth - 2), CInt(car.xPos + car.length * boxsize - 0.5 * boxsize), car.yPos + boxsize - lineWidth - 2)
        End If
    End Sub
    ''' <summary>
    ''' Repaints one grid square as empty with a grey fill and a black outline. Squares outside 0 to
    ''' 5 are ignored, so callers may pass columns past the right edge, as the exit animations do.
    ''' </summary>
    Sub drawFreeSpace(ByVal g As Graphics, ByVal Xfield As Integer, ByVal Yfield As Integer)
        Dim X1 As Integer
        Dim Y1 As Integer
        If Xfield < 0 Or Xfield > 5 Or Yfield < 0 Or Yfield > 5 Then Exit Sub
        X1 = X0 + Xfield * boxsize
        Y1 = Y0 + Yfield * boxsize
        g.FillRectangle(New SolidBrush(Color.LightGray), X1, Y1, boxsize, boxsize)
        DrawBox(g, X1, Y1, boxsize, Color.Black)
    End Sub
    ''' <summary>
    ''' Starts a drag: the press selects the car whose squares include the pressed square, remembers
    ''' its position and repaints it with the thick outline. Limits are recomputed first so that
    ''' MouseMove can clamp at once.
    ''' </summary>
    Private Sub RushHour_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseDown
        mouse = True
        carNr = -1
        ' A press that no move follows must not replay the last drag in MouseUp.
        dragX = 0
        dragY = 0
        deselectAllCars()
        recalcMinMax()
        ' mouse was set just above, so freePath returns False here and this part of the test only
        ' refreshes map through checkMap; the rest requires the press to lie inside the board.
        If Not freePath() And e.X > X0 And e.X < X0 + 6 * boxsize And e.Y > Y0 And e.Y < Y0 + 6 * boxsize Then
            ' The clock starts at the first press on the board after a full redraw, not when the
            ' puzzle is shown.
            If Not started Then
                startTime = DateAndTime.Timer
                started = True
            End If
            ' Subtracting 0.4999 before the rounding Integer assignment floors the square: with X0
            ' 10 and boxsize 35, a press at x 79 gives 1.9714 - 0.4999, which rounds to 1, and one
            ' at x 80 gives 1.5001, which rounds to 2.
            fieldX = (e.X - X0) / boxsize - 0.4999
            fieldY = (e.Y - Y0) / boxsize - 0.4999
            posX = e.X
            posY = e.Y
            checkMap()
            For k = 0 To amount - 1
                'calculate car's position in terms of whole squares
                a = (car(k).xPos - X0) / boxsize
                b = (car(k).yPos - Y0) / boxsize
                c = car(k).length
                If car(k).dir = 2 Then 'horizontal
                    ' For a horizontal car the pressed square must lie in its row, between its
                    ' first and last column.
                    If fieldX >= a And fieldX <= a + c - 1 And fieldY = b Then
                        carNr = k
                        car(carNr).selected = True
                        prevCarX = car(carNr).xPos
                        prevCarY = car(carNr).yPos
                        ' prevCarX sits on a square boundary, so this gives the car's exact
                        ' column.
                        prevCarA = (prevCarX - X0) / boxsize - 0.4999
                        prevCarB = (prevCarY - Y0) / boxsize - 0.4999

                    End If
                Else
                    If fieldY >= b And fieldY <= b + c - 1 And fieldX = a Then
                        carNr = k
                        car(carNr).selected = True
                        prevCarX = car(carNr).xPos
                        prevCarY = car(carNr).yPos
                        prevCarA = (prevCarX - X0) / boxsize - 0.4999
                        prevCarB = (prevCarY - Y0) / boxsize - 0.4999
                    End If
                End If
                ' Set on every pass, so after the loop it holds the pressed car's start position
                ' when a car was hit; MouseMove only reads it while a car is held.
                lastCarX = prevCarX
                lastCarY = prevCarY
            Next k
            ' Only the pressed car's rectangle is invalidated, and Paint's reDrawCar branch
            ' repaints it with the thick outline.
            If carNr <> -1 Then
                RcDraw.X = car(carNr).xPos
                RcDraw.Y = car(carNr).yPos
                If car(carNr).dir = 2 Then
                    RcDraw.Height = boxsize
                    RcDraw.Width = car(carNr).length * boxsize
                Else
                    RcDraw.Width = boxsize
                    RcDraw.Height = car(carNr).length * boxsize
                End If
                reDrawCar = True
                reDrawCarNr = carNr
                Me.Invalidate(RcDraw)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags the held car along its axis: the new position is the press-time position plus the
    ''' pointer's offset from the press point, clamped to the car's min and max. The area between
    ''' the last painted and the new position is then invalidated for Paint's reDrawCar branch.
    ''' </summary>
    Private Sub RushHour_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseMove
        ' Moves with no button down are ignored, so hovering never drags.
        If e.Button = MouseButtons.None Then Exit Sub
        mouse = True
        ' Leaving the board ends the drag as if the button were released, snapping the car to a
        ' square by the drag of the last move.
        If (e.X > X0 + 6 * boxsize) Or (e.X < X0) Or (e.Y > Y0 + 6 * boxsize) Or (e.Y < Y0) Then
            RushHour_MouseUp(sender, e)
        End If
        ' Cleared before the axis test, so MouseUp only snaps the axis actually moved, and a move
        ' with no held car leaves both at 0.
        dragX = 0
        dragY = 0
        If carNr <> -1 Then
            If car(carNr).dir = 2 Then

                If e.X - posX <> 0 Then
                    'Extend Game(32) boundaries
                    If (car(carNr).xPos > X0 + 4 * boxsize - 1) And _
                       car(carNr).type = "X" Then
                        ' With its start at column 4 or beyond, the two-square X car already
                        ' touches the board edge, and raising max to two squares past the board
                        ' lets it be dragged out through the exit gap.
                        car(carNr).max = X0 + 8 * boxsize
                    End If
                    'end Game(32) boundaries
                    If car(carNr).xPos > car(carNr).min - 1 And car(carNr).xPos + car(carNr).length * boxsize < car(carNr).max + 1 Then
                        dragX = e.X - posX
                        car(carNr).xPos = prevCarX + dragX
                    End If
                    ' The move above is applied only while the car is within its limits; an
                    ' overshoot is pulled back to min, or to max minus the car's length.
                    If car(carNr).xPos < car(carNr).min Then
                        car(carNr).xPos = car(carNr).min
                    ElseIf car(carNr).xPos + car(carNr).length * boxsize > car(carNr).max Then
                        car(carNr).xPos = car(carNr).max - car(carNr).length * boxsize
                    End If
                End If
            Else
                ' Vertical cars follow the same rules along y, without the exit extension.
                If e.Y - posY <> 0 Then
                    If car(carNr).yPos > car(carNr).min - 1 And car(carNr).yPos + car(carNr).length * boxsize < car(carNr).max + 1 Then
                        dragY = e.Y - posY
                        car(carNr).yPos = prevCarY + dragY
                    End If
                    If car(carNr).yPos < car(carNr).min Then
                        car(carNr).yPos = car(carNr).min
                    ElseIf car(carNr).yPos + car(carNr).length * boxsize > car(carNr).max Then
                        car(carNr).yPos = car(carNr).max - car(carNr).length * boxsize
                    End If
                End If
            End If
            reDrawCar = True
            reDrawCarNr = carNr
            If car(carNr).dir = 2 Then
                RcDraw.Height = boxsize
                ' RcDraw covers the old and the new span together: a two-square car moving from 80
                ' to 95 with boxsize 35 gives a width of 70 + 15 = 85, starting at 80.
                If lastCarX > car(carNr).xPos Then
                    RcDraw.Width = car(carNr).length * boxsize + (lastCarX - car(carNr).xPos)
                    RcDraw.X = car(carNr).xPos
                Else
                    RcDraw.Width = car(carNr).length * boxsize + (car(carNr).xPos - lastCarX)
                    RcDraw.X = lastCarX
                End If
                RcDraw.Y = car(carNr).yPos
            Else
                RcDraw.Width = boxsize
                If lastCarY > car(carNr).yPos Then
                    RcDraw.Height = car(carNr).length * boxsize + (lastCarY - car(carNr).yPos)
                    RcDraw.Y = car(carNr).yPos
                Else
                    RcDraw.Height = car(carNr).length * boxsize + (car(carNr).yPos - lastCarY)
                    RcDraw.Y = lastCarY
                End If
                RcDraw.X = car(carNr).xPos
            End If
            ' Remembered so that the next move's rectangle includes where the car is painted now.
            lastCarX = car(reDrawCarNr).xPos
            lastCarY = car(reDrawCarNr).yPos
            Me.Invalidate(RcDraw)
        End If
    End Sub

    ''' <summary>
    ''' Ends a drag: the last drag offset is rounded to whole squares and applied to the press-time
    ''' position, kept within the car's limits. Then the whole board is repainted, selection is
    ''' cleared and limits are recomputed. MouseMove also calls this when the pointer leaves the
    ''' board.
    ''' </summary>
    Private Sub RushHour_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseUp
        Dim SnapX As Integer
        If carNr <> -1 Then
            k = carNr
            a = (car(k).xPos - X0) / boxsize
            b = (car(k).yPos - Y0) / boxsize
            c = car(k).length
        Else
            ' With no held car, k = 0 only supplies a valid index; dragX and dragY are then both
            ' 0, so no car moves.
            k = 0
        End If
        If dragX <> 0 Then
            ' The Integer assignment rounds the number of squares: with boxsize 35, a drag of 50
            ' pixels is 1.43 squares and snaps to 35, while one of 53 pixels is 1.51 squares and
            ' snaps to 70.
            SnapX = dragX / boxsize
            dragX = SnapX * boxsize
            ' A target strictly inside the limits is taken as it is; one at or below min goes to
            ' min, and any other goes to the far limit minus the car's length.
            If prevCarX + dragX > car(k).min And prevCarX + dragX + car(k).length * boxsize < car(k).max Then
                car(k).xPos = prevCarX + dragX
            ElseIf prevCarX + dragX < car(k).min + 1 Then
                car(k).xPos = car(k).min
            Else
                car(k).xPos = car(k).max - car(k).length * boxsize
            End If
        ElseIf dragY <> 0 Then
            SnapX = dragY / boxsize
            dragY = SnapX * boxsize
            If prevCarY + dragY > car(k).min And prevCarY + dragY + car(k).length * boxsize < car(k).max Then
                car(k).yPos = prevCarY + dragY
            ElseIf prevCarY + dragY < car(k).min + 1 Then
                car(k).yPos = car(k).min
            Else
                car(k).yPos = car(k).max - car(k).length * boxsize
            End If
        End If
        ' A release with a held car repaints the whole board, and since Paint runs after this
        ' handler has deselected the car, it is drawn at its snapped square without the thick
        ' outline.
        If carNr <> -1 Then 'there was a change
            reDrawBoard = True
            Me.Invalidate()
        End If
        deselectAllCars()
        recalcMinMax()
        ' Clearing mouse lets Paint test the exit path and run the exit animation; the drag ends.
        mouse = False
        carNr = -1
    End Sub

    ''' <summary>
    ''' Tells whether the red car can leave. While no button is held it scans row 2 from the square
    ''' after the red car's end to column 5 and returns False if any square is occupied; while a
    ''' button is held it returns False. It refreshes map first, which recalcMinMax and Paint rely
    ''' on.
    ''' </summary>
    Function freePath() As Boolean
        freePath = True
        checkMap()
        If Not mouse Then
            a = (car(redCarNr).xPos - X0) / boxsize
            b = (car(redCarNr).yPos - Y0) / boxsize
            l = car(redCarNr).length
            ' The row is fixed at 2, the exit row. For a two-square red car at column 1 this
            ' checks columns 3, 4 and 5; at column 4 cnt starts at 6, the loop does not run and
            ' the path counts as free.
            cnt = a + l
            Do While (cnt <= 5)
                If map(cnt, 2) <> -1 Then freePath = False
                cnt += 1
            Loop
        Else
            freePath = False
        End If
    End Function
    ''' <summary>
    ''' Same test for the second car: False when there is none, when it is at index 0, when its nr
    ''' differs from its index or when it is not in row 2. While a button is held the scan is
    ''' skipped, and the result stays True if the car is in row 2; Paint adds its own Not mouse
    ''' test.
    ''' </summary>
    Function freePathZ() As Boolean
        freePathZ = True
        checkMap()
        If ZCarNr < 0 Then Return False

        ' setGame sets nr to each car's index, so after a normal load this comparison holds and
        ' the ZCarNr > 0 part decides.
        If ZCarNr > 0 And car(ZCarNr).nr = ZCarNr Then
            If car(ZCarNr).yPos <> 2 * boxsize + Y0 Then
                freePathZ = False
            Else
                If Not mouse Then
                    a = (car(ZCarNr).xPos - X0) / boxsize
                    b = (car(ZCarNr).yPos - Y0) / boxsize
                    l = car(ZCarNr).length
                    cnt = a + l
                    Do While (cnt <= 5)
                        If map(cnt, 2) <> -1 Then freePathZ = False
                        cnt += 1
                    Loop
                End If
            End If
        Else
            freePathZ = False
        End If
    End Function

    ''' <summary>
    ''' Does all drawing for the form in a fixed order: first a full reload, a board repaint or a
    ''' single-car repaint, depending on the flags set elsewhere, then the exit tests for the red
    ''' and the second car. VB's And does not short-circuit, so every paint calls freePath and
    ''' thereby refreshes map.
    ''' </summary>
    Private Sub RushHour_Paint(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim fieldX As Integer
        Dim fieldY As Integer
        Dim g As Graphics = e.Graphics
        Dim carLength As Integer

        ' A full reload reads the score file, restarts the clock and reloads the selected puzzle's
        ' start position, so resizing, regaining focus and changing a selector all put the cars
        ' back.
        If drawBoard Then
            SetSizes()
            ResetGamesWon()
            ReadScore()
            started = False
            endTime = DateAndTime.Timer
            startTime = DateAndTime.Timer
            ' Shows the average solving time of the won games in the menu.
            MenuItem10.Text = " " & score("s") & " sec"
            ' The board is drawn before setGame fills this game's level fields, so status and
            ' level are written again after the cars.
            DrawPlayField(g)
            selectedCardSet = Int(CardSet_Selection.Value)
            selectedGame = Int(Game_Selection.Value)
            setGame(selectedCardSet, selectedGame)
            For k = 0 To amount - 1
                drawCar(g, car(k))
            Next
            writeGameStatus(g, game(Int((CardSet_Selection.Value - 1) * 40) + Int(Game_Selection.Value) - 1))
            writeGameLevel(g, game(Int((CardSet_Selection.Value - 1) * 40) + Int(Game_Selection.Value) - 1))
            drawBoard = False
        End If
        If reDrawBoard Then
            DrawPlayField(g)
            For k = 0 To amount - 1
                drawCar(g, car(k))
            Next
            reDrawBoard = False
        End If

        If reDrawCar Then
            ' Rounded squares of the car's current position.
            fieldX = (car(reDrawCarNr).xPos - X0) / boxsize
            fieldY = (car(reDrawCarNr).yPos - Y0) / boxsize
            carLength = car(reDrawCarNr).length
            ' When the car reaches past the last column, the erase range is cut so that it ends at
            ' column 4.
            If fieldX + carLength > 5 Then
                fieldX = 3
                carLength = 2
            End If
            'erase old picture at prevCarA/B
            If prevCarX < car(reDrawCarNr).xPos Then
                For i = prevCarA To fieldX + carLength - 1
                    drawFreeSpace(g, i, prevCarB)
                Next i
                ' After a move to the right, the square just past the car's new end is also
                ' cleared when map shows it empty; drawFreeSpace ignores it when it is past the
                ' board.
                If map(fieldX + car(reDrawCarNr).length, prevCarB) = -1 Then _
                    drawFreeSpace(g, fieldX + car(reDrawCarNr).length, prevCarB)
            ElseIf prevCarX > car(reDrawCarNr).xPos Then
                For i = fieldX To prevCarA + car(reDrawCarNr).length - 1
                    drawFreeSpace(g, i, prevCarB)
                Next i
            ElseIf prevCarY < car(reDrawCarNr).yPos Then
                For i = prevCarB To fieldY + carLength - 1
                    drawFreeSpace(g, prevCarA, i)
                Next i
            ElseIf prevCarY > car(reDrawCarNr).yPos Then
                For i = fieldY To prevCarB + car(reDrawCarNr).length - 1
                    drawFreeSpace(g, prevCarA, i)
                Next i
            End If
            ' Drawn last so that the car lies on top of the cleared squares.
            drawCar(g, car(reDrawCarNr))
            reDrawCar = False
        End If

        ' The xPos test lets the win run once, while the car is still on the board.
        If freePath() And car(redCarNr).xPos < 6 * boxsize + X0 And Not mouse Then ' slide red car out of board
            ' The red car moves one pixel per step from its position to the board's right edge; at
            ' each step the square under it and the next two are cleared, so it leaves no trail,
            ' and squares from column 6 on are skipped.
            k = car(redCarNr).xPos
            For i = k To X0 + 6 * boxsize
                car(redCarNr).xPos = i
                fieldX = (car(redCarNr).xPos - X0) / boxsize - 0.4999
                fieldY = 2
                If fieldX < 6 Then drawFreeSpace(g, fieldX, fieldY)
                If fieldX + 1 < 6 Then drawFreeSpace(g, fieldX + 1, fieldY)
                If fieldX + 2 < 6 Then drawFreeSpace(g, fieldX + 2, fieldY)
                drawCar(g, car(redCarNr))
            Next i
            ' Marks the selected game's record won and stamps it with the current date and time;
            ' apart from ReadScore, this is the only place that sets Won to True.
            game(Int((CardSet_Selection.Value - 1) * 40) + Int(Game_Selection.Value) - 1).Won = True
            game(Int((CardSet_Selection.Value - 1) * 40) + Int(Game_Selection.Value) - 1).wonDateTime = Format(Now, "yyyyMMMdd - HH:mm")
            writeGameStatus(g, game(Int((CardSet_Selection.Value - 1) * 40) + Int(Game_Selection.Value) - 1))
            writeGameLevel(g, game(Int((CardSet_Selection.Value - 1) * 40) + Int(Game_Selection.Value) - 1))
            ' DateAndTime.Timer counts seconds since midnight, so wonTime holds the seconds from
            ' the first press to the win, stored as text.
            endTime = DateAndTime.Timer
            game(Int((CardSet_Selection.Value - 1) * 40) + Int(Game_Selection.Value) - 1).wonTime = endTime - startTime
            ' Saving at once writes the win to the score file, and the menu average is then
            ' refreshed from the updated records.
            writeScore()
            MenuItem10.Text = " " & score("s") & " sec"
        End If
        If ZCarNr > -1 Then
            If freePathZ() And ZCarNr > 0 And car(ZCarNr).nr = ZCarNr And car(ZCarNr).xPos < 6 * boxsize + X0 And Not mouse Then

                ' The second car slides further, to 7 squares plus 10 pixels, clear of the frame,
                ' and this does not mark the game won.
                k = car(ZCarNr).xPos
                For i = k To X0 + 7 * boxsize + 10
                    car(ZCarNr).xPos = i
                    fieldX = (car(ZCarNr).xPos - X0) / boxsize - 0.4999
                    fieldY = 2
                    If fieldX < 7 Then drawFreeSpace(g, fieldX, fieldY)
                    If fieldX + 1 < 7 Then drawFreeSpace(g, fieldX + 1, fieldY)
                    If fieldX + 2 < 7 Then drawFreeSpace(g, fieldX + 2, fieldY)
                    drawCar(g, car(ZCarNr))
                Next i

            End If
        End If
    End Sub

    ''' <summary>
    ''' Changing either selector triggers a full reload, which loads the newly selected puzzle.
    ''' </summary>
    Private Sub Game_Selection_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Game_Selection.ValueChanged
        drawBoard = True
        Me.Invalidate()
    End Sub
    Private Sub CardSet_Selection_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CardSet_Selection.ValueChanged
        drawBoard = True
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' The first paint then does the full load.
    ''' </summary>
    Private Sub RushHour_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        drawBoard = True
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Application.Exit closes the forms and ends the message loop.
    ''' </summary>
    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        Application.Exit()
    End Sub

    ''' <summary>
    ''' After the message box closes, reDrawBoard repaints at the current positions, so the puzzle
    ''' in progress is kept.
    ''' </summary>
    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        MsgBox("Rushhour; (c) J. Smit ; www.puzzlesite.example")
        reDrawBoard = True
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' A resize must recompute boxsize and the origin, so it requests the full reload, which also
    ''' resets the cars.
    ''' </summary>
    Private Sub RushHour_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        drawBoard = True
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Regaining focus also triggers a full reload, including a fresh read of the score file.
    ''' </summary>
    Private Sub RushHour_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        drawBoard = True
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Requests the full reload, putting the current puzzle back at its start and the clock back at
    ''' zero.
    ''' </summary>
    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        drawBoard = True
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Asks for confirmation. On Yes it clears every record's win data, deletes the score file and
    ''' returns both selectors to 1; the full reload is requested before the reset, but Paint runs
    ''' only after this handler returns, so it draws the cleared state.
    ''' </summary>
    Private Sub MenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem5.Click
        Dim ans As MsgBoxResult

        ans = MsgBox("Deleting all scores!" & nl & "Are you sure?", MsgBoxStyle.YesNo)

        If ans = MsgBoxResult.Yes Then
            drawBoard = True
            Me.Invalidate()
            ResetGamesWon()
            If File.Exists(scoreFile) Then File.Delete(scoreFile)
            Game_Selection.Value = 1
            CardSet_Selection.Value = 1
        Else
            reDrawBoard = True
            Me.Invalidate()
        End If

    End Sub

    ''' <summary>
    ''' Summarises the records: "s" gives the average solving time in whole seconds over won games,
    ''' "g" the number of won games and "t" the total time. Any other letter gives 0, and so does
    ''' having no wins. Times are read with Val, so records with an empty time add 0.
    ''' </summary>
    Function score(ByVal type As Char)
        Dim totalTime As Double = 0
        Dim gamesWon As Double = 0
        Select Case type
            Case Is = "s"
                For i = 0 To maxGame
                    totalTime = totalTime + Val(game(i).wonTime) 'completed games
                    If game(i).Won Then gamesWon += 1
                Next i
                If gamesWon > 0 Then
                    ' Int drops the fraction: two wins of 40 and 65 seconds average 52.5, which is
                    ' shown as 52.
                    score = Int(totalTime / gamesWon)
                Else
                    score = 0
                End If
                Exit Function
            Case Is = "g"
                For i = 0 To maxGame
                    If game(i).Won Then gamesWon += 1
                Next i
                If gamesWon > 0 Then
                    score = gamesWon
                Else
                    score = 0
                End If
                Exit Function
            Case Is = "t"
                For i = 0 To maxGame
                    totalTime = totalTime + Val(game(i).wonTime) 'completed games
                    If game(i).Won Then gamesWon += 1
                Next i
                If gamesWon > 0 Then
                    score = totalTime
                Else
                    score = 0
                End If
                Exit Function

        End Select
        score = 0
    End Function

    ''' <summary>
    ''' Shows the totals and the current game's time. The game number shown is (set - 1) * 40 +
    ''' card, one more than its record index, and afterwards the board is repainted without
    ''' resetting the cars.
    ''' </summary>
    Private Sub MenuItem10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem10.Click
        MsgBox("average score: " & score("s") & " sec." & nl & nl & "games completed: " & score("g") & nl & "used time: " & score("t") & " sec." & nl & nl & "this game (" & Int((CardSet_Selection.Value - 1) * 40) + Int(Game_Selection.Value) & "): " & game(Int((CardSet_Selection.Value - 1) * 40) + Int(Game_Selection.Value) - 1).wonTime & " sec.")
        reDrawBoard = True
        Me.Invalidate()
    End Sub
End Class
