' Runs the game's collisions, effects, high score and drawing on the form's fields. Player, bullet
' and explosion collisions change score, playerHealth and each goat's Alive, Infected, position,
' Speed and timers. Explosions and floating texts are aged and removed here, and explosions can
' spawn more explosions. The high score is a plain integer in a text file under the user's
' application-data folder: LoadHighScore reads it and SaveHighScore writes it. GameOver stops
' GameTimer, saves, and then restarts or exits the application, so callers return as soon as it
' has run. The Draw routines paint the player, walls and goats onto the Graphics they are given.
Imports System.IO

Partial Public Class Form1
    Inherits Form

    Private Const GridMaxX As Integer = 24
    Private at As Random


    ''' <summary>
    ''' Checks the player against every live goat, then every bullet against the goats, then opens
    ''' the shop once no goat is alive. The player's hitbox is a fixed 30x30 square at playerX,
    ''' playerY, whatever the size the sprite is drawn at.
    ''' </summary>
    Private Sub CheckCollisions()
        Dim playerRect As New Rectangle(playerX, playerY, 30, 30)

        ' GOAT vs PLAYER
        For Each g In goats
            If Not g.Alive Then Continue For

            ' An infected goat hurts the player. A healthy goat is rescued on contact.
            If playerRect.IntersectsWith(g.Rect) Then
                If g.Infected Then
                    ' Knockback away from goat
                    playerX += Math.Sign(playerX - g.X) * 10
                    ' Math.Sign gives -1, 0 or 1, so the push is 10 px on each axis. On an axis
                    ' where the player and goat coordinates are equal, there is no push on that
                    ' axis.
                    playerY += Math.Sign(playerY - g.Y) * 10

                    ' Random chance to explode on contact
                    If rnd.Next(3) = 0 Then TriggerExplosion(g.X, g.Y)

                    ' The same goat can only deal damage when its DamageCooldown is 0. Setting it
                    ' to 60 below blocks repeat hits from that goat while it counts back down. The
                    ' knockback and the explosion roll still happen on every touching frame.
                    If g.DamageCooldown = 0 Then
                        ' A positive dashInvuln skips the score loss, but the clamp below still
                        ' runs. With no dash, 60 points would become -40 and then be clamped to 0.
                        If dashInvuln <= 0 Then
                            score -= 100
                        End If
                        score = Math.Max(0, score)
                        g.DamageCooldown = 60
                        Me.BackColor = Color.DarkRed

                        ' Health loss is a separate check from dashInvuln. Any nonzero shieldTimer
                        ' blocks it, even when the score was reduced.
                        If shieldTimer = 0 Then playerHealth -= 10

                        If playerHealth <= 0 Then
                            ' GameOver ends with Application.Restart or Application.Exit, so no
                            ' further collisions are processed after it.
                            GameOver()
                            Exit Sub
                        End If
                    End If
                Else
                    ' Rescue healthy goat
                    g.Alive = False
                    ' Setting Alive to False removes the goat from every later check, so each goat
                    ' can be rescued only once.
                    rescued += 1
                    score += 100
                    damageTexts.Add(New DamageText With {
                    .X = g.X,
                    .Y = g.Y,
                    .Text = DamageTextOrJoke("+100")
                })
                End If
            End If
        Next


        ' BULLET vs GOAT
        For i = bullets.Count - 1 To 0 Step -1
            ' Walking the list backwards lets RemoveAt(i) drop the current bullet without shifting
            ' any bullet that has not been checked yet.
            Dim b = bullets(i)
            ' The bullet hitbox is a 6x6 square whose top-left is the bullet's X, Y.
            Dim br As New Rectangle(b.X, b.Y, 6, 6)

            For Each g In goats
                If Not g.Alive Then Continue For

                ' The first live goat the bullet touches takes the hit. The Exit For below makes
                ' each bullet hit at most one goat.
                If br.IntersectsWith(g.Rect) Then
                    If g.Infected Then
                        g.Health -= 1
                        If g.Health <= 0 Then
                            ' A boss kill pays a flat 500 and leaves combo and comboTimer
                            ' untouched.
                            If g.IsBoss Then
                                ' Boss death reward
                                score += 500
                                damageTexts.Add(New DamageText With {
                                .X = g.X,
                                .Y = g.Y,
                                .Text = DamageTextOrJoke("+500")
                            })
                            Else
                                ' Normal goat chain kill reward
                                combo += 1
                                ' Each chained normal kill restarts comboTimer at 120.
                                comboTimer = 120
                                ' The chain reward grows by 40 for each step while the
                                ' combo lasts. The third chained kill adds 120, plus the 15 for
                                ' the hit below, for 135 in all.
                                score += 40 * combo
                                damageTexts.Add(New DamageText With {
                                .X = g.X,
                                .Y = g.Y,
                                .Text = DamageTextOrJoke("+" & 40 * combo)
                            })
                            End If

                            ' Explosive death for select mutations
                            If g.MutationType = 3 OrElse g.MutationType = 5 Then
                                TriggerExplosion(g.X, g.Y)
                            End If

                            ' A killed goat is also marked healthy, so the final Any check treats
                            ' it like a rescued one.
                            g.Alive = False
                            g.Infected = False

                        End If

                        ' The knockback runs even on the killing hit. It moves the goat 40 times
                        ' the bullet's direction, rounded by CInt; with DX of 1 and DY of 0, the
                        ' goat moves 40 px right.
                        g.X = CInt(g.X + b.DX * 40)
                        g.Y = CInt(g.Y + b.DY * 40)
                        ' Speed drops by 1 per hit but never goes below 1.
                        g.Speed = Math.Max(1, g.Speed - 1)
                        g.PanicTimer = 90

                        ' Every hit on an infected goat pays 15, including the killing one.
                        score += 15
                    Else
                        ' Shooting healthy goats gives negative points
                        score -= 50
                        ' The clamp keeps the score from going negative, so with 30 points a shot
                        ' healthy goat leaves 0.
                        score = Math.Max(0, score)
                        g.Alive = False
                    End If
                    ' Removing the bullet at index i is safe because the outer loop runs
                    ' backwards.
                    bullets.RemoveAt(i)
                    Exit For
                End If
            Next
        Next

        ' All goats rescued
        If Not goats.Any(Function(g) g.Alive) Then
            ' Any returns False on an empty list too, so the shop also opens when there are no
            ' goats at all.
            shopOpen = True
        End If
    End Sub

    ''' <summary>
    ''' Each call moves every floating text up 1 px and takes 1 from its Life. A text is removed
    ''' once Life reaches 0 or less, so one added with Life 45 is shown for 45 calls.
    ''' </summary>
    Private Sub UpdateDamageText()
        ' Iterating backwards keeps RemoveAt from skipping the next entry.
        For i = damageTexts.Count - 1 To 0 Step -1
            Dim t = damageTexts(i)
            t.Y -= 1
            t.Life -= 1
            If t.Life <= 0 Then damageTexts.RemoveAt(i)
        Next
    End Sub

    ''' <summary>
    ''' Usually returns the text it was given. A 1-in-10000 roll picks a line from the first list;
    ''' failing that, a second independent 1-in-10000 roll picks from the goat list. Together that
    ''' happens just under twice in 10000 calls.
    ''' </summary>
    Private Function DamageTextOrJoke(text As String) As String

        If rnd.Next(10000) = 0 Then
            Dim rareDamageTexts As String() =
            {
                         "THE PROPHECY WAS TRUE",
                            "WHO CODED THIS GAME?!",
                            "I HAVE BECOME GOAT, DESTROYER OF WORLDS",
                            "Achievement Unlocked: Goat Abuse",
                            "This bug is now a feature.",
                         "I blame the developer.",
                         "You weren't supposed to see this.",
                         "Goat.exe has stopped working.",
                         "REALITY.EXE HAS CRASHED",
                         "PATCH NOTES: WE MADE IT WORSE",
                         "THIS IS FINE 🔥",
                         "THE GOAT HAS ASCENDED",
                         "ERROR: TOO MUCH AWESOME",
                         "BALANCE HAS LEFT THE CHAT",
                         "WELCOME TO THE CHAOS MODE",
                         "DEV COMMENT: WORKS AS INTENDED",
                         "YOU BROKE THE MATRIX",
                         "UNLIMITED POWER ACTIVATED"
                        }
            ' rnd.Next(Length) always yields an index from 0 to Length - 1, so the pick stays in
            ' range.
            Return rareDamageTexts(rnd.Next(rareDamageTexts.Length))

        ElseIf rnd.Next(10000) = 0 Then
            Dim goatDamageTexts As String() =
            {
                "OUCH!!",
                "MY LEG!!",
                "WHY?!",
                "EMOTIONAL DAMAGE!",
                "CRITICAL OUCH!",
                "PAIN!!",
                "Baa?! What just happened?!",
                "I regret becoming infected...",
                "This is NOT how goats behave!",
                "Tell my grass I loved it!",
                "BAAAAAA!!!",
                "Why is the human shooting us?!",
                "This escalated quickly.",
                "Goat final words: Baaa...",
                "I CAN SEE THE LIGHT!!",
                "THIS IS THE END FOR ME!",
                "WHY DOES IT HURT SO MUCH?!",
                "I WAS TOO YOUNG FOR THIS!",
                "DARKNESS... CONSUMES ME...",
                "AVENGE MEEEE!",
                "THE PAIN IS UNBEARABLE!",
                "I’M MELTING!!!",
                "GOODBYE, CRUEL WORLD!",
                "THIS WAS NOT IN THE SCRIPT!"
            }
            Return goatDamageTexts(rnd.Next(goatDamageTexts.Length))

        Else
            Return text
        End If

    End Function

    ''' <summary>
    ''' Picks one of three explosion kinds at random. There is a 1-in-200 big party blast; failing
    ''' that, a 1-in-5 small party blast; otherwise a regular blast, which happens about 79.6% of
    ''' the time (199/200 x 4/5). Both party kinds replace the whole confetti list instead of adding
    ''' to it.
    ''' </summary>
    Private Sub TriggerExplosion(x As Integer, y As Integer)
        If rnd.Next(200) = 0 Then
            Me.BackColor = Color.Magenta
            shakeTimer = 20

            ' create explosion object  
            explosions.Add(New Explosion With {
                        .X = x,
                        .Y = y,
                        .Size = 30,
                        .Life = 40,
                        .IsPartyExplosion = True
                            })

            ' generate big confetti
            confetti.Clear()
            ' 0 To 200 gives 201 confetti points. Because the upper bound of rnd.Next is
            ' exclusive, each point is offset from -120 to 120 px on each axis.
            For i = 0 To 200
                Dim dx = rnd.Next(-120, 121)
                Dim dy = rnd.Next(-120, 121)
                confetti.Add(New Point(x + dx, y + dy))
            Next

        Else ' regular explosion
            ' The small party blast leaves BackColor and shakeTimer as they are.
            If rnd.Next(5) = 0 Then
                ' create explosion object  
                explosions.Add(New Explosion With {
                        .X = x,
                        .Y = y,
                        .Size = 20,
                        .Life = 25,
                        .IsPartyExplosion = True
                            })

                ' generate small confetti
                confetti.Clear()
                ' There are 75 points here, each offset from -40 to 40 px.
                For i = 0 To 74
                    Dim dx = rnd.Next(-40, 41)
                    Dim dy = rnd.Next(-40, 41)
                    confetti.Add(New Point(x + dx, y + dy))
                Next
            Else ' regular explosion
                ' Only the regular blast adds particles, and it never touches confetti.
                Me.BackColor = Color.OrangeRed
                shakeTimer = 10

                ' Add explosion graphic
                explosions.Add(New Explosion With {
                        .X = x,
                        .Y = y,
                        .Size = 20,
                        .Life = 25
                            })
                ' This makes 20 particles with velocities from -4 to 4 on each axis. They live 40
                ' frames.
                For i = 0 To 19
                    particles.Add(New Particle With {
                        .X = x,
                        .Y = y,
                         .VX = rnd.Next(-4, 5),
                    .VY = rnd.Next(-4, 5),
                      .Life = 40
                        })
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each call grows every explosion by 1 and ages it by 1, and then applies it to the live
    ''' infected goats. Explosions that TriggerExplosion adds during this loop go at the end of the
    ''' list, past i, so this pass does not visit them.
    ''' </summary>
    Private Sub UpdateExplosions()
        For i = explosions.Count - 1 To 0 Step -1
            Dim e = explosions(i)

            ' Grow explosion and age it
            If e.IsPartyExplosion Then
                e.Life -= 1
                e.Size += 1
            Else
                e.Size += 1
                e.Life -= 1
            End If

            ' Define collision radius
            Dim halfSize = e.Size \ 2
            ' The contact area is a square of side Size centred on the explosion's X, Y.
            Dim areaRect As New Rectangle(e.X - halfSize, e.Y - halfSize, e.Size, e.Size)
            ' The kill test compares against Size squared, so the kill radius is the full Size,
            ' not half of it. At Size 20 a goat whose X, Y is within 20 px of the centre (distSq <
            ' 400) dies.
            Dim radiusSquared = e.Size * e.Size

            For Each g In goats
                If Not g.Alive OrElse Not g.Infected Then Continue For
                If areaRect.IntersectsWith(g.Rect) Then
                    ' Each overlapping goat has a 1-in-3 chance per call of being blasted. A
                    ' blasted goat always gives +50 score, costs the player 5 health and sets off
                    ' a new explosion at its position, even when it lies outside the kill radius
                    ' and survives.
                    If rnd.Next(3) = 0 Then
                        Dim dx = g.X - e.X
                        Dim dy = g.Y - e.Y
                        Dim distSq = dx * dx + dy * dy

                        If distSq < radiusSquared Then
                            g.Alive = False ' full instant death
                        End If

                        score += 50
                        playerHealth -= 5
                        TriggerExplosion(g.X, g.Y)
                        ' GameOver ends the application, so the loop stops here.
                        If playerHealth <= 0 Then
                            GameOver()
                            Exit Sub
                        End If
                    Else
                        ' A goat that is not blasted is either launched (1 in 1250) or just
                        ' slowed. A launched goat jumps up to 200 px on each axis and panics for
                        ' 240 at Speed 5. Otherwise it panics for 120 at Speed 1.
                        If rnd.Next(1250) = 0 Then
                            damageTexts.Add(New DamageText With {
                                .X = g.X,
                                .Y = g.Y,
                                .Text = "GOAT LAUNCH INITIATED 🚀",
                                .Life = 45
                            })
                            g.X += rnd.Next(-200, 201)
                            g.Y += rnd.Next(-200, 201)
                            g.PanicTimer = 240
                            g.Speed = 5
                        Else
                            g.PanicTimer = 120
                            g.Speed = 1
                        End If

                    End If
                End If
            Next

            ' Remove when expired
            If e.Life <= 0 Then
                ' The removal comes after the goat pass, so an explosion still affects goats on
                ' the call where its Life reaches 0.
                explosions.RemoveAt(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads the saved score and builds highScoreText from it. When the file is missing or does not
    ''' hold an integer, highScore stays 0, because TryParse writes 0 on failure.
    ''' </summary>
    Private Sub LoadHighScore()
        Dim saveDir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "MyGame")
        Dim saveFile = Path.Combine(saveDir, "highscore.txt")

        highScore = 0

        If File.Exists(saveFile) Then
            Integer.TryParse(File.ReadAllText(saveFile), highScore)
        End If

        ' The tiers are 0, under 500, under 2000, under 10000, and the rest; 1500, for example,
        ' lands in the "respectable" tier.
        If highScore = 0 Then
            highScoreText = "High Score: 0 — even the goats are disappointed. 🐐"
        ElseIf highScore < 500 Then
            highScoreText = "High Score: " & highScore & " — rookie numbers!"
        ElseIf highScore < 2000 Then
            highScoreText = "High Score: " & highScore & " — respectable goat fighting."
        ElseIf highScore < 10000 Then
            highScoreText = "High Score: " & highScore & " — goats fear you now."
        Else
            highScoreText = "High Score: " & highScore & " — are you secretly a goat terminator?!"
        End If
        ' Sarcastic high score text

        If rnd.Next(200) = 0 Then
            highScoreText = "Developer note: This high score looks suspicious... 👀"
        End If
    End Sub

    ''' <summary>
    ''' Writes the score only when it is strictly higher than highScore, and updates highScore to
    ''' match. newHighScoreText is set only in that case; otherwise it keeps whatever value it
    ''' already had.
    ''' </summary>
    Private Sub SaveHighScore()
        ' Define a folder inside ApplicationData
        Dim saveDir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "MyGame")
        ' CreateDirectory does nothing when the folder already exists, so WriteAllText below has a
        ' folder to write into.
        Directory.CreateDirectory(saveDir) ' Creates the folder if it doesn't exist

        ' Full path to the file
        Dim saveFile = Path.Combine(saveDir, "highscore.txt")

        ' Save only if it's a new high score
        If score > highScore Then
            highScore = score
            File.WriteAllText(saveFile, highScore.ToString())
            Dim newHighScoreTexts As String() =
            {
                "NEW HIGH SCORE!!! 🎉",
                "The goats are terrified now. 🐐",
                "Achievement unlocked: Goat Chaos!",
                "The goat council will hear about this.",
                "You have angered the goat gods.",
                "Grass prices have skyrocketed after this run.",
                "Speedrunners are taking notes...",
                "Leaderboard just got nervous! 📈",
                "That run will go down in goat history!",
                "Even the farmers are impressed!",
                "Chaos level: MAXIMUM 🌀",
                "You just rewrote the rules!",
                "Goat legends will speak of this day!",
                "That was wildly unnecessary... and amazing!",
                "The barn will never recover from this!",
                "You’ve officially gone full goat mode! 🐐🔥"
            }

            ' The message is picked at random from the list, and the index is always in range.
            newHighScoreText = newHighScoreTexts(rnd.Next(newHighScoreTexts.Length))

            If rnd.Next(200) = 0 Then
                newHighScoreText += "Developer: Wait... how did you even get that score?! 👀"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stops GameTimer before the modal dialog so the game does not keep running behind it. Saving
    ''' first means the dialog shows the updated highScore and newHighScoreText.
    ''' </summary>
    Private Sub GameOver()
        Me.BackColor = SystemColors.Control
        GameTimer.Stop()
        SaveHighScore()
        Dim messages As String() =
        {
            "The goats are now running the farm. 🐐",
            "You fought bravely... but the goats had a union.",
            "Breaking news: Goats win again.",
            "The goat council has declared victory.",
            "You have been defeated by grass-powered chaos.",
            "Somewhere, a goat is laughing at you.",
            "Next time maybe bring more snacks for the goats.",
            "You’ve been outsmarted by creatures that eat tin cans.",
            "The farm has entered a new goat-based economy.",
            "Game over. The goats ate the credits.",
            "Your legacy will be... mildly confusing.",
            "The goats have promoted you to ‘former human’.",
            "You zigged when you should’ve zagged. The goats noticed.",
            "Even the scarecrow saw this coming.",
            "You’ve unlocked the secret ending: Total Goat Dominance.",
            "Better luck next time... if the goats allow it."
        }

        Dim gameOverText As String = messages(rnd.Next(messages.Length))

        ' A 1-in-300 roll replaces the chosen message.
        If rnd.Next(300) = 0 Then
            gameOverText = "SECRET ENDING: The goats achieved world domination. 🌍🐐"
        End If

        Dim response As DialogResult = MessageBox.Show(
        "💥 Goat infection won!" & vbCrLf &
            $"Score: {score}" & vbCrLf &
            $"High Score: {highScore}" & vbCrLf & vbCrLf &
            $"{newHighScoreText}" & vbCrLf &
            gameOverText & vbCrLf & vbCrLf &
            "Play again?",
        "Game Over",
        MessageBoxButtons.YesNo,
        MessageBoxIcon.Information
    )

        ' Yes restarts the whole application and any other answer exits, so nothing after this
        ' call in a caller will run.
        If response = DialogResult.Yes Then
            Application.Restart()
        Else
            Application.Exit()
        End If
    End Sub

    ''' <summary>
    ''' Draws the player with its top-left at playerX, playerY. The sprite is about 44 px wide and
    ''' 42 px tall, larger than the 30x30 hitbox in CheckCollisions.
    ''' </summary>
    Private Sub DrawPlayer(g As Graphics)
        Dim px = playerX
        Dim py = playerY

        Dim wobble As Integer = 0

        ' On 1 frame in 120 the head and brim are shifted by -3 to 3 px for that frame only.
        If rnd.Next(120) = 0 Then
            wobble = rnd.Next(-3, 4)
        End If

        ' —====================== -
        '  HEAD  (cap)
        ' —====================== -
        Dim headRect As New Rectangle(px + 6 + wobble, py, 18, 18)
        g.FillEllipse(Brushes.LightGray, headRect) ' Head
        g.DrawEllipse(Pens.Black, headRect)

        ' Cap brim
        g.FillRectangle(Brushes.DarkBlue, px + 10 + wobble, py + 6, 11, 5)
        ' Cap top
        g.FillRectangle(Brushes.DarkBlue, px + 10, py + 6, 11, 5)

        ' —====================== -
        '  BODY  (armored look)
        ' —====================== -
        Dim torsoRect As New Rectangle(px + 4, py + 16, 22, 16)
        g.FillRectangle(Brushes.DodgerBlue, torsoRect) ' Body
        g.DrawRectangle(Pens.Black, torsoRect)

        ' Armor highlight stripe
        g.FillRectangle(Brushes.SkyBlue, px + 10, py + 18, 11, 6)

        ' —====================== -
        '  LEGS
        ' —====================== -
        Dim legBounce As Integer = CInt(Math.Sin(worldTime / 8.0) * 2)

        g.FillRectangle(Brushes.DarkBlue, px + 7, py + 32 + legBounce, 6, 8)
        g.FillRectangle(Brushes.DarkBlue, px + 18, py + 32 - legBounce, 6, 8)

        ' —====================== -
        '  GUN
        ' —====================== -
        Dim gunRect As New Rectangle(px + 26, py + 20, 12, 4)
        g.FillRectangle(Brushes.Black, gunRect) ' barrel

        g.FillRectangle(Brushes.DarkGray, px + 38, py + 21, 6, 2) ' muzzle

        ' —====================== -
        '  Shadow under player
        ' —====================== -
        Using shadow As New SolidBrush(Color.FromArgb(80, 0, 0, 0))
            g.FillEllipse(shadow, px + 5, py + 36, 20, 6)
        End Using
    End Sub

    ''' <summary>
    ''' Wall types 0 to 3 each map to one style. Type 99 takes its style from fakeWall, where 4
    ''' selects the disco wall, and adds a face when fakeWallRND is 0. Any other Type value draws
    ''' nothing.
    ''' </summary>
    Private Sub DrawWalls(g As Graphics)
        For Each wall In walls
            Select Case wall.Type
                Case 0
                    DrawBrickWall(g, wall.Rect)
                Case 1
                    DrawConcreteWall(g, wall.Rect)
                Case 2
                    DrawSciFiWall(g, wall.Rect)
                Case 3
                    DrawInfectedWall(g, wall.Rect)
                Case 99
                    Select Case fakeWall
                        Case 0
                            DrawBrickWall(g, wall.Rect)
                        Case 1
                            DrawConcreteWall(g, wall.Rect)
                        Case 2
                            DrawSciFiWall(g, wall.Rect)
                        Case 3
                            DrawInfectedWall(g, wall.Rect)
                        Case 4
                            DrawBrickWall2(g, wall.Rect)
                    End Select

                    If fakeWallRND = 0 Then
                        ' draw cheeky eyes
                        Dim cx = wall.Rect.X + wall.Rect.Width \ 2
                        Dim cy = wall.Rect.Y + wall.Rect.Height \ 2

                        ' eyes
                        g.FillEllipse(Brushes.White, cx - 6, cy - 4, 4, 4)
                        g.FillEllipse(Brushes.White, cx + 2, cy - 4, 4, 4)
                        g.FillEllipse(Brushes.Black, cx - 5, cy - 3, 2, 2)
                        g.FillEllipse(Brushes.Black, cx + 3, cy - 3, 2, 2)

                        ' mouth
                        g.DrawArc(Pens.Black, cx - 4, cy - 1, 8, 6, 0, 180)
                    End If
            End Select
        Next
    End Sub

    Private Sub DrawBrickWall(g As Graphics, r As Rectangle)
        ' base color
        g.FillRectangle(Brushes.Firebrick, r)

        ' bricks
        Dim brickHeight As Integer = 12
        Dim brickWidth As Integer = 24

        ' Odd rows use an offset of half a brick (12 px), so the brick rows are staggered.
        For y = r.Top To r.Bottom Step brickHeight
            ' offset every other row
            Dim offset As Integer = If((y \ brickHeight Mod 2 = 0), 0, brickWidth \ 2)
            For x = r.Left - offset To r.Right Step brickWidth
            Next
        Next
        ' gradient shadow (top/bottom lines)
        g.DrawLine(Pens.DarkGray, r.Left, r.Top, r.Right - 1, r.Top)
        g.DrawLine(Pens.Black, r.Left, r.Bottom, r.Right - 1, r.Bottom)

        ' random silly wall text 
        If brickWallRND = 0 Then
            Dim texts As String() = {"BAA", "GOATS RULE", "BONK ZONE", "WALL WAS HERE", "STOP SHOOTING"}
            Dim t = texts(brickWallRND2)

            Using font As New Font("Arial", 6, FontStyle.Bold)
                g.DrawString(t, font, Brushes.White, r.X + 3, r.Y + 3)
            End Using
        End If
    End Sub

    Private Sub DrawBrickWall2(g As Graphics, r As Rectangle)
        ' funky dance club wall

        ' disco base
        g.FillRectangle(Brushes.Fuchsia, r)

        ' bricks
        Dim brickHeight As Integer = 12
        Dim brickWidth As Integer = 24

        For y = r.Top To r.Bottom Step brickHeight
            Dim offset As Integer = If((y \ brickHeight Mod 2 = 0), 0, brickWidth \ 2)
            For x = r.Left - offset To r.Right Step brickWidth

            Next
        Next

        g.DrawLine(Pens.DarkGray, r.Left, r.Top, r.Right - 1, r.Top)
        g.DrawLine(Pens.Black, r.Left, r.Bottom, r.Right - 1, r.Bottom)
        ' sparkle particles 
        If brickWall2RND = 0 Then
            Dim texts As String() = {"DISCO!", "PARTY WALL!", "GOAT RAVE!", "BONK ZONE!", "BAA PARTY!"}
            ' brickWall2RND2 must be from 0 to 4 to index this list.
            Dim t = texts(brickWall2RND2)

            Using font As New Font("Arial", 7, FontStyle.Bold)
                g.DrawString(t, font, Brushes.White, r.X + 4, r.Y + 4)
            End Using

            ' The five sparkles are placed at new random spots inside the wall on every draw, so
            ' they flicker from frame to frame.
            For i = 0 To 4
                Dim xp = r.X + rnd.Next(r.Width)
                Dim yp = r.Y + rnd.Next(r.Height)
                g.FillEllipse(Brushes.White, xp, yp, 3, 3)
            Next
        End If
    End Sub

    Private Sub DrawConcreteWall(g As Graphics, r As Rectangle)
        ' base
        g.FillRectangle(Brushes.Gray, r)

        ' slabs
        For i = 1 To 20
            Dim xp = rnd.Next(r.Left, r.Right)
            Dim yp = rnd.Next(r.Top, r.Bottom)
        Next

        g.DrawRectangle(Pens.Black, r)
        g.DrawLine(Pens.DarkGray, r.Left, r.Top, r.Right, r.Top)
        g.DrawLine(Pens.Black, r.Left, r.Bottom, r.Right, r.Bottom)
        ' SILLY IDEA
        If concreteWallRND = 0 Then
            Dim texts As String() = {"STOP SHOOTING", "I'M JUST A WALL", "THIS JOB SUCKS", "GOATS AGAIN?!", "I MISS BEING A FLOOR"}
            Dim t = texts(concreteWallRND2)

            Using font As New Font("Arial", 6, FontStyle.Bold)
                g.DrawString(t, font, Brushes.White, r.X + 4, r.Y + 4)
            End Using
        End If
    End Sub

    Private Sub DrawSciFiWall(g As Graphics, r As Rectangle)
        ' Metallic base plate
        g.FillRectangle(Brushes.DarkSlateGray, r)

        ' horizontal panel grooves
        For y = r.Top To r.Bottom Step 20
            g.DrawLine(Pens.Gray, r.Left, y, r.Right - 1, y)
        Next

        ' neon bolts
        For y = r.Top + 5 To r.Bottom Step 20
            g.FillEllipse(Brushes.Black, r.Left + 5, y, 4, 4)
            g.FillEllipse(Brushes.Black, r.Right - 9, y, 4, 4)
        Next

        ' borders
        g.DrawLine(Pens.DarkGray, r.Left, r.Top, r.Right - 1, r.Top)
        g.DrawLine(Pens.Black, r.Left, r.Bottom, r.Right - 1, r.Bottom)
        ' WOuld be a waste not use that 
        If scifiWallRND = 0 Then
            Dim texts As String() = {"ERROR 404", "SYSTEM FAIL", "GOAT DETECTED", "ACCESS DENIED", "REBOOTING..."}
            Dim t = texts(scifiWallRND2)

            Using font As New Font("Consolas", 6, FontStyle.Bold)
                g.DrawString(t, font, Brushes.Lime, r.X + 4, r.Y + 4)
            End Using
        End If
    End Sub

    Private Sub DrawInfectedWall(g As Graphics, r As Rectangle)
        ' base
        g.FillRectangle(Brushes.DarkOliveGreen, r)

        ' overgrown spots
        For i = 1 To 8
            Dim x = rnd.Next(r.Left, r.Right)
            Dim y = rnd.Next(r.Top, r.Bottom)

            Dim size = rnd.Next(6, 14) \ 2
        Next

        ' outlines
        g.DrawRectangle(Pens.Black, r)
        g.DrawLine(Pens.DarkGray, r.Left, r.Top, r.Right - 1, r.Top)
        g.DrawLine(Pens.Black, r.Left, r.Bottom, r.Right - 1, r.Bottom)
        ' yeah i forgot the idea but it was interesting so i have to add it
        If infectedWallRND = 0 Then
            Dim cx = r.X + r.Width \ 2
            Dim cy = r.Y + r.Height \ 2

            ' head
            g.FillEllipse(Brushes.White, cx - 6, cy - 6, 12, 12)

            ' black eye
            g.FillEllipse(Brushes.Black, cx - 2, cy - 2, 4, 4)

            ' eyelashes
            g.DrawLine(Pens.DarkGreen, cx - 10, cy, cx - 6, cy)
            g.DrawLine(Pens.DarkGreen, cx + 6, cy, cx + 10, cy)
        End If
    End Sub

    ''' <summary>
    ''' Draws one goat with its top-left at the goat's X, Y. The body ellipse is painted last, over
    ''' its outline, in white for healthy goats or in a colour chosen by MutationType for infected
    ''' ones.
    ''' </summary>
    Private Sub DrawGoat(g As Graphics, goat As Goat, isBoss As Boolean)
        ' Shift position if boss
        Dim x As Integer = goat.X
        Dim y As Integer = goat.Y
        ' For a boss, DrawGoats has already scaled the Graphics by 1.5. Dividing by 1.5 here
        ' cancels that scale for the position, so the boss sits at its real X, Y but is drawn 1.5x
        ' larger; X 300 becomes 200, which the scale maps back to 300.
        If isBoss Then
            x = CInt(x / 1.5R)
            y = CInt(y / 1.5R)
        End If

        ' Main body (white oval)
        Dim bodyRect As New Rectangle(x, y + 10, 28, 16)
        g.FillEllipse(Brushes.White, bodyRect)
        g.DrawEllipse(Pens.Black, bodyRect)

        ' Head (square but cute)
        Dim headRect As New Rectangle(x + 20, y + 4, 14, 12)
        g.FillEllipse(Brushes.LightGray, headRect) ' rounded head
        g.DrawEllipse(Pens.Black, headRect)

        ' Ears
        Dim leftEar() As Point = {New Point(x + 23, y + 4),
                              New Point(x + 19, y - 2),
                              New Point(x + 25, y + 3)}
        Dim rightEar() As Point = {New Point(x + 30, y + 4),
                                   New Point(x + 34, y - 2),
                                   New Point(x + 28, y + 3)}
        g.FillPolygon(Brushes.BurlyWood, leftEar)
        g.FillPolygon(Brushes.BurlyWood, rightEar)

        ' Eyes
        If goat.Infected Then
            g.FillEllipse(Brushes.Red, x + 28, y + 7, 4, 4)
        Else
            g.FillEllipse(Brushes.Black, x + 30, y + 8, 2, 2)
        End If

        ' Mouth
        If rnd.Next(140) = 0 Then
            g.FillEllipse(Brushes.HotPink, x + 32, y + 12, 5, 4)
        End If

        ' Tiny animated legs
        Dim legOffset As Integer = CInt(Math.Sin(worldTime / 4.0) * 2)
        g.DrawLine(Pens.Black, x + 6, y + 26, x + 6, y + 32 + legOffset)
        g.DrawLine(Pens.Black, x + 20, y + 26, x + 20, y + 32 - legOffset)
        Dim infectColor As Brush = Brushes.White
        Dim infectedColors As Brush() = {Brushes.Red, Brushes.Orange, Brushes.DarkRed, Brushes.YellowGreen, Brushes.Black, Brushes.DarkBlue, Brushes.BlueViolet, Brushes.Blue}
        If goat.Infected Then
            ' MutationType is used directly as an index into the eight brushes, so it must be from
            ' 0 to 7 for infected goats.
            infectColor = infectedColors(goat.MutationType)
        End If
        g.FillEllipse(infectColor, bodyRect)
    End Sub

    ''' <summary>
    ''' Draws every live goat. A boss is drawn under a 1.5x scale, and the scale is cleared after
    ''' each boss.
    ''' </summary>
    Private Sub DrawGoats(g As Graphics)

        For Each goat In goats
            If goat.Alive Then
                If goat.IsBoss Then
                    ' Boss is 1.5x size
                    g.ScaleTransform(1.5F, 1.5F)
                    DrawGoat(g, goat, True)

                    ' The crown is drawn only when crownRND is 0. It uses the same divided
                    ' coordinates as DrawGoat, so it lines up above the scaled head.
                    If crownRND = 0 Then


                        ' crown above head
                        Dim hx = CInt(goat.X / 1.5R)
                        Dim hy = CInt(goat.Y / 1.5R) - 2
                        Dim crown() As Point = {
                        New Point(hx + 19, hy + 6),
                        New Point(hx + 19 + 4, hy),
                        New Point(hx + 19 + 8, hy + 6),
                        New Point(hx + 19 + 12, hy),
                        New Point(hx + 19 + 16, hy + 6)
                    }
                        g.FillPolygon(Brushes.Gold, crown)
                        ' This writes to the console on every frame the crown is drawn.
                        Console.WriteLine("ALL HAIL THE GOAT KING 👑")
                    End If
                    ' ResetTransform sets the Graphics back to identity, so any transform that was
                    ' in place before this boss is cleared too.
                    g.ResetTransform()
                Else
                    DrawGoat(g, goat, False)
                End If
            End If
        Next
    End Sub


End Class
