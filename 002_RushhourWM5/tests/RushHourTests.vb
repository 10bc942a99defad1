Imports System.IO
Imports Rushhour_WM5

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The RushHour form, with pointer input through its own mouse events.
Public Class TestBoard
    Inherits RushHour

    ''' <summary>
    ''' Sends a press at the start, a move to the end point and a release there. With
    ''' MouseButtons.None only the move is sent, which acts as a hover. Refresh repaints at once
    ''' before returning.
    ''' </summary>
    Public Sub Pointer(ByVal buttons As MouseButtons, ByVal x As Integer, ByVal y As Integer, ByVal toX As Integer, ByVal toY As Integer)
        If buttons <> MouseButtons.None Then OnMouseDown(New MouseEventArgs(buttons, 1, x, y, 0))
        ' When start and end are the same, no move is sent, so the call is a plain tap.
        If toX <> x Or toY <> y Then OnMouseMove(New MouseEventArgs(buttons, 0, toX, toY, 0))
        If buttons <> MouseButtons.None Then OnMouseUp(New MouseEventArgs(buttons, 1, toX, toY, 0))
        Refresh()
    End Sub
End Class

Public Class RushHourTests
    Implements IDisposable

    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly startFolder As String = Environment.CurrentDirectory
    Private form As New TestBoard

    Public Sub New()
        ' The score file is read and written in the current folder.
        Directory.CreateDirectory(folder)
        ' RushHour.scoreFile then resolves inside the temp folder, so tests never touch a real
        ' score file.
        Environment.CurrentDirectory = folder
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The form is disposed before the folder is deleted and the original current folder is
        ' restored.
        form.Dispose()
        Environment.CurrentDirectory = startFolder
        Directory.Delete(folder, True)
    End Sub

    Private Sub ShowBoard()
        form.Show()
        form.Refresh()
        ' DoEvents handles pending messages so the form has loaded and painted before assertions
        ' run.
        Application.DoEvents()
    End Sub

    ' Portrait: squares of a seventh of the window's width.
    Private Function Box() As Integer
        ' Int truncates: a width of 240 gives 34.
        Return Int(form.Bounds.Width / 7)
    End Function

    ' The pixel edges of a column and a row in portrait, from X0 = 10 and Y0 = 0.86 square.
    Private Function ColumnX(ByVal column As Integer) As Integer
        ' With a box of 34, column 1 starts at 10 + 34 = 44.
        Return 10 + column * Box()
    End Function

    Private Function RowY(ByVal row As Integer) As Integer
        ' With a box of 34, Int(29.24) = 29, so row 2 starts at 29 + 68 = 97.
        Return Int(Box() * 0.86) + row * Box()
    End Function

    ' Writes a score file of the given version with the given records.
    Private Sub WriteScores(ByVal version As String, ByVal ParamArray records() As String)
        ' The file holds a version line, two header lines, the records and an END OF FILE line.
        File.WriteAllLines(RushHour.scoreFile, {"version : " & version, "Scores:", "#, Done, Moves, DateTime, Score"}.Concat(records).Concat({"END OF FILE"}))
    End Sub

    Private Function Car(ByVal type As Char) As RushHour.RHcar
        ' Only the first amount entries of car are in use.
        Return form.car.Take(form.amount).Single(Function(c) c.type = type)
    End Function

    Private Function Positions() As Point()
        Return form.car.Take(form.amount).Select(Function(c) New Point(c.xPos, c.yPos)).ToArray()
    End Function

    ' Drags a car by a number of squares along its own direction, from the middle of its first square.
    Private Sub Drag(ByVal type As Char, ByVal squares As Double)
        Dim x As Integer = Car(type).xPos + Box() \ 2
        Dim y As Integer = Car(type).yPos + Box() \ 2
        ' CInt rounds: 0.7 square of 34 pixels is 23.8, giving 24. A negative count drags left or
        ' up.
        Dim length As Integer = CInt(squares * Box())
        ' A car with dir 2 is dragged along x, any other along y.
        If Car(type).dir = 2 Then
            form.Pointer(MouseButtons.Left, x, y, x + length, y)
        Else
            form.Pointer(MouseButtons.Left, x, y, x, y + length)
        End If
    End Sub

    <Fact>
    Public Sub StartShowsSetOneGameOne()
        ShowBoard()
        Assert.Equal("RushHour v4.3", form.Text)
        Assert.Equal(8, form.amount)
        Dim red As RushHour.RHcar = form.car(form.redCarNr)
        Assert.Equal("X"c, red.type)
        Assert.Equal(ColumnX(1), red.xPos)
        Assert.Equal(RowY(2), red.yPos)
        Assert.Equal("Beginner", form.game(0).levelDesc)
    End Sub

    <Fact>
    Public Sub SpinnersLoadTheirBoard()
        ShowBoard()
        form.CardSet_Selection.Value = 3
        form.Game_Selection.Value = 5
        form.Refresh()
        Assert.Equal(84, form.game(84).Nr)
        Assert.Equal(8, form.amount)
        Assert.Equal("Y"c, form.car(form.redCarNr).type)
        Assert.Equal("Intermediate", form.game(84).levelDesc)
        Assert.Equal(Color.Orange, form.game(84).levelColor)
    End Sub

    <Fact>
    Public Sub CarsMoveOnlyWhenDraggedAndStopAtOthersAndSnapToSquares()
        ShowBoard()
        Dim start As Integer = Car("X"c).xPos
        ' A move with no button pressed must not shift the car.
        form.Pointer(MouseButtons.None, start + 5, Car("X"c).yPos + 5, start + 60, Car("X"c).yPos + 5)
        Assert.Equal(start, Car("X"c).xPos)
        ' Car A, at column 0 of row 0, is stopped by car O at column 5.
        Drag("A"c, 5)
        Assert.Equal(ColumnX(3), Car("A"c).xPos)
        Dim hover As Integer = Car("A"c).xPos + Box() \ 2
        form.Pointer(MouseButtons.None, hover, Car("A"c).yPos + 5, hover - 2 * Box(), Car("A"c).yPos + 5)
        Assert.Equal(ColumnX(3), Car("A"c).xPos)
        ' Car Q, at row 1 of column 3, released 0.7 square further down.
        Drag("Q"c, 0.7)
        ' A drag of 0.7 square snaps the car to the next whole row.
        Assert.Equal(RowY(2), Car("Q"c).yPos)
        ' A tap on an empty square moves nothing.
        Dim emptyX As Integer = ColumnX(5) + Box() \ 2
        Dim emptyY As Integer = RowY(5) + Box() \ 2
        Dim before() As Point = Positions()
        form.Pointer(MouseButtons.Left, emptyX, emptyY, emptyX, emptyY)
        Assert.Equal(before, Positions())
    End Sub

    <Fact>
    Public Sub SolvingABoardKeepsItsWinInTheScoreFile()
        ' A version 4.4 file is kept and its record 1 is loaded as game(1); the 4.3 file in the
        ' next test is deleted.
        WriteScores("4.4", "1, True, 0, 2026Dec15 - 22:00, 20 #")
        ShowBoard()
        ' The letter picks the car, and Val reads the signed square count: "C-3" drags C three
        ' squares back.
        For Each move As String In {"A1", "P-1", "B-1", "C-3", "O3", "R-2", "Q2"}
            ' Checking before each move shows the win comes only from the last one.
            Assert.False(form.game(0).Won)
            Drag(move(0), Val(move.Substring(1)))
        Next
        Dim won As RushHour.RHgame = form.game(0)
        Assert.True(won.Won)
        Assert.NotEmpty(won.wonDateTime)
        Assert.True(IsNumeric(won.wonTime))
        ' The menu shows the average of both solved boards: a time of 14 gives Int((14 + 20) / 2)
        ' = 17, shown as " 17 sec".
        Assert.Equal(" " & Int((Val(won.wonTime) + 20) / 2) & " sec", form.MenuItem10.Text)
        ' A later tap and repaint do not win the board again.
        Dim written() As String = File.ReadAllLines(RushHour.scoreFile)
        Threading.Thread.Sleep(50)
        form.Pointer(MouseButtons.Left, ColumnX(0) + 5, RowY(5) + 5, ColumnX(0) + 5, RowY(5) + 5)
        Assert.Equal(won.wonTime, form.game(0).wonTime)
        ' The file is unchanged after the tap, so the win was not saved a second time.
        Assert.Equal(written, File.ReadAllLines(RushHour.scoreFile))

        form.Dispose()
        ' A new form reads the file back, restoring game 0's win and keeping the old record for
        ' game 1.
        form = New TestBoard
        ShowBoard()
        Assert.Equal(won.wonDateTime, form.game(0).wonDateTime)
        Assert.Equal(won.wonTime, form.game(0).wonTime)
        Assert.True(form.game(1).Won)
        Assert.Equal("20", form.game(1).wonTime)
    End Sub

    <Fact>
    Public Sub ScoreFileOfAnotherVersionIsDeleted()
        WriteScores("4.3", "1, True, 0, 2026Dec15 - 22:00, 20 #")
        ShowBoard()
        Assert.False(File.Exists(RushHour.scoreFile))
        Assert.False(form.game(1).Won)
    End Sub

    <Fact>
    Public Sub ScoreAveragesTheSolvedBoards()
        WriteScores("4.4", "1, True, 0, 2026Dec15 - 22:00, 30 #", "45, True, 0, 2026Dec15 - 22:05, 45 #")
        ShowBoard()
        ' Two solved boards of 30 and 45 seconds give a total of 75, a count of 2 and an average
        ' of Int(75 / 2) = 37.
        Assert.Equal(37, form.score("s"))
        Assert.Equal(2, form.score("g"))
        Assert.Equal(75, form.score("t"))
        Assert.Equal(" 37 sec", form.MenuItem10.Text)
    End Sub

    <Fact>
    Public Sub LandscapeSizesTheBoardFromTheHeight()
        form.Size = New Size(320, 240)
        ShowBoard()
        ' With a height of 240, the box is Int(28.9) = 28. The red car's x is then 10 + 28 = 38,
        ' and its y is Int(36.4) + 56 = 92.
        Dim landscapeBox As Integer = Int(form.Bounds.Height / 8.3)
        Assert.Equal(10 + 1 * landscapeBox, form.car(form.redCarNr).xPos)
        Assert.Equal(Int(landscapeBox * 1.3) + 2 * landscapeBox, form.car(form.redCarNr).yPos)
    End Sub
End Class
