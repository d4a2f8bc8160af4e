' One real Form1 per test, shown on the display that xvfb-run gives, with its high score kept in a
' folder of its own. Keys go through the form's own KeyDown/KeyUp handlers, the mouse through
' OnMouseMove and frames through GameTimer_Tick; the form's private state is read and set by
' reflection.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class GameDriver
    Implements IDisposable

    Private Const Members As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
    Public ReadOnly Form As Form1
    Public ReadOnly SaveDir As String
    ' Form1 clears these lists but never replaces them, so each is fetched once.
    Public ReadOnly Goats As List(Of Form1.Goat)
    Public ReadOnly Walls As List(Of Form1.Wall)
    Public ReadOnly Bullets As List(Of Form1.Bullet)
    Public ReadOnly Explosions As List(Of Form1.Explosion)
    Public ReadOnly PowerUps As List(Of Form1.PowerUp)
    Public ReadOnly Portals As List(Of Form1.Portal)
    Public ReadOnly DamageTexts As List(Of Form1.DamageText)
    Public ReadOnly Grenades As List(Of Form1.Grenade)

    ''' <summary>
    ''' A saved high score, when given, is written before the form loads. rnd is seeded before
    ''' Form1_Load, so a test run repeats.
    ''' </summary>
    Public Sub New(Optional seed As Integer = 1, Optional savedHighScore As String = Nothing, Optional configHome As String = Nothing)
        If configHome Is Nothing Then configHome = Path.Combine(Path.GetTempPath(), "goat-tests-" & Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", configHome)
        SaveDir = Path.Combine(configHome, "MyGame")
        If savedHighScore IsNot Nothing Then
            Directory.CreateDirectory(SaveDir)
            File.WriteAllText(Path.Combine(SaveDir, "highscore.txt"), savedHighScore)
        End If
        Form = New Form1()
        Me("rnd") = New Random(seed)
        Goats = Me("goats")
        Walls = Me("walls")
        Bullets = Me("bullets")
        Explosions = Me("explosions")
        PowerUps = Me("powerups")
        Portals = Me("portals")
        DamageTexts = Me("damageTexts")
        Grenades = Me("grenades")
        Form.Show()
        ' Frames come from Tick alone, not from the timer's own schedule.
        GameTimer.Enabled = False
    End Sub

    Default Public Property Field(name As String) As Object
        Get
            Return GetType(Form1).GetField(name, Members).GetValue(Form)
        End Get
        Set(value As Object)
            GetType(Form1).GetField(name, Members).SetValue(Form, value)
        End Set
    End Property

    Public Function [Call](name As String, ParamArray args() As Object) As Object
        Try
            Return GetType(Form1).GetMethod(name, Members).Invoke(Form, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    Public ReadOnly Property GameTimer As Timer
        Get
            Return CType(GetType(Form1).GetProperty("GameTimer", Members).GetValue(Form), Timer)
        End Get
    End Property

    Public Sub Key(k As Keys)
        [Call]("OnKeyDown", New KeyEventArgs(k))
    End Sub

    Public Sub KeyUp(k As Keys)
        [Call]("OnKeyUp", New KeyEventArgs(k))
    End Sub

    Public Sub Mouse(x As Integer, y As Integer)
        [Call]("OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, x, y, 0))
    End Sub

    Public Sub Tick(Optional frames As Integer = 1)
        For i = 1 To frames
            [Call]("GameTimer_Tick", GameTimer, EventArgs.Empty)
        Next
    End Sub

    ''' <summary>
    ''' Runs the action and answers No to every dialog it opens, returning "caption|text" of each.
    ''' </summary>
    Public Shared Function Dialogs(action As Action, Optional whileOpen As Action = Nothing) As List(Of String)
        Dim seen As New List(Of String)
        Dim closer As New Timer With {.Interval = 30}
        AddHandler closer.Tick,
            Sub()
                For Each d In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                    Dim texts = d.GetType().GetFields(Members).Where(Function(fi) fi.FieldType Is GetType(String)).Select(Function(fi) fi.GetValue(d))
                    seen.Add(d.Text & "|" & String.Join(" ", texts))
                    whileOpen?.Invoke()
                    d.DialogResult = DialogResult.No
                Next
            End Sub
        closer.Start()
        Try
            action()
        Finally
            closer.Dispose()
        End Try
        Return seen
    End Function

    ''' <summary>
    ''' Runs the action on a thread of its own, for code that ends the thread's message loop.
    ''' </summary>
    Public Shared Sub OnOwnThread(action As Action)
        Dim failure As Exception = Nothing
        Dim worker As New Threading.Thread(
            Sub()
                Try
                    action()
                Catch ex As Exception
                    failure = ex
                End Try
            End Sub)
        worker.Start()
        worker.Join()
        If failure IsNot Nothing Then Throw failure
    End Sub

    Public Shared Function Peek(target As Object, name As String) As Object
        Return target.GetType().GetField(name, Members).GetValue(target)
    End Function

    Public Shared Function Near(actual As Color, expected As Color) As Boolean
        Return Math.Abs(CInt(actual.R) - expected.R) < 24 AndAlso Math.Abs(CInt(actual.G) - expected.G) < 24 AndAlso Math.Abs(CInt(actual.B) - expected.B) < 24
    End Function

    ''' <summary>
    ''' Paints one frame through OnPaint into a 900x700 bitmap.
    ''' </summary>
    Public Function Paint() As Bitmap
        Dim bmp As New Bitmap(900, 700)
        Using g = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            [Call]("OnPaint", New PaintEventArgs(g, New Rectangle(0, 0, 900, 700)))
        End Using
        Return bmp
    End Function

    ''' <summary>
    ''' Starts a game from the menu, then clears the level down to the goats given (or one healthy
    ''' goat out in a corner, so the shop stays shut) with the player at (300, 300).
    ''' </summary>
    Public Sub StartCalm(ParamArray keep() As Form1.Goat)
        Key(Keys.Enter)
        Walls.Clear()
        [Call]("BuildGrid")
        Goats.Clear()
        If keep.Length = 0 Then keep = {New Form1.Goat With {.X = 840, .Y = 20}}
        Goats.AddRange(keep)
        Bullets.Clear()
        Explosions.Clear()
        PowerUps.Clear()
        Portals.Clear()
        DamageTexts.Clear()
        Me("playerX") = 300
        Me("playerY") = 300
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Form.IsDisposed Then Form.Dispose()
    End Sub
End Class
