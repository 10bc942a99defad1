Imports Rushhour_WM5

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class RushHourTests
    Implements IDisposable

    Private ReadOnly folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
    Private ReadOnly startFolder As String = Environment.CurrentDirectory
    Private ReadOnly form As New RushHour

    Public Sub New()
        ' The score file is read and written in the current folder.
        IO.Directory.CreateDirectory(folder)
        Environment.CurrentDirectory = folder
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        Environment.CurrentDirectory = startFolder
        IO.Directory.Delete(folder, True)
    End Sub

    Private Sub ShowBoard()
        form.Show()
        form.Refresh()
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub StartShowsSetOneGameOne()
        ShowBoard()
        Assert.Equal("RushHour v4.3", form.Text)
        Assert.Equal(8, form.amount)
        Dim red As RushHour.RHcar = form.car(form.redCarNr)
        Assert.Equal("X"c, red.type)
        ' Portrait: squares of a seventh of the window's width, from X0 = 10 and Y0 = 0.86 square.
        Dim box As Integer = Int(form.Bounds.Width / 7)
        Assert.Equal(10 + 1 * box, red.xPos)
        Assert.Equal(Int(box * 0.86) + 2 * box, red.yPos)
        Assert.Equal("Beginner", form.game(0).levelDesc)
    End Sub
End Class
