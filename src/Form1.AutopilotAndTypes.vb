' Runs the autopilot player, draws bananas, picks random goat titles and cries, and declares the
' game's object types and a keyboard menu. MovePlayerAI is called once per tick and works on
' shared fields of the form: the player's position and velocity, the goats and bullets lists,
' shootCooldown, the shared rnd, and the AI counters. It steers the player towards healthy goats
' and away from infected ones, shoots at infected goats, and sends each new position through
' ResolveWallCollision. Each nested type keeps its own timers and counters. Most of them change
' only when their Update or Hit method is called, and Goat, Explosion and DamageText change only
' through code outside them.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Moves the player one tick. A worked case: with the nearest healthy goat 100 px to the right
    ''' and one infected goat 100 px to the left, the pull is (2, 0) and the push is (3, 0), so the
    ''' step is (5, 0). That step is scaled to (1, 0) and adds 0.7 to playerVX.
    ''' </summary>
    Private Sub MovePlayerAI()

        Dim repX As Double = 0
        Dim repY As Double = 0

        Dim nearestDX As Double = 0
        Dim nearestDY As Double = 0

        Dim nearestGoat As Goat = Nothing
        ' A distance larger than any on the field, so the first healthy goat always becomes the
        ' nearest one.
        Dim nearestDist As Double = 999999

        For Each g In goats

            If g.Alive AndAlso Not g.Infected Then

                Dim dx = g.X - playerX
                Dim dy = g.Y - playerY

                Dim d = Math.Sqrt(dx * dx + dy * dy)

                If d < nearestDist Then

                    nearestDist = d
                    nearestGoat = g

                End If

            End If

        Next

        ' With no healthy goat left, the pull stays (0, 0) and only the push from infected goats
        ' moves the player.
        If nearestGoat IsNot Nothing Then

            nearestDX = nearestGoat.X - playerX
            nearestDY = nearestGoat.Y - playerY

        End If


        'GOAT SEPARATION
        For Each g In goats
            If g.Infected AndAlso g.Alive Then

                Dim dx = playerX - g.X
                Dim dy = playerY - g.Y
                Dim d = Math.Sqrt(dx * dx + dy * dy)

                ' Each infected goat within 200 px adds a push of length 3 away from itself,
                ' whatever its distance. The d > 0 test stops a divide by zero when the goat sits
                ' exactly on the player.
                If d < 200 AndAlso d > 0 Then
                    repX += (dx / d) * 3
                    repY += (dy / d) * 3
                End If
            End If
        Next

        ' The pull grows with distance at 0.02 per pixel. It matches one infected goat's push of 3
        ' only when the healthy goat is 150 px away.
        Dim moveX As Double = nearestDX * 0.02 + repX
        Dim moveY As Double = nearestDY * 0.02 + repY

        Dim length = Math.Sqrt(moveX * moveX + moveY * moveY)

        ' The step is scaled to length 1, so only its direction matters. A zero step, where pull
        ' and push cancel, is left as it is to avoid dividing by zero.
        If length > 0 Then
            moveX /= length
            moveY /= length
        End If

        playerVX += moveX * 0.7
        playerVY += moveY * 0.7

        ' The cap applies before damping. With steady thrust, v = 0.85(v + 0.7) settles near 3.97,
        ' so the cap of 5 matters only when the velocity was set higher elsewhere.
        Dim maxSpeed As Double = 5

        Dim speed = Math.Sqrt(playerVX * playerVX + playerVY * playerVY)

        If speed > maxSpeed Then
            playerVX = (playerVX / speed) * maxSpeed
            playerVY = (playerVY / speed) * maxSpeed
        End If

        'SMOOTH RELEASE
        playerVX *= 0.85
        playerVY *= 0.85

        'APPLY MOVEMENT
        playerX += playerVX
        playerY += playerVY

        ' The position is packed into a 30x30 box and replaced by the point that
        ' ResolveWallCollision returns.
        Dim playerRect As New Rectangle(playerX, playerY, 30, 30)
        Dim p As Point = ResolveWallCollision(playerRect)

        playerX = p.X
        playerY = p.Y

        'DODGE SHOOTING

        For i As Integer = 0 To goats.Count - 1

            Dim g = goats(i)

            If g.Infected AndAlso g.Alive Then

                Dim dx = g.X - playerX
                Dim dy = g.Y - playerY

                Dim d = Math.Sqrt(dx * dx + dy * dy)

                ' Setting the cooldown to 10 stops any later goat in the same loop from firing. So
                ' at most one bullet leaves per call.
                If d < 400 AndAlso shootCooldown = 0 Then

                    'THROW BULLET

                    length = Math.Sqrt(dx * dx + dy * dy)

                    ' Only a fired shot scales dx and dy to length 1. Below this point they may be
                    ' scaled or raw, but the code after it looks only at their signs.
                    dx /= length
                    dy /= length

                    ' The bullet starts at offset (12, 12) from the player's corner, near the
                    ' middle of the 30x30 body. It moves 1 px per update along the unit direction.
                    bullets.Add(New Bullet With {
            .X = playerX + 12,
            .Y = playerY + 12,
            .DX = dx,
            .DY = dy
        })

                    shootCooldown = 10

                End If

                ' An unchanged position since the last recorded one means walls or opposing forces
                ' pinned the player. That picks a new random step count and direction codes: 1 for
                ' a positive offset and 2 for a negative one.
                If playerX = lastPlayerX And playerY = lastPlayerY Then

                    AIstepsLeft = rnd.Next(1, AIdist)

                    'SET DIRECTION
                    If dx > 0 Then AIdirX = 1
                    If dx < 0 Then AIdirX = 2

                    If dy > 0 Then AIdirY = 1
                    If dy < 0 Then AIdirY = 2

                    ' The upper bound of the step count grows by one each time the player is
                    ' stuck, up to 4000 plus 10 per level.
                    If AIdist < 4000 + level * 10 Then AIdist += 1

                Else

                    ' When the player is not stuck, it is nudged 1 px on each axis towards this
                    ' infected goat.
                    If dx > 0 Then playerX += 1
                    If dx < 0 Then playerX -= 1

                    If dy > 0 Then playerY += 1
                    If dy < 0 Then playerY -= 1

                End If

                ' The nudge can push the player into a wall, so collision runs again. The result
                ' is stored as the last position for the next stuck test.
                playerRect = New Rectangle(playerX, playerY, 30, 30)
                p = ResolveWallCollision(playerRect)

                playerX = p.X
                playerY = p.Y

                lastPlayerX = playerX
                lastPlayerY = playerY

            End If

        Next

    End Sub
    ''' <summary>
    ''' Draws a banana about 24x13 px from two gold ellipses offset by (6, -3), plus a brown 3x3
    ''' stem at the right end.
    ''' </summary>
    Sub DrawBanana(g As Graphics, x As Integer, y As Integer)

        Dim bananaYellow As New SolidBrush(Color.Gold)
        Dim bananaOutline As New Pen(Color.DarkGoldenrod, 2)

        'BANANA BODY
        g.FillEllipse(bananaYellow, x, y, 18, 10)
        g.FillEllipse(bananaYellow, x + 6, y - 3, 18, 10)

        g.DrawEllipse(bananaOutline, x, y, 18, 10)
        g.DrawEllipse(bananaOutline, x + 6, y - 3, 18, 10)

        Dim leafDark As New SolidBrush(Color.SaddleBrown)

        'LEAF
        g.FillRectangle(leafDark, x + 20, y - 2, 3, 3)
        ' The brush and pen are made on every call, so they are disposed here to release their GDI
        ' handles.
        bananaYellow.Dispose()
        bananaOutline.Dispose()
        leafDark.Dispose()

    End Sub
    ''' <summary>
    ''' Joins one random word from each list, giving 8 x 7 x 7 = 392 possible titles.
    ''' </summary>
    Private Function GenerateGoatTitle() As String

        Dim prefixes() As String = {
        "SUPREME", "LEGENDARY", "ANCIENT",
        "UNSTOPPABLE", "MIGHTY", "CHAOTIC",
        "GLORIOUS", "FORBIDDEN"
    }

        Dim types() As String = {
        "GOAT", "BLEATER", "HORNED ONE",
        "MOUNTAIN LORD", "GRASS DESTROYER",
        "FARM TYRANT", "BEARD MASTER"
    }

        Dim suffixes() As String = {
        "OF DOOM", "OF THE HILLS", "OF GRASS",
        "OF THE BARNS", "OF CHAOS",
        "OF THE MOUNTAINS", "OF FLUFFY DESTRUCTION"
    }

        Dim title As String =
        prefixes(rnd.Next(prefixes.Length)) & " " &
        types(rnd.Next(types.Length)) & " " &
        suffixes(rnd.Next(suffixes.Length))

        Return title

    End Function
    ''' <summary>
    ''' A cry is drawn from the rare list with a 1 in 200 chance and from the normal list otherwise.
    ''' </summary>
    Private Function GetGoatMessage() As String

        Dim normalMessages() As String = {
        "BAAA!",
        "I regret nothing!",
        "WHY AM I INFECTED?!",
        "THE HUMAN HAS A GUN!",
        "THIS WAS A BAD DAY!",
        "MOO?... WAIT...",
        "I MISS GRASS...",
        "THIS IS NOT A FARM!",
        "WHO STOLE MY GRASS?!",
        "THIS IS A TERRIBLE ADVENTURE!",
        "I BLAME THE FARMER!",
        "WHY ARE THERE EXPLOSIONS?!",
        "THIS WASN'T IN THE CONTRACT!",
        "I SHOULD HAVE STAYED IN THE BARN!",
        "THE GOAT COUNCIL WARNED US!",
        "I NEED A VACATION!",
        "I AM NOT TRAINED FOR THIS!",
        "IS THIS A BOSS FIGHT?!"
    }

        Dim rareMessages() As String = {
        "THIS IS A BUG REPORT!",
        "PLEASE NERF HUMAN!",
        "WHO PROGRAMMED THIS?!",
        "I DEMAND A PATCH!",
        "ACHIEVEMENT UNLOCKED: PANIC!",
        "ERROR: GOAT.EXE HAS STOPPED WORKING!",
        "IS THIS EARLY ACCESS?!",
        "THE GOAT COUNCIL WILL HEAR OF THIS!",
        "WHY IS THE SKY MOVING?!",
        "I REQUIRE MORE GRASS DLC!",
        "PATCH NOTES: GOAT NERFED!",
        "THIS WAS NOT IN THE TUTORIAL!",
        "THE FARM SIMULATION HAS FAILED!",
        "WHO ENABLED HARD MODE?!",
        "SYSTEM MESSAGE: RUN!"
    }

        'SMALL CHANCE FOR A RARE MESSAGE
        If rnd.Next(200) = 0 Then
            Return rareMessages(rnd.Next(rareMessages.Length))
        End If

        Return normalMessages(rnd.Next(normalMessages.Length))

    End Function

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes sure the base form is disposed even if disposing the components
        ' throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.GameTimer = New System.Windows.Forms.Timer(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'GameTimer
        '
        Me.GameTimer.Enabled = True
        Me.GameTimer.Interval = 20
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(667, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(0, 16)
        Me.Label1.TabIndex = 0
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.Label1)
        Me.Name = "Form1"
        Me.Text = "Form1"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub


    ''' <summary>
    ''' A goat's box is 30x30 px from its top-left X, Y, the same size as the player's box.
    ''' </summary>
    Class Goat
        Public Alive As Boolean = True
        Public Infected As Boolean
        Public X, Y As Integer
        Public Speed As Integer = 1
        Public DirX As Integer = 0
        Public DirY As Integer = 0
        Public DamageCooldown As Integer = 0
        Public PanicTimer As Integer = 0
        ''' <summary>
        ''' A queue of waypoints, so the points come out in the order they were added.
        ''' </summary>
        Public Path As New Queue(Of Point)
        Public InfectionTimer As Integer = 0
        Public IsBoss As Boolean = False
        Public Health As Integer = 1
        Public MutationType As Integer = 0
        Public PathCooldown As Integer = 0
        Public VX As Double = 0
        Public VY As Double = 0
        Public ChargeTimer As Integer = 0
        Public Charging As Boolean = False

        Function Rect() As Rectangle
            Return New Rectangle(X, Y, 30, 30)
        End Function
    End Class
    ''' <summary>
    ''' With no explicit values, Pistol through BananaLauncher are numbered 0 to 4.
    ''' </summary>
    Public Enum WeaponType
        Pistol
        Shotgun
        MachineGun
        Sniper
        BananaLauncher
    End Enum
    Class Bullet
        Public X, Y As Double
        Public DX, DY As Double
        Public WobbleTimer As Integer = 0
        Public IsConfused As Boolean = False
        Public Bounced As Boolean
        Public IsBanana As Boolean

        ''' <summary>
        ''' Moves first, then has a 1 in 300 chance each update to start a 60-update wobble. During
        ''' the wobble, each axis of the direction gets a random change in [-1, 1). The direction is
        ''' never scaled back to length 1, so the wobble can change the bullet's speed as well as
        ''' its heading.
        ''' </summary>
        Sub Update(rng As Random)

            X += DX
            Y += DY

            If IsConfused = False AndAlso rng.Next(300) = 1 Then
                IsConfused = True
                WobbleTimer = 60
            End If

            If IsConfused Then
                DX += (rng.NextDouble() - 0.5) * 2
                DY += (rng.NextDouble() - 0.5) * 2
                WobbleTimer -= 1

                If WobbleTimer <= 0 Then IsConfused = False
            End If

        End Sub
    End Class

    Class Explosion
        Public X, Y As Integer
        Public Size As Integer = 10
        Public Life As Integer = 20
        Public IsPartyExplosion As Boolean = False
    End Class
    Class PowerUp
        Public X As Integer
        Public Y As Integer
        Public Type As Integer
        Public Life As Integer = 600
        Public IsShy As Boolean = False
        Public Speed As Integer = 4
        Function Rect() As Rectangle
            Return New Rectangle(X, Y, 20, 20)
        End Function
        ''' <summary>
        ''' The 1 in 4 roll runs on every update, and nothing here sets IsShy back to False, so a
        ''' power-up turns shy within a few ticks.
        ''' </summary>
        Sub Update(playerX As Integer, playerY As Integer, rng As Random)
            If rng.Next(4) = 0 Then IsShy = True
            If IsShy Then

                Dim dx As Integer = X - playerX
                Dim dy As Integer = Y - playerY
                Dim d As Double = Math.Sqrt(dx * dx + dy * dy)

                ' A shy power-up flees only when the player is within 120 px. Its Speed is split
                ' along the line away from the player and each part is rounded by CInt. For
                ' example, Speed 4 with the player straight left gives +4 on X.
                If d < 120 AndAlso d > 0 Then

                    X += CInt(dx / d * Speed)
                    Y += CInt(dy / d * Speed)

                End If

            End If
        End Sub
    End Class
    Class Grenade
        Public X As Single
        Public Y As Single

        Public DX As Double
        Public DY As Double

        Public Timer As Integer = 90
        Public IsPanicking As Boolean = False

        ''' <summary>
        ''' Timer is read but not counted down here. Once it is below 30, each update shifts the
        ''' grenade by -2 to 2 px on each axis. One update in ten also lowers DY by 1 to 3.
        ''' </summary>
        Sub Update(rng As Random)

            If Timer < 30 Then IsPanicking = True

            If IsPanicking Then

                X += rng.Next(-2, 3)   'jitter left/right
                Y += rng.Next(-2, 3)

                'randomly throw it upward every few frames
                If rng.Next(10) = 0 Then
                    DY -= rng.Next(1, 4)
                End If

            End If

        End Sub
    End Class
    Class DamageText
        Public X, Y As Integer
        Public Text As String
        Public Life As Integer = 40
    End Class
    Class Portal
        Public X As Integer
        Public Y As Integer
        Public Timer As Integer = 600
        Public SpitCooldown As Integer = 0
        Public LastMessage As String = ""

        ''' <summary>
        ''' A message set here lasts one update: on the next call the 120-update cooldown starts
        ''' counting down and clears LastMessage.
        ''' </summary>
        Sub Update(rng As Random)

            If SpitCooldown > 0 Then
                SpitCooldown -= 1
                LastMessage = ""
                Exit Sub
            End If

            If rng.Next(25) = 0 Then
                Dim portalMessages() As String = {
                "A goat appears!",
                "Portal sneezed!",
                "Something slimy came out...",
                "Oops! Wrong dimension!",
                "You probably shouldn't touch that."
            }
                LastMessage = portalMessages(rng.Next(portalMessages.Length))
                SpitCooldown = 120
            End If

        End Sub
    End Class

    Class Particle
        Public X As Double
        Public Y As Double
        Public VX As Double
        Public VY As Double
        Public Life As Integer
        Public IsPanicking As Boolean = False
        Public PanicTimer As Integer = 0

        ''' <summary>
        ''' Position changes only while panicking, and Life is only read here. A particle with Life
        ''' below 15 has a 1 in 4 chance per update to panic for 10 updates, taking a random walk on
        ''' its velocity.
        ''' </summary>
        Sub Update(rng As Random)

            If Not IsPanicking AndAlso Life < 15 AndAlso rng.Next(4) = 0 Then
                IsPanicking = True
                PanicTimer = 10
            End If

            If IsPanicking Then
                VX += (rng.NextDouble() - 0.5) * 2
                VY += (rng.NextDouble() - 0.5) * 2
                X += VX
                Y += VY

                PanicTimer -= 1
                If PanicTimer <= 0 Then IsPanicking = False

                Exit Sub
            End If

        End Sub
    End Class

    Class Wall
        Public Rect As Rectangle
        Public Type As Integer
        Public LastComplaint As String = ""
        Public ComplaintTimer As Integer = 0

        ''' <summary>
        ''' ComplaintTimer counts down only when the wall is hit, so a complaint is cleared by the
        ''' next hit rather than by time. A new one has a 1 in 8000 chance per hit.
        ''' </summary>
        Sub Hit(rng As Random)

            If ComplaintTimer > 0 Then
                ComplaintTimer -= 1
                LastComplaint = ""
                Exit Sub
            End If

            If rng.Next(8000) = 0 Then
                Dim wallMessages() As String = {
                "Hey!",
                "Watch it!",
                "I'm just a wall!",
                "Rude!",
                "Why me?!",
                "That hurt!"
            }
                LastComplaint = wallMessages(rng.Next(wallMessages.Length))
                ComplaintTimer = 600
            End If

        End Sub
    End Class
    Class MenuItem
        Public Property Text As String
        Public Property Action As Action

        Public Sub New(text As String, action As Action)
            Me.Text = text
            Me.Action = action
        End Sub
    End Class
    Class Menu99
        Private ReadOnly items As List(Of MenuItem)
        Private selectedIndex As Integer = 0

        Public Property MenuFont As Font
        Public Property SelectedBrush As Brush = Brushes.Red
        Public Property NormalBrush As Brush = Brushes.Black

        Public Sub New(items As List(Of MenuItem), font As Font)
            Me.items = items
            Me.MenuFont = font
        End Sub
        ''' <summary>
        ''' Places every item at the left edge that would center the widest line with a "&gt; "
        ''' prefix. The selected item gains the prefix, so the text does not shift sideways when the
        ''' selection moves. Rows are 40 px apart.
        ''' </summary>
        Public Sub Draw2(g As Graphics, screenWidth As Integer, startY As Integer)
            Dim y As Integer = startY

            'First pass: find the widest text
            Dim startX As Integer = 9999
            For i As Integer = 0 To items.Count - 1
                Dim txt = items(i).Text
                txt = "> " & txt
                Dim size = g.MeasureString(txt, MenuFont)
                Dim x As Single = (screenWidth - size.Width) / 2
                If x < startX Then
                    ' The Single position is rounded into the Integer startX.
                    startX = x
                End If
            Next

            'Second pass: draw all items at the same left starting point

            For i As Integer = 0 To items.Count - 1
                Dim txt = items(i).Text

                If i = selectedIndex Then txt = "> " & txt


                Dim brush = If(i = selectedIndex, SelectedBrush, NormalBrush)

                g.DrawString(txt, MenuFont, brush, startX, y)

                y += 40
            Next
        End Sub
        ''' <summary>
        ''' Same layout as Draw2. Random.Next(-1, 1) returns only -1 or 0, so the selected item
        ''' shakes by at most one pixel left and up.
        ''' </summary>
        Public Sub Draw(g As Graphics, screenWidth As Integer, startY As Integer)

            Dim y As Integer = startY

            'First pass: find the widest text
            Dim startX As Integer = 9999
            For i As Integer = 0 To items.Count - 1
                Dim txt = items(i).Text
                txt = "> " & txt
                Dim size = g.MeasureString(txt, MenuFont)
                Dim x As Single = (screenWidth - size.Width) / 2
                If x < startX Then
                    startX = x
                End If
            Next

            'Second pass: draw all items at the same left starting point

            Dim jitter As New Random

            For i As Integer = 0 To items.Count - 1
                Dim txt = items(i).Text

                If i = selectedIndex Then txt = "> " & txt


                Dim brush = If(i = selectedIndex, SelectedBrush, NormalBrush)

                Dim x = startX
                Dim itemY = y

                If i = selectedIndex Then
                    x += jitter.Next(-1, 1)
                    itemY += jitter.Next(-1, 1)
                End If

                g.DrawString(txt, MenuFont, brush, x, itemY)

                y += 40
            Next
        End Sub

        ''' <summary>
        ''' The selection wraps: moving up from the first item goes to the last item, and MoveDown
        ''' wraps the other way.
        ''' </summary>
        Public Sub MoveUp()
            selectedIndex -= 1
            If selectedIndex < 0 Then selectedIndex = items.Count - 1
        End Sub

        Public Sub MoveDown()
            selectedIndex += 1
            If selectedIndex >= items.Count Then selectedIndex = 0
        End Sub

        ''' <summary>
        ''' Runs the chosen item's action. With an empty item list, indexing items(0) throws, so the
        ''' menu needs at least one item.
        ''' </summary>
        Public Sub SelectItem()
            items(selectedIndex).Action.Invoke()
        End Sub
    End Class
End Class
