' Shows a small always-on-top keypad that builds a number of at most four digits and types it into
' the window that was last in the foreground. A mouse click never activates the form, and its
' buttons cannot take focus, so the other window keeps the input. A timer remembers the latest
' foreground window other than the keypad. It joins this thread's input to that window's thread
' and hands the foreground back to it whenever the keypad gains it. The send key runs that step
' again before typing, so the keys land in the remembered window.
Option Strict On

Imports System.Runtime.InteropServices

Public Class Form1
    ''' <summary>
    ''' Pairs a button caption with the value put in its Tag; Button_Click tells the clear and send
    ''' keys apart by that value's ToString text.
    ''' </summary>
    Private Class Key
        Private _Text As String
        Private _Code As Object

        Public Sub New(ByVal Text As String, ByVal Code As Object)
            _Text = Text
            _Code = Code
        End Sub

        Public ReadOnly Property Text() As String
            Get
                Return _Text
            End Get
        End Property

        Public ReadOnly Property Code() As Object
            Get
                Return _Code
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Three columns by four rows give one cell for each of the twelve keys, sized evenly by the
    ''' shadowed count setters.
    ''' </summary>
    Private TableLayoutPanel1 As New ExTableLayoutPanel(3, 4)

    Private Const WM_MOUSEACTIVATE As Integer = &H21
    Private Const MA_NOACTIVATE As Integer = 3

    <DllImport("user32.dll", EntryPoint:="GetForegroundWindow")> Private Shared Function GetForegroundWindow() As IntPtr
    End Function
    <DllImport("user32.dll", EntryPoint:="SetForegroundWindow")> Private Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Integer
    End Function
    <DllImport("user32.dll", EntryPoint:="GetWindowThreadProcessId")> Private Shared Function GetWindowThreadProcessId(ByVal hwnd As IntPtr, ByRef lpdwProcessId As Integer) As Integer
    End Function
    <DllImport("user32.dll", EntryPoint:="AttachThreadInput")> Private Shared Function AttachThreadInput(ByVal idAttach As Integer, ByVal idAttachTo As Integer, ByVal fAttach As Boolean) As Boolean
    End Function

    Private WithEvents Timer1 As New System.Windows.Forms.Timer

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '20120303　追加：縦表示の時の対応

        TableLayoutPanel1.Dock = DockStyle.Bottom

        'フォント変更
        'ボタン数に合わせてフォントサイズの変更が必要
        Dim defaultpointFontSize As Single = 12
        TableLayoutPanel1.Font = New Font(TableLayoutPanel1.Name, defaultpointFontSize)

        TableLayoutPanel1.Height = 200
        Me.Text = "NicoPassテンキー"
        Me.Size = New System.Drawing.Size(200, 270)
        Me.TopMost = True

        Me.Controls.Add(TableLayoutPanel1)

        ' ボタンの配置
        Dim b(11) As System.Windows.Forms.Button

        ' エントリー
        Dim mKEY() As Key = New Key() { _
         New Key("7", SendKeys.wVk.VK_NUMPAD7), New Key("8", SendKeys.wVk.VK_NUMPAD8), New Key("9", SendKeys.wVk.VK_NUMPAD9), _
         New Key("4", SendKeys.wVk.VK_NUMPAD4), New Key("5", SendKeys.wVk.VK_NUMPAD5), New Key("6", SendKeys.wVk.VK_NUMPAD6), _
         New Key("1", SendKeys.wVk.VK_NUMPAD1), New Key("2", SendKeys.wVk.VK_NUMPAD2), New Key("3", SendKeys.wVk.VK_NUMPAD3), _
         New Key("0", SendKeys.wVk.VK_NUMPAD0), New Key("ｸﾘｱ", SendKeys.wVk.VK_CLEAR), New Key("送信", SendKeys.wVk.VK_RETURN)}

        ' Buttons are added in array order and the panel fills each row left to right, so the
        ' first three entries form the top row, 7 8 9.
        For i As Integer = 0 To 11
            b(i) = New ExButton
            With b(i)
                .AutoSize = True
                .Dock = DockStyle.Fill
                .Margin = New System.Windows.Forms.Padding(0)
                .Text = mKEY(i).Text
                .Tag = mKEY(i).Code
                ' A key with empty text would leave its cell blank while the other keys keep their
                ' grid positions.
                If .Text = "" Then
                    .Visible = False
                End If
            End With
            AddHandler b(i).Click, AddressOf Button_Click
        Next
        TableLayoutPanel1.Controls.AddRange(b)

        ' The foreground window is checked again every five seconds.
        Timer1.Interval = 5000
        Timer1.Enabled = True

        ' An immediate call starts tracking the foreground window without waiting for the first
        ' tick.
        Timer1_Tick(sender, e)
    End Sub

    Public Sub Button_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim b As ExButton = CType(sender, ExButton)
        If b.Tag.ToString = "VK_CLEAR" Then
            Me.txtNumber.Text = ""
        ElseIf b.Tag.ToString = "VK_RETURN" Then

            ' Gives the foreground back to the remembered window first, so the keys typed next go
            ' to it and not to the keypad.
            Timer1_Tick(sender, e)

            ' The number is typed but not cleared, so a second press sends it again.
            My.Computer.Keyboard.SendKeys(Me.txtNumber.Text)
        Else
            ' Only the last four digits are kept: with "1234" shown, pressing 5 drops the first
            ' character and gives "2345".
            If Me.txtNumber.Text.Length >= 4 Then
                Me.txtNumber.Text = Me.txtNumber.Text.Substring(1, 3) + b.Text
            Else
                Me.txtNumber.Text += b.Text
            End If
        End If

    End Sub

    ''' <summary>
    ''' Static locals keep their values across calls, so the timer and the send key share one record
    ''' of the last foreground window and the attached thread.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        '前面に留めるため

        Static threadID As Integer = GetWindowThreadProcessId(Me.Handle, Nothing)

        Static before As IntPtr = IntPtr.Zero
        Static attached As Integer = 0
        Dim current As IntPtr = GetForegroundWindow()

        ' If the keypad itself became foreground, the recorded window is made foreground again and
        ' the record is left unchanged.
        If current = Me.Handle AndAlso before <> IntPtr.Zero Then
            SetForegroundWindow(before)
        ElseIf current <> before Then

            Dim currentThreadID As Integer = GetWindowThreadProcessId(current, Nothing)
            ' Joins this thread's input to the new foreground window's thread, which lets the
            ' later SetForegroundWindow call return focus to it, after leaving the last one's.
            If attached <> 0 Then AttachThreadInput(threadID, attached, False)
            AttachThreadInput(threadID, currentThreadID, True)
            attached = currentThreadID
            before = current
        End If
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Answering mouse activation with MA_NOACTIVATE lets the click reach the buttons while the
        ' form stays inactive, so the target window keeps keyboard focus.
        If m.Msg = WM_MOUSEACTIVATE Then
            m.Result = New IntPtr(MA_NOACTIVATE)
        Else
            MyBase.WndProc(m)
        End If
    End Sub

    Private Sub txtNumber_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNumber.TextChanged


    End Sub

End Class

Public Class ExTableLayoutPanel
    Inherits TableLayoutPanel
    ''' <summary>
    ''' Double buffering, with all painting done in WM_PAINT, reduces flicker as the grid resizes.
    ''' </summary>
    Public Sub New()
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
    End Sub
    Public Sub New(ByVal ColumnCountValue As Integer, ByVal RowCountValue As Integer)
        Me.New()
        Me.ColumnCount = ColumnCountValue
        Me.RowCount = RowCountValue
    End Sub
    Public Shadows Property RowCount() As Integer
        Get
            Return MyBase.RowCount
        End Get
        Set(ByVal Value As Integer)
            MyBase.RowCount = Value
            ' Old styles are cleared and every row gets the same percent value, so four rows each
            ' take a quarter of the height.
            Me.RowStyles.Clear()
            For i As Integer = 0 To Value - 1
                Me.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
            Next
        End Set
    End Property
    Public Shadows Property ColumnCount() As Integer
        Get
            Return MyBase.ColumnCount
        End Get
        Set(ByVal Value As Integer)
            ' Columns follow the same rule, so three columns each take a third of the width.
            MyBase.ColumnCount = Value
            Me.ColumnStyles.Clear()
            For i As Integer = 0 To Value - 1
                Me.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
            Next
        End Set
    End Property
End Class

Public Class ExButton
    Inherits System.Windows.Forms.Button
    Private OwnFont As Font
    Public Sub New()
        ' A non-selectable button does not take focus when clicked, which works together with the
        ' form's no-activate handling.
        Me.SetStyle(ControlStyles.Selectable, False)
    End Sub
    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        ' The font follows the smaller side: at 96 DPI a 66 by 50 pixel button uses its height, 50
        ' * 72 / 96 = 37.5 points, halved to 18.75. IIf evaluates both conversions before it
        ' chooses one.
        Dim FontSize As Single = CType(IIf(Me.Height < Me.Width, Me.PixelsToPoints(Me.Height, True), Me.PixelsToPoints(Me.Width, False)), Single)
        Dim OldFont As Font = OwnFont
        Me.Font = New Font(Me.Font.Name, FontSize * 0.5!)
        ' The font of the last resize is freed once the button no longer holds it.
        OwnFont = Me.Font
        If OldFont IsNot Nothing AndAlso OldFont IsNot OwnFont Then OldFont.Dispose()
        MyBase.OnResize(e)
    End Sub
    Private Function PixelsToPoints(ByVal Pixels As Single, ByVal fVertical As Boolean) As Single
        Dim g As Graphics = CreateGraphics()
        Dim DpiValue As Single = CType(IIf(fVertical, g.DpiY, g.DpiX), Single)
        g.Dispose()
        ' A point is 1/72 inch, so the pixels times 72, divided by the dots per inch of the chosen
        ' axis, give the size in points.
        Return Pixels * 72 / DpiValue
    End Function
End Class
