Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Xunit

' Each test shows a new Form1 as the program does, and clicks its keys through their Click event.
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' These two calls let the tests choose which window is in front and then read which one is in
    ''' front after a send. SetForegroundWindow's return value is ignored throughout.
    ''' </summary>
    <DllImport("user32.dll")> Private Shared Function GetForegroundWindow() As IntPtr
    End Function
    <DllImport("user32.dll")> Private Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Integer
    End Function

    Private ReadOnly other As New Form
    Private ReadOnly f As New Form1

    ''' <summary>
    ''' Other is shown and brought to the front before Form1 appears, because the send test expects
    ''' that earlier window to come back.
    ''' </summary>
    Public Sub New()
        other.Show()
        SetForegroundWindow(other.Handle)
        f.Show()
    End Sub

    ' Hidden, not disposed: Form1's timer goes on ticking, and a hidden form is never in front.
    Public Sub Dispose() Implements IDisposable.Dispose
        f.Hide()
        other.Hide()
    End Sub

    Private ReadOnly Property Panel() As ExTableLayoutPanel
        Get
            ' Single fails the test if the form holds no panel or more than one.
            Return f.Controls.OfType(Of ExTableLayoutPanel)().Single()
        End Get
    End Property

    Private ReadOnly Property Entry() As TextBox
        Get
            Return f.Controls.OfType(Of TextBox)().Single()
        End Get
    End Property

    Private Sub Click(ByVal ParamArray texts() As String)
        For Each text As String In texts
            ' Keys are found by caption, and Single fails if a caption is unknown or shared by two
            ' keys.
            Dim key = Panel.Controls.Cast(Of Control)().Single(Function(b) b.Text = text)
            ' OnClick is protected, so it is reached through reflection. This runs the key's Click
            ' handlers without mouse input or a change of focus.
            GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(key, {EventArgs.Empty})
        Next
    End Sub

    <Fact>
    Public Sub StartShowsTopMostKeypadInOrder()
        Assert.Equal("NicoPassテンキー", f.Text)
        Assert.True(f.TopMost)
        Assert.Equal(4, Entry.MaxLength)
        Assert.Equal({DockStyle.Top, DockStyle.Bottom}, {Entry.Dock, Panel.Dock})
        Assert.Equal({3, 4}, {Panel.ColumnCount, Panel.RowCount})
        ' Top * 1000 + Left sorts the keys row by row, left to right, while every Left stays below
        ' 1000. For example, Top 50 and Left 120 gives 50120.
        Dim keys = Panel.Controls.Cast(Of Control)().OrderBy(Function(b) b.Top * 1000 + b.Left)
        Assert.Equal({"7", "8", "9", "4", "5", "6", "1", "2", "3", "0", "ｸﾘｱ", "送信"}, keys.Select(Function(b) b.Text))
        Assert.All(keys, Sub(b) Assert.True(TypeOf b Is ExButton AndAlso TypeOf b.Tag Is SendKeys.wVk))
    End Sub

    <Fact>
    Public Sub DigitsKeepTheLastFour()
        Click("1", "2", "3")
        Assert.Equal("123", Entry.Text)
        ' After 12345 the entry holds 2345, so a fifth digit pushes out the oldest digit rather
        ' than being refused.
        Click("4", "5")
        Assert.Equal("2345", Entry.Text)
    End Sub

    <Fact>
    Public Sub ClearEmptiesTheEntry()
        Click("7", "0", "ｸﾘｱ")
        Assert.Equal("", Entry.Text)
    End Sub

    <Fact>
    Public Sub SendPutsTheRememberedWindowBackInFront()
        Click("4", "2")
        ' Form1 is put in front first, so the assertion shows that send moved the remembered
        ' window and did not just leave it there.
        SetForegroundWindow(f.Handle)
        Click("送信")
        Assert.Equal(other.Handle, GetForegroundWindow())
        ' Send leaves the typed digits in the entry.
        Assert.Equal("42", Entry.Text)

        ' A newly focused window is remembered in place of the old one, and nothing is moved.
        Using newer As New Form
            newer.Show()
            SetForegroundWindow(newer.Handle)
            Click("送信")
            Assert.Equal(newer.Handle, GetForegroundWindow())
            SetForegroundWindow(f.Handle)
            Click("送信")
            Assert.Equal(newer.Handle, GetForegroundWindow())
        End Using
    End Sub

    <Fact>
    Public Sub ClickDoesNotTakeTheFocus()
        Dim m As Message = Message.Create(f.Handle, &H21, IntPtr.Zero, IntPtr.Zero)
        Dim args() As Object = {m}
        ' Message is a structure passed by reference through reflection, so the result must be
        ' read back from args(0), not from m.
        GetType(Form1).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, args)
        Assert.Equal(New IntPtr(3), CType(args(0), Message).Result)
        Assert.All(Panel.Controls.Cast(Of Control)(), Sub(b) Assert.False(b.CanSelect))
    End Sub

    <Fact>
    Public Sub KeyFontIsHalfTheShorterSideAndCellsAreEqual()
        ' One size is wider than tall and the other taller than wide, so both branches of the
        ' shorter-side rule run.
        For Each size As Size In {New Size(400, 300), New Size(120, 300)}
            f.ClientSize = size
            For Each sides() As Integer In {Panel.GetColumnWidths(), Panel.GetRowHeights()}
                ' A spread of one pixel allows for rounding when the size does not divide evenly
                ' among the cells.
                Assert.InRange(sides.Max() - sides.Min(), 0, 1)
            Next
            For Each b As Control In Panel.Controls
                Using g As Graphics = b.CreateGraphics()
                    ' The shorter side is converted from pixels to points as pixels * 72 / dpi.
                    ' For example, a button 48 pixels high and wider than tall at 96 dpi gives 36
                    ' points, so its font must be 18 points.
                    Dim points As Single = If(b.Height < b.Width, b.Height * 72 / g.DpiY, b.Width * 72 / g.DpiX)
                    Assert.Equal(points / 2, b.Font.SizeInPoints, 2)
                End Using
            Next
        Next
    End Sub
End Class
