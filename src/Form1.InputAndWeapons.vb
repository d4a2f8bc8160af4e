' Turns keyboard and mouse events into game actions and holds the weapon, pickup, grenade and
' goat-flocking routines. Form1_KeyDown routes keys to the menu before the game starts, to the
' shop while it is open, and otherwise to movement flags, weapon methods and debug keys.
' Form1_KeyUp clears the movement flags, and Form1_MouseMove records the cursor that
' GetAimDirection aims at. Firing methods add Bullet, Grenade and DamageText objects to shared
' lists, set the cooldowns KeyDown checks, and charge score through DeductScore. Many actions have
' a small random chance of a comic variation, drawn from the shared rnd or from a Static Random
' kept by the method.
Imports System.Drawing.Drawing2D

Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Inclusive upper row bound for ClampGrid, so valid y values run from 0 to 17.
    ''' </summary>
    Private Const GridMaxY As Integer = 17


#Region "SCREEN SHAKE"
    ''' <summary>
    ''' Shifts the whole drawing by a random offset while shakeTimer is positive, decaying by one
    ''' per call. Callers must apply it before drawing for the translation to affect what follows.
    ''' </summary>
    Private Sub ApplyScreenShake(g As Graphics)
        ' Static locals keep their values between calls, so the surprise countdown survives from
        ' one frame to the next.
        Static r As New Random
        Static surprise As Integer

        ' Roughly one call in 2000 starts a 30-call surprise burst, and a new one can only start
        ' after the previous burst ends.
        If surprise <= 0 AndAlso r.Next(2000) = 1 Then
            surprise = 30
        End If

        If surprise > 0 Then
            surprise -= 1
            ' During a burst the shake is held at strength 8 or more each call, so it cannot decay
            ' below 7 until the burst is over.
            shakeTimer = Math.Max(shakeTimer, 8)
        End If
        If shakeTimer <= 0 Then Return

        shakeTimer -= 1
        Dim strength As Integer = shakeTimer
        ' Random.Next excludes its upper bound, so with shakeTimer at 7 the offset falls in -7..6,
        ' and at 0 it is always 0.
        Dim dx As Integer = rnd.Next(-strength, strength)
        Dim dy As Integer = rnd.Next(-strength, strength)
        g.TranslateTransform(dx, dy)
    End Sub
#End Region

#Region "CHAOTIC MENU"
    Private Sub HandleMenuInput(key As Keys)
        Static r As New Random
        ' Counts consecutive Up/Down presses. Enter resets it, and so does showing a message.
        Static bumps As Integer

        Select Case key
            Case Keys.Up
                mainMenu.MoveUp()
                bumps += 1
            Case Keys.Down
                mainMenu.MoveDown()
                bumps += 1
            Case Keys.Enter
                mainMenu.SelectItem()
                bumps = 0
        End Select

        ' Chaotic menu events! Makes the menu feel alive / a bit goofy
        If bumps > 8 AndAlso r.Next(100) < 30 Then
            Dim msgs() As String = {
            "Menu is confused.",
            "Please stop poking the menu.",
            "The menu is getting dizzy.",
            "Up... Down... Up... Down...",
            "Goats are judging your menu skills."
        }
            MessageBox.Show(msgs(r.Next(msgs.Length)), "Menu")
            bumps = 0
        End If
    End Sub
#End Region

#Region "SHOP"
    ''' <summary>
    ''' Runs only while shopOpen is set. D1 and D2 buy upgrades if score covers the price, and Enter
    ''' leaves the shop and starts the next level.
    ''' </summary>
    Private Sub HandleShopInput(key As Keys)
        Static r As New Random
        Dim insults() As String = {
        "You are too poor for that.",
        "The shopkeeper laughs at your wallet.",
        "Nice try, broke hero.",
        "Maybe try earning some score first.",
        "The goats think you need a job."
    }

        Select Case key
            Case Keys.D1
                If score >= 500 Then
                    ' Unlike health pickup type 0, this adds 200 with no 1000 ceiling.
                    playerHealth += 200
                    DeductScore(500)
                Else
                    MessageBox.Show(insults(r.Next(insults.Length)), "Shop")
                End If
            Case Keys.D2
                If score >= 600 Then
                    ' A very large value keeps rapid fire active far longer than the 600 granted
                    ' by pickup type 1.
                    rapidFireTimer = 9999
                    DeductScore(600)
                Else
                    MessageBox.Show(insults(r.Next(insults.Length)), "Shop")
                End If
            Case Keys.Enter
                ' Closing the shop before SpawnLevel means the next KeyDown goes to gameplay keys
                ' rather than back here.
                shopOpen = False
                level += 1
                SpawnLevel()
                AIdist = 1
        End Select
    End Sub
    ''' <summary>
    ''' Lowers score and floors it at zero. For example, a score of 40 minus a 100 charge ends at 0,
    ''' not -60. The shop checks the price first, but firing charges regardless of score.
    ''' </summary>
    Private Sub DeductScore(amount As Integer)
        score -= amount
        score = Math.Max(0, score)
    End Sub
#End Region

#Region "AIMING SYSTEM"
    ''' <summary>
    ''' Returns the direction from the player's centre, 15 pixels into its 30 by 30 box, to the
    ''' cursor. Player at (100,100) and mouse at (145,155) give dx 30, dy 40, length 50 and
    ''' direction (0.6, 0.8).
    ''' </summary>
    Private Function GetAimDirection() As PointF
        Dim dx As Double = (mouseX - (playerX + 15))
        Dim dy As Double = (mouseY - (playerY + 15))
        Dim len As Double = Math.Sqrt(dx * dx + dy * dy)
        ' When the cursor sits exactly on the centre, dx and dy are both 0, so dividing by 1
        ' yields (0,0) instead of NaN.
        If len = 0 Then len = 1

        Dim dirX As Double = dx / len
        Dim dirY As Double = dy / len

        Static r As New Random
        ' About 2% of aims get each component jittered by up to ±0.2, so the returned vector is
        ' then not exactly unit length.
        If r.Next(100) < 2 Then
            dirX += (r.NextDouble() * 0.4 - 0.2)
            dirY += (r.NextDouble() * 0.4 - 0.2)
        End If
        Return New PointF(dirX, dirY)
    End Function
#End Region

#Region "WEAPONS"
    ''' <summary>
    ''' Fires a fan of bullets along the aim and pushes the player back. KeyDown only calls it when
    ''' shootCooldown is 0.
    ''' </summary>
    Private Sub FireSpreadShot()
        Dim dir = GetAimDirection()

        Static r As New Random

        ' 3% of shots become panic shots with seven bullets instead of three.
        Dim goatMode As Boolean = (r.Next(100) < 3)

        If goatMode Then
            damageTexts.Add(New DamageText With {
            .X = playerX, .Y = playerY,
            .Text = "PANIC SHOT!",
            .Life = 40
        })
            For i = -3 To 3
                ' Offsets run -0.45..0.45 in steps of 0.15. The same offset is added to DX and DY,
                ' so the fan spreads along the diagonal.
                Dim spread = i * 0.15
                bullets.Add(New Bullet With {
                .X = playerX + 12,
                .Y = playerY + 12,
                .DX = dir.X + spread,
                .DY = dir.Y + spread
            })
            Next
        Else
            For i = -1 To 1
                ' Normal shot offsets are -0.1, 0 and 0.1.
                Dim spread = i * 0.1
                bullets.Add(New Bullet With {
                .X = playerX + 12,
                .Y = playerY + 12,
                .DX = dir.X + spread,
                .DY = dir.Y + spread
            })
            Next
        End If
        ' Rapid fire from the shop or a pickup shortens the wait before the next shot from 10 to
        ' 3.
        If rapidFireTimer > 0 Then
            shootCooldown = 3
        Else
            shootCooldown = 10
        End If
        DeductScore(10)

        ' Moves the player 4 pixels directly opposite the aim. With aim (0.6, 0.8) that is 2.4
        ' left and 3.2 up.
        playerX -= dir.X * 4
        playerY -= dir.Y * 4
    End Sub

    ''' <summary>
    ''' Adds a grenade travelling at six times the aim direction and costs 100 score. KeyDown calls
    ''' it on every G press, with no cooldown.
    ''' </summary>
    Private Sub ThrowGrenade()
        Dim dir = GetAimDirection()
        Static r As New Random

        ' 5% of throws reverse the direction, so the grenade flies back behind the player.
        If r.Next(100) < 5 Then
            damageTexts.Add(New DamageText With {
            .X = playerX, .Y = playerY,
            .Text = "OOPS! Wrong way!",
            .Life = 40
        })
            dir = New PointF(-dir.X, -dir.Y)
        End If

        grenades.Add(New Grenade With {
        .X = playerX,
        .Y = playerY,
        .DX = dir.X * 6,
        .DY = dir.Y * 6
    })
        DeductScore(100)
    End Sub


    ''' <summary>
    ''' Moves the player instantly along the facing direction, then blocks further dashes for 120
    ''' and grants 20 of invulnerability through the timers set below.
    ''' </summary>
    Private Sub Dash()
        Static r As New Random
        Dim distance As Integer = 120

        ' 4% of dashes go 300 instead of 120.
        If r.Next(100) < 4 Then
            distance = 300
            damageTexts.Add(New DamageText With {
            .X = playerX, .Y = playerY,
            .Text = "GOAT DASH!",
            .Life = 40
        })
        End If

        ' faceX and faceY scale the distance, so a facing of (1,0) moves 120 pixels right.
        playerX += faceX * distance
        playerY += faceY * distance
        dashCooldown = 120
        dashInvuln = 20


    End Sub
#End Region

#Region "INPUT KEYS"
    ''' <summary>
    ''' Routing order matters: menu keys apply until gameStarted is set, then shop keys while
    ''' shopOpen is set, and gameplay keys only after both checks pass.
    ''' </summary>
    Private Sub Form1_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If gameStarted = False Then
            HandleMenuInput(e.KeyCode)
            Return
        End If

        If shopOpen Then
            HandleShopInput(e.KeyCode)
            Return
        End If

        Select Case e.KeyCode
            Case Keys.P
                paused = Not paused
            Case Keys.Left
                ' Arrow keys only set flags here. Form1_KeyUp clears them when the key is
                ' released.
                moveLeft = True
            Case Keys.Right
                moveRight = True
            Case Keys.Up
                moveUp = True
            Case Keys.Down
                moveDown = True
            Case Keys.Space
                ' Space and Insert fire only when the cooldown has reached 0. Holding the key
                ' relies on key repeat to try again.
                If shootCooldown = 0 Then FireWeapon()
            Case Keys.Insert
                If shootCooldown = 0 Then FireSpreadShot()
            Case Keys.G
                ThrowGrenade()
            Case Keys.ShiftKey
                If dashCooldown = 0 Then Dash()
            Case Keys.Q
                ' Q fires the shotgun forward and W fires it backward. Neither checks a cooldown,
                ' and each costs 100 score.
                ShootShotgun(0)
                DeductScore(100)
            Case Keys.W
                ShootShotgun(1)
                DeductScore(100)
            ' Number keys only choose the weapon. FireWeapon reads currentWeapon on the next Space
            ' press.
            Case Keys.D1
                currentWeapon = WeaponType.Pistol
            Case Keys.D2
                currentWeapon = WeaponType.Shotgun
            Case Keys.D3
                currentWeapon = WeaponType.MachineGun
            Case Keys.D4
                currentWeapon = WeaponType.Sniper
            Case Keys.D5
                currentWeapon = WeaponType.BananaLauncher
            Case Keys.L
                ' L skips straight to the next level without the shop.
                level += 1
                SpawnLevel()
            Case Keys.F1
                playerAI = Not playerAI
            Case Keys.Escape
                End
            Case Keys.H
                Static r As New Random
                Dim msgs() As String = {
                "BAAA!",
                "HONK!",
                "The goats are confused.",
                "You have alerted the goats.",
                "Goat communication initiated.",
                "The goat council acknowledges you.",
                "Warning: Goat noises detected."
            }
                MessageBox.Show(msgs(r.Next(msgs.Length)), "Goat Communication")
        End Select
    End Sub

    ''' <summary>
    ''' Clears the movement flag for a released arrow key. Any key release has a 5 in 10000 chance
    ''' to show a comic message.
    ''' </summary>
    Private Sub Form1_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        Static r As New Random
        Select Case e.KeyCode
            Case Keys.Left
                moveLeft = False
            Case Keys.Right
                moveRight = False
            Case Keys.Up
                moveUp = False
            Case Keys.Down
                moveDown = False
        End Select

        If r.Next(10000) < 5 Then
            Dim messages() As String = {
            "Screech!",
            "Stopping dramatically.",
            "That was intense walking.",
            "Movement cancelled.",
            "The goats noticed that."
        }

            damageTexts.Add(New DamageText With {
            .X = playerX,
            .Y = playerY,
            .Text = messages(r.Next(messages.Length)),
            .Life = 40
        })
        End If
    End Sub

    Private Sub Form1_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
        With e
            ' Stored in form client coordinates, the same space as playerX and playerY, for
            ' GetAimDirection.
            mouseX = .X
            mouseY = .Y
        End With
    End Sub
#End Region

#Region "POWERUPS / GRENADES / GOATS"

    ''' <summary>
    ''' Ages each pickup and applies the effect of any that the player's 30 by 30 box overlaps. The
    ''' loop runs backwards so RemoveAt does not shift items that have yet to be visited.
    ''' </summary>
    Private Sub UpdatePowerUps()
        Dim playerRect As New Rectangle(playerX, playerY, 30, 30)

        For i As Integer = powerups.Count - 1 To 0 Step -1
            Dim p As PowerUp = powerups(i)
            p.Life -= 1

            If playerRect.IntersectsWith(p.Rect()) Then
                Select Case p.Type
                    Case 0
                        ' Heals 200 but never above 1000. At 900 health this gives 1000.
                        playerHealth = Math.Min(playerHealth + 200, 1000)
                    Case 1
                        rapidFireTimer = 600
                    Case 2
                        shieldTimer = 600
                    Case 3
                        slowMoTimer = 600
                    Case 4
                        TriggerExplosion(playerX, playerY)
                    Case 5
                        freezeTimer = 300
                    Case 6
                        ' Type 6 is the one collected pickup that stays in the list. It is updated
                        ' with the player position instead of applying an effect.
                        p.Update(playerX, playerY, rnd)
                    Case 7
                        slipperyTimer = 300
                        damageTexts.Add(New DamageText With {
                            .X = playerX, .Y = playerY,
                            .Text = "SLIPPERY!",
                            .Life = 40
                    })
                    Case 8
                        ' Rubber Chicken
                        damageTexts.Add(New DamageText With {
                            .X = playerX,
                            .Y = playerY,
                            .Text = "✨ A mysterious rubber chicken power-up appeared! ✨",
                            .Life = 80
                        })
                    ' Type 9 picks one of five outcomes with equal chance: teleport, explosion,
                    ' bonus score, screen shake or a message.
                    Case 9
                        Dim x As Integer = rnd.Next(5)
                        Select Case x
                            Case 0
                                ' The teleport range uses the form's Width and Height minus the
                                ' 30-pixel player size.
                                playerX = rnd.Next(Width - 30)
                                playerY = rnd.Next(Height - 30)
                                damageTexts.Add(New DamageText With {
                            .X = playerX, .Y = playerY,
                            .Text = "GOAT TELEPORT!",
                            .Life = 60
                        })
                            Case 1
                                TriggerExplosion(playerX, playerY)
                                damageTexts.Add(New DamageText With {
                            .X = playerX, .Y = playerY,
                            .Text = "GOAT CHAOS!",
                            .Life = 60
                        })
                            Case 2
                                score += 250
                                damageTexts.Add(New DamageText With {
                            .X = playerX, .Y = playerY,
                            .Text = "+250 CHAOS BONUS",
                            .Life = 60
                        })
                            Case 3
                                ' Sets shakeTimer directly, so ApplyScreenShake starts from
                                ' strength 20 and decays one per frame.
                                shakeTimer = 20
                                damageTexts.Add(New DamageText With {
                            .X = playerX, .Y = playerY,
                            .Text = "GOATS PANICKING!",
                            .Life = 60
                        })
                            Case 4
                                damageTexts.Add(New DamageText With {
                            .X = playerX,
                            .Y = playerY,
                            .Text = "The goats are judging you.",
                            .Life = 80
                        })
                        End Select

                End Select
                ' A type 6 pickup the player is touching is neither removed here nor expired in
                ' the Else branch, so it lasts while the overlap continues.
                If p.Type <> 6 Then
                    powerups.RemoveAt(i)
                End If
            Else
                ' Uncollected pickups vanish once their life reaches 0.
                If p.Life <= 0 Then powerups.RemoveAt(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Moves each grenade, bounces it off walls and explodes it when its Timer runs out. Like
    ''' UpdatePowerUps, it walks backwards so RemoveAt is safe.
    ''' </summary>
    Private Sub UpdateGrenades()
        For i As Integer = grenades.Count - 1 To 0 Step -1
            Dim g As Grenade = grenades(i)
            g.X += g.DX
            g.Y += g.DY
            g.Timer -= 1

            ' Chaotic grenade "thinking": small random velocity change when close to exploding
            If g.Timer < 15 Then
                g.DX += rnd.Next(-1, 2)
                g.DY += rnd.Next(-1, 2)
                ' Once the jitter starts, each speed is limited to ±4, so a throw at speed 6 slows
                ' within its last 15 ticks.
                If g.DX > 4 Then g.DX = 4
                If g.DX < -4 Then g.DX = -4
                If g.DY > 4 Then g.DY = 4
                If g.DY < -4 Then g.DY = -4
            End If

            g.Update(rnd)

            Dim gRect As New Rectangle(g.X, g.Y, 10, 10)
            For Each w In walls
                If gRect.IntersectsWith(w.Rect) Then
                    ' Hitting any wall reverses both components, sending the grenade back along
                    ' its path, and Exit For stops a second wall from flipping it again in the
                    ' same tick.
                    g.DX = -g.DX
                    g.DY = -g.DY
                    Exit For
                End If
            Next
            If g.Timer <= 0 Then
                TriggerExplosion(g.X, g.Y)
                ' This visual explosion is added on top of TriggerExplosion. It uses 40 for
                ' both size and life.
                explosions.Add(New Explosion With {.X = g.X, .Y = g.Y, .Size = 40, .Life = 40})
                grenades.RemoveAt(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Steers goat g using neighbours within 120 pixels: alignment with their average velocity,
    ''' cohesion toward their average position, and separation from those within 40 pixels. Dead
    ''' goats and g itself are ignored.
    ''' </summary>
    Private Sub ApplyBoids(g As Goat)
        Dim sepX As Double = 0
        Dim sepY As Double = 0
        Dim alignX As Double = 0
        Dim alignY As Double = 0
        Dim cohX As Double = 0
        Dim cohY As Double = 0
        Dim count As Integer = 0

        For Each other In goats
            If other Is g OrElse Not other.Alive Then Continue For

            Dim dx = other.X - g.X
            Dim dy = other.Y - g.Y
            Dim d2 As Double = dx * dx + dy * dy
            ' Squared distances avoid a square root, so 120 * 120 = 14400 marks the neighbour
            ' radius.
            If d2 < 120 * 120 Then
                count += 1
                alignX += other.VX
                alignY += other.VY
                cohX += other.X
                cohY += other.Y
                If d2 < 40 * 40 Then
                    ' Separation adds the vector away from each close neighbour. A goat 30 pixels
                    ' to the right gives sepX -30, which becomes a VX change of -0.9 below.
                    sepX -= dx
                    sepY -= dy
                End If
            End If
        Next
        ' With no neighbours every sum stays 0, so only the rare random kick can change the
        ' velocity.
        If count > 0 Then
            alignX /= count
            alignY /= count
            ' Turns the sum of positions into an offset from g to the group's centre. Neighbours
            ' averaging 100 pixels to the right add 0.08 to VX.
            cohX = (cohX / count) - g.X
            cohY = (cohY / count) - g.Y
        End If
        g.VX += sepX * 0.03
        g.VY += sepY * 0.03
        g.VX += alignX * 0.02
        g.VY += alignY * 0.02
        g.VX += cohX * 0.0008
        g.VY += cohY * 0.0008

        ' Goat "chaos": random small kick occasionally
        If rnd.Next(500) = 0 Then
            g.VX += (rnd.NextDouble() * 8 - 4)
            g.VY += (rnd.NextDouble() * 8 - 4)
        End If
    End Sub

    ' Enforce grid bounds (GridMaxX/GridMaxY) with small random nudges on hitting bounds


    Private Function ClampGrid(p As Point) As Point
        ' Clamps p into 0..GridMaxX by 0..GridMaxY. Each axis that was out of range nudges the
        ' other axis by -1, 0 or 1.
        Dim x As Integer = p.X
        Dim y As Integer = p.Y

        If x < 0 Then
            ' Example: (-2, 17) becomes x 0, and a +1 nudge makes y 18, so the y check then clamps
            ' y to 17 and nudges x.
            x = 0 : y += rnd.Next(-1, 2)
        ElseIf x > GridMaxX Then
            x = GridMaxX : y += rnd.Next(-1, 2)
        End If

        If y < 0 Then
            y = 0 : x += rnd.Next(-1, 2)
        ElseIf y > GridMaxY Then
            y = GridMaxY : x += rnd.Next(-1, 2)
        End If

        ' The nudges can push an axis back out of range, as with x 0 nudged to -1, so a final
        ' clamp keeps the result within the grid.
        x = Math.Max(0, Math.Min(GridMaxX, x))
        y = Math.Max(0, Math.Min(GridMaxY, y))

        Return New Point(x, y)
    End Function

    ''' <summary>
    ''' Keeps a goat 10 pixels inside the left and top edges and 40 inside the right and bottom
    ''' edges of the client area.
    ''' </summary>
    Private Sub ClampGoatPosition(g As Goat)
        Dim hitWall As Boolean = False

        ' X-axis
        If g.X < 10 Then
            g.X = 10
            ' Makes the velocity point back into the area and speeds it up by 20%, so a VX of -5
            ' at the left edge becomes +6.
            g.VX = Math.Abs(g.VX) * 1.2
            hitWall = True
        ElseIf g.X > ClientSize.Width - 40 Then
            g.X = ClientSize.Width - 40
            g.VX = -Math.Abs(g.VX) * 1.2
            hitWall = True
        End If

        ' Y-axis
        If g.Y < 10 Then
            g.Y = 10
            g.VY = Math.Abs(g.VY) * 1.2
            hitWall = True
        ElseIf g.Y > ClientSize.Height - 40 Then
            g.Y = ClientSize.Height - 40
            g.VY = -Math.Abs(g.VY) * 1.2
            hitWall = True
        End If

        ' Optional: small random nudge when hitting a wall for chaos
        If hitWall AndAlso rnd.Next(4) = 0 Then
            g.VX += (rnd.NextDouble() * 6 - 3)
            g.VY += (rnd.NextDouble() * 6 - 3)
        End If
    End Sub

#End Region

#Region "WEAPON FIRE"
    ''' <summary>
    ''' Fires 11 pellets along the facing direction rather than the mouse aim. A non-zero direction
    ''' fires backward from a point behind the player.
    ''' </summary>
    Private Sub ShootShotgun(direction As Integer)
        ' direction: 0 = forward, 1 = back
        Dim dirX As Double = faceX
        Dim dirY As Double = faceY
        Dim startX As Integer = playerX + 12
        Dim startY As Integer = playerY + 12

        If direction <> 0 Then ' back
            dirX = -dirX
            dirY = -dirY
            startX = playerX - 12
            startY = playerY - 12
        End If

        ' Fire 11 pellets with slight random spread
        For i As Integer = -5 To 5
            ' Offsets run -0.75..0.75 in steps of 0.15 and are added to both components, as in
            ' FireSpreadShot.
            Dim spread As Double = i * 0.15
            Dim px As Double = dirX + spread
            Dim py As Double = dirY + spread

            ' Occasionally flip a pellet direction for chaos
            If rnd.Next(15) = 0 Then
                px = rnd.NextDouble() * 2 - 1
                py = rnd.NextDouble() * 2 - 1
            End If

            bullets.Add(New Bullet With {
            .X = startX,
            .Y = startY,
            .DX = px,
            .DY = py
        })
        Next
    End Sub

    ''' <summary>
    ''' Fires the current weapon along the mouse aim, sets that weapon's cooldown, and then applies
    ''' recoil whatever was fired.
    ''' </summary>
    Private Sub FireWeapon()
        Dim dir = GetAimDirection()
        Dim weapon = currentWeapon

        ' Occasionally misfire with a different weapon for chaos
        If rnd.Next(120) = 0 Then
            Dim values = System.Enum.GetValues(GetType(WeaponType))
            weapon = CType(values.GetValue(rnd.Next(values.Length)), WeaponType)
            damageTexts.Add(New DamageText With {
            .X = playerX,
            .Y = playerY,
            .Text = "WRONG WEAPON!",
            .Life = 40
        })
        End If

        Select Case weapon
            Case WeaponType.Pistol
                SpawnBullet(dir.X, dir.Y)
                shootCooldown = 10
            Case WeaponType.Shotgun
                ' Seven pellets with offsets -0.45..0.45, with the same diagonal spread as
                ' FireSpreadShot.
                For i = -3 To 3
                    Dim spread = i * 0.15
                    SpawnBullet(dir.X + spread, dir.Y + spread)
                Next
                shootCooldown = 25
            Case WeaponType.MachineGun
                SpawnBullet(dir.X, dir.Y)
                shootCooldown = 3
            Case WeaponType.Sniper
                ' Doubling the direction makes the sniper bullet twice as fast, not a different
                ' size.
                SpawnBullet(dir.X * 2, dir.Y * 2)
                shootCooldown = 40
            Case WeaponType.BananaLauncher
                ' The banana uses the facing direction at triple speed and starts at the player's
                ' corner, without the offset that SpawnBullet adds.
                bullets.Add(New Bullet With {
                .X = playerX,
                .Y = playerY,
                .DX = faceX * 3,
                .DY = faceY * 3,
                .IsBanana = True
            })
                shootCooldown = 40
                damageTexts.Add(New DamageText With {
                .X = playerX, .Y = playerY,
                .Text = "BANANA!",
                .Life = 40
            })
        End Select
        ' Recoil uses the mouse aim even when the banana flew along the facing direction.
        ApplyRecoil(dir)
    End Sub

    ''' <summary>
    ''' Adds one bullet starting 12 right and 16 down from the player's corner. One bullet in 80
    ''' also shows a quote at its start.
    ''' </summary>
    Private Sub SpawnBullet(dx As Double, dy As Double)
        Dim b = New Bullet With {
            .X = playerX + 12,
            .Y = playerY + 16,
            .DX = dx,
            .DY = dy
        }
        bullets.Add(b)

        If rnd.Next(80) = 0 Then
            Dim msgs() As String = {
            "GOODBYE WORLD!",
            "WHEEEE!",
            "I WAS JUST BORN!",
            "THIS IS MY MOMENT!",
            "FOR GLORY!",
            "HERE I GOOOO!",
            "NO REGRETS!",
            "THIS IS GONNA BE AWESOME!",
            "YOLOOOOO!",
            "SEND IT!",
            "WATCH ME FLY!",
            "FULL SEND MODE!",
            "I BELIEVE I CAN FLY!",
            "TO INFINITY AND BEYOND!",
            "THIS IS EITHER GREAT OR TERRIBLE!"
        }
            damageTexts.Add(New DamageText With {
            .X = b.X,
            .Y = b.Y,
            .Text = msgs(rnd.Next(msgs.Length)),
            .Life = 40
        })
        End If
    End Sub

    ''' <summary>
    ''' Pushes the player's velocity opposite the shot. Aim (0.6, 0.8) reduces VX by 0.48 and VY by
    ''' 0.64.
    ''' </summary>
    Private Sub ApplyRecoil(dir As PointF)
        playerVX -= dir.X * 0.8
        playerVY -= dir.Y * 0.8

        ' One shot in 20 also adds a random shove of up to ±3 on each axis.
        If rnd.Next(20) = 0 Then
            playerVX += (rnd.NextDouble() * 6 - 3)
            playerVY += (rnd.NextDouble() * 6 - 3)

            damageTexts.Add(New DamageText With {
            .X = playerX,
            .Y = playerY,
            .Text = "WOAH!",
            .Life = 30
        })
        End If
    End Sub
#End Region

End Class
