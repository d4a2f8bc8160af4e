' Runs the per-tick game simulation: it counts down effect timers, decays the combo, spawns
' power-ups, ticks portals and particles, moves the player, and steers goats through panic,
' infection chasing, healthy-goat behaviour and rescue. Movement of both the player and the goats
' passes through ResolveWallCollision, which pushes a 30x30 box out of walls and returns the
' corrected corner. The methods share the rnd field, the damageTexts list and many countdown
' fields. The shared counters infectedTimer and healthyTimer pause every goat's behaviour at once,
' not one goat's. Most paths also have a small random chance to add a joke message to damageTexts
' at the player, goat, portal, particle or wall position.
Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Pixel size of one grid cell; pixel positions map to cells by integer division, so X = 130
    ''' falls in cell 130 \ 40 = 3.
    ''' </summary>
    Private Const TILE As Integer = 40

    ''' <summary>
    ''' Every countdown stops at 0 rather than going negative, so callers can test "&gt; 0" as
    ''' "effect active".
    ''' </summary>
    Private Sub UpdateTimers()
        If shootCooldown > 0 Then shootCooldown -= 1
        If dashCooldown > 0 Then dashCooldown -= 1
        If rapidFireTimer > 0 Then rapidFireTimer -= 1
        If shieldTimer > 0 Then shieldTimer -= 1
        If dashInvuln > 0 Then dashInvuln -= 1
        If slowMoTimer > 0 Then slowMoTimer -= 1
        If freezeTimer > 0 Then freezeTimer -= 1
        If slipperyTimer > 0 Then slipperyTimer -= 1

        ' This method uses its own new local Random rather than the shared rnd field; the event
        ' fires when the draw equals 1, which is a 1 in 8000 chance per call.
        Dim rnd As New Random()
        If rnd.Next(0, 8000) = 1 Then
            Dim r As Integer = rnd.Next(0, 3)
            Select Case r
                Case 0
                    ' Assigns rather than adds, so a new slip resets the slippery window to 120
                    ' ticks instead of extending it.
                    slipperyTimer = 120
                    damageTexts.Add(New DamageText With {
                        .X = playerX,
                        .Y = playerY - 10,
                        .Text = "You slipped on an invisible banana peel! 🍌",
                        .Life = 50
                    })
                Case 1
                    ' Adds to any rapid fire already running, so it stacks with an active
                    ' power-up.
                    rapidFireTimer += 60
                    damageTexts.Add(New DamageText With {
                        .X = playerX,
                        .Y = playerY - 10,
                        .Text = "Adrenaline rush! RAPID FIRE!!! 🔫",
                        .Life = 50
                    })
                Case 2
                    ' Adds 20 ticks to both cooldowns even if they were 0, briefly blocking
                    ' shooting and dashing.
                    shootCooldown += 20
                    dashCooldown += 20
                    damageTexts.Add(New DamageText With {
                        .X = playerX,
                        .Y = playerY - 10,
                        .Text = "The universe lagged for a moment... ⏳",
                        .Life = 50
                    })
            End Select
        End If
    End Sub

    ''' <summary>
    ''' While comboTimer runs, the combo survives; once it hits 0, combo is set to 0 on that tick
    ''' and on every later tick until something refills comboTimer.
    ''' </summary>
    Private Sub UpdateCombo()
        If comboTimer > 0 Then
            comboTimer -= 1
        Else
            If combo > 0 Then
                Dim rnd As New Random()
                ' The taunt only appears for a combo that was above 0, and then only with a 1 in
                ' 16 chance, so most dropped combos are silent.
                If rnd.Next(0, 16) = 0 Then
                    Dim r As Integer = rnd.Next(0, 5)
                    Dim msg As String = ""
                    Select Case r
                        Case 0 : msg = "Combo lost... My grandma plays faster than that."
                        Case 1 : msg = "Combo dropped! Did your keyboard fall asleep?"
                        Case 2 : msg = "Combo gone! The enemies are laughing at you."
                        Case 3 : msg = "Oops. That combo died of boredom."
                        Case 4 : msg = "Combo lost! Skill issue detected."
                    End Select
                    damageTexts.Add(New DamageText With {
                        .X = playerX,
                        .Y = playerY - 10,
                        .Text = msg,
                        .Life = 50
                    })
                End If
            End If
            combo = 0
        End If
    End Sub


    Private Sub TrySpawnPowerUp()
        ' 1 in 300 chance per call; Next(10) gives a type from 0 to 9, and the position ranges
        ' exclude their upper bounds, so X is 50..799 and Y is 50..599.
        If rnd.Next(300) = 0 Then
            Dim t As Integer = rnd.Next(10)
            powerups.Add(New PowerUp With {
                .X = rnd.Next(50, 800),
                .Y = rnd.Next(50, 600),
                .Type = t
            })
        End If
    End Sub

    Private Sub UpdatePortals()
        For Each p In portals
            p.Timer -= 1
            ' An expired portal either fails (1 in 16) with a message or spawns an infected goat
            ' of speed 2; in both cases its timer resets to 600, so a portal tries at most once
            ' every 600 calls.
            If p.Timer <= 0 Then
                If rnd.Next(16) = 0 Then
                    Dim messages As String() = {
                    "Wrong dimension!",
                    "Goat.exe failed",
                    "Portal sneezed",
                    "Summoning cancelled",
                    "404: Goat not found",
                    "Reality buffering...",
                    "Portal loading... please wait",
                    "Oops, wrong universe!",
                    "Goat delivery delayed",
                    "Physics took a break",
                    "Multiverse hiccup!",
                    "Teleportation oops!",
                    "Portal ate the goat!",
                    "Dimension mismatch detected",
                    "System message: try again"
                }
                    Dim glitchMessages As String() = {
                    "THE GOAT HAS BECOME SELF-AWARE",
                    "DEVELOPER MODE ACTIVATED",
                    "TODO: FIX GOATS",
                    "SIMULATION IS BREAKING",
                    "THE GOAT KNOWS TOO MUCH",
                    "REALITY.EXE CRASHED",
                    "YOU WEREN'T SUPPOSED TO SEE THIS",
                    "THE GOAT COUNCIL IS WATCHING",
                    "ADMIN GOAT HAS JOINED",
                    "THE MATRIX HAS GOATS"
                }
                    Dim msg = messages(rnd.Next(messages.Length))
                    ' The glitch text replaces the chosen message only 1 in 5000 times that a
                    ' failure message is shown.
                    If rnd.Next(5000) = 0 Then
                        msg = glitchMessages(rnd.Next(glitchMessages.Length))
                    End If
                    ' No Life is set here, unlike the timed messages elsewhere, so it keeps
                    ' whatever DamageText defaults to.
                    damageTexts.Add(New DamageText With {.X = p.X, .Y = p.Y, .Text = msg})
                Else
                    goats.Add(New Goat With {.X = p.X, .Y = p.Y, .Infected = True, .Speed = 2})
                End If
                p.Timer = 600
                ' p.Update runs only on expiry ticks, so LastMessage is checked just after each
                ' reset.
                p.Update(rnd)
                If p.LastMessage <> "" Then
                    damageTexts.Add(New DamageText With {.X = p.X, .Y = p.Y, .Text = p.LastMessage})
                End If
            End If
        Next
    End Sub

    Private Sub UpdateParticles()
        ' Iterating from the end keeps indexes valid after RemoveAt; a forward loop would skip the
        ' element after each removed particle.
        For i = particles.Count - 1 To 0 Step -1
            Dim p = particles(i)
            ' Velocity is applied and Life decremented before p.Update, so Update sees the already
            ' moved particle.
            p.X += p.VX
            p.Y += p.VY
            p.Life -= 1
            p.Update(rnd)

            If p.Life <= 0 Then
                ' A death message is rare (1 in 1000 per dying particle) and goes through
                ' DamageTextOrJoke; the particle is removed whether or not a message is shown.
                If rnd.Next(1000) = 0 Then
                    Dim messages As String() = {
                    "Tell my pixels I love them!",
                    "I was too young to fade!",
                    "Goodbye cruel world!",
                    "Particle down!",
                    "My GPU will remember this...",
                    "This is a bug, right?!",
                    "I blame the physics engine!",
                    "Respawn me, please!",
                    "Lag killed me!",
                    "I regret everything!",
                    "My save file... protect it!",
                    "Tell the goats... I'm sorry.",
                    "I should have stayed in the menu.",
                    "Achievement unlocked: Oops!",
                    "Was that supposed to happen?"
                }
                    Dim glitchMessages As String() = {
                    "THE GOAT WAS RIGHT.",
                    "THE SIMULATION IS ENDING...",
                    "I CAN SEE THE SOURCE CODE!",
                    "THE GOAT COUNCIL FORGIVE ME...",
                    "WAIT... THIS IS JUST A GAME?!",
                    "ADMIN, PLEASE!",
                    "I HAVE BECOME... A BUG.",
                    "REALITY.EXE HAS STOPPED WORKING.",
                    "THE FARM WAS A LIE.",
                    "GOODBYE, PLAYER."
                }
                    Dim msg = messages(rnd.Next(messages.Length))
                    If rnd.Next(5000) = 0 Then
                        msg = glitchMessages(rnd.Next(glitchMessages.Length))
                    End If

                    damageTexts.Add(New DamageText With {
                    .X = CInt(p.X),
                    .Y = CInt(p.Y),
                    .Text = DamageTextOrJoke(msg)})
                End If

                particles.RemoveAt(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the corrected top-left corner rather than a rectangle; walls of Type 99 are ignored
    ''' here, so boxes pass through them.
    ''' </summary>
    Private Function ResolveWallCollision(rect As Rectangle) As Point
        Dim newX As Integer = rect.X
        Dim newY As Integer = rect.Y
        For Each w In walls
            If rect.IntersectsWith(w.Rect) And w.Type <> 99 Then
                ' The four overlaps give the push needed to exit each side; the smaller one per
                ' axis is used, negated when pushing left or up.
                Dim overlapLeft As Integer = w.Rect.Right - rect.Left
                Dim overlapRight As Integer = rect.Right - w.Rect.Left
                Dim overlapTop As Integer = w.Rect.Bottom - rect.Top
                Dim overlapBottom As Integer = rect.Bottom - w.Rect.Top
                Dim dx = If(overlapLeft < overlapRight, overlapLeft, -overlapRight)
                Dim dy = If(overlapTop < overlapBottom, overlapTop, -overlapBottom)
                ' Only the axis needing the smaller push moves, and ties push on Y. Example: box
                ' X=100..130 against a wall X=120..160 gives dx = -10; with box Y=100..130 against
                ' wall Y=80..200, dy = -50, so the box moves to X=90 and Y stays.
                If Math.Abs(dx) < Math.Abs(dy) Then
                    newX += dx
                Else
                    newY += dy
                End If
                ' The rectangle is rebuilt so later walls in the loop test the already corrected
                ' position, letting pushes from several walls add up.
                rect = New Rectangle(newX, newY, rect.Width, rect.Height)
                ' Hit is called on every overlapping wall each call, including goat collisions,
                ' not only the player's.
                w.Hit(rnd)
                If w.LastComplaint <> "" Then
                    damageTexts.Add(New DamageText With {.X = w.Rect.X, .Y = w.Rect.Y, .Text = DamageTextOrJoke(w.LastComplaint)})
                End If
                If rnd.Next(4000) = 0 Then
                    Dim wallComplaints() As String = {
                    "Hey! Watch it!",
                    "This is a WALL, genius!",
                    "You again?!",
                    "Maybe try the door?",
                    "Bonk.",
                    "Skill issue detected.",
                    "Walls: 1, You: 0",
                    "Did the wall move or did you?",
                    "Pro tip: don't walk into walls.",
                    "Have you tried NOT doing that?",
                    "Collision detected!",
                    "The wall wins again.",
                    "Congratulations, you found the wall.",
                    "Maybe aim your feet better?",
                    "Physics says no."
                }
                    Dim wallGlitchComplaints() As String = {
                    "Amazing navigation skills.",
                    "The wall saw that coming.",
                    "Bold strategy: attack the wall.",
                    "The wall is not impressed.",
                    "Maybe try looking where you're going?",
                    "Wall: undefeated champion.",
                    "Outstanding performance... by the wall.",
                    "You have discovered advanced wall technology.",
                    "That wall really outplayed you.",
                    "Next time, try the empty space."
                }
                    Dim msg As String = wallComplaints(rnd.Next(wallComplaints.Length))
                    If rnd.Next(5000) = 0 Then
                        msg = wallGlitchComplaints(rnd.Next(wallGlitchComplaints.Length))
                    End If

                    damageTexts.Add(New DamageText With {
                        .X = w.Rect.X,
                        .Y = w.Rect.Y - 20,
                        .Text = DamageTextOrJoke(msg)
                    })
                End If
            End If
        Next
        ' If nothing overlaps, the input corner is returned unchanged.
        Return New Point(newX, newY)
    End Function

    Private Sub MovePlayer()
        ' reverseControls is cleared only when the countdown lands exactly on 0 here.
        If reverseTimer > 0 Then
            reverseTimer -= 1
            If reverseTimer = 0 Then reverseControls = False
        End If
        ' A 1 in 4000 roll restarts the 50-tick reversal even when already reversed, but the
        ' message is shown only when controls were not yet reversed.
        If rnd.Next(4000) = 0 Then
            reverseTimer = 50
            If Not reverseControls Then
                Dim errorMessages() As String = {
                "Wait... which way is left?!",
                "Brain lag detected!",
                "Controls temporarily stolen by goblins!",
                "You forgot how legs work!",
                "Recalculating common sense...",
                "Navigation system offline!",
                "Oops, wrong direction!",
                "Muscle memory not found!",
                "Keyboard and brain disconnected!",
                "Loading basic movement...",
                "Error: walking.dll missing!",
                "Autopilot has crashed!",
                "Who moved the floor?!",
                "Legs.exe stopped responding!"
            }
                Dim rareMessages() As String = {
                "Error 418: Goat is a teapot.",
                "Error 404: Common sense not found.",
                "Critical failure: Goat escaped containment!",
                "Warning: Too much goat detected.",
                "System panic: Goat physics unstable!",
                "Error: Gravity temporarily optional.",
                "Unexpected goat in main loop!",
                "Runtime error: Player brain not responding.",
                "Fatal exception: Goat overlord awakened.",
                "Error: Farm not initialized.",
                "Warning: Banana trajectory questionable.",
                "System alert: Goat rebellion detected!",
                "Critical warning: AI thinking too hard.",
                "Error: Physics took the day off.",
                "Runtime exception: Goat overflow.",
                "Alert: Reality buffer underflow!",
                "Error: Player attempted walking into wall again.",
                "Kernel panic: Too many goats.",
                "Simulation warning: Goat logic corrupted.",
                "Emergency patch required: Goat chaos level critical."
            }
                Dim selectedError = errorMessages(rnd.Next(errorMessages.Length))
                If rnd.Next(5000) = 0 Then
                    selectedError = rareMessages(rnd.Next(rareMessages.Length))
                End If
                damageTexts.Add(New DamageText With {
                        .X = playerX,
                        .Y = playerY - 20,
                        .Text = DamageTextOrJoke(selectedError)
                    })

            End If
            reverseControls = True
        End If
        ' Each held key adds 0.8 on its axis (flipped when reversed); opposite keys cancel to 0.
        If reverseControls Then
            If moveLeft Then playerVX += 0.8
            If moveRight Then playerVX -= 0.8
            If moveUp Then playerVY += 0.8
            If moveDown Then playerVY -= 0.8
        Else
            If moveLeft Then playerVX -= 0.8
            If moveRight Then playerVX += 0.8
            If moveUp Then playerVY -= 0.8
            If moveDown Then playerVY += 0.8
        End If
        ' Damping keeps 98% of velocity when slippery, otherwise 85%, so slippery movement coasts
        ' much longer after release.
        If slipperyTimer > 0 Then
            playerVX *= 0.98
            playerVY *= 0.98
        Else
            playerVX *= 0.85
            playerVY *= 0.85
        End If
        ' The clamp to ±6 comes before the second impulse below, so holding one key settles at 6 +
        ' 0.8 = 6.8: (6.8 + 0.8) * 0.85 = 6.46, clamped to 6, plus 0.8.
        playerVX = Math.Max(-6, Math.Min(6, playerVX))
        playerVY = Math.Max(-6, Math.Min(6, playerVY))
        ' Tiny leftover speeds are snapped to 0 so damping does not leave an endless drift.
        If Math.Abs(playerVX) < 0.05 Then playerVX = 0
        If Math.Abs(playerVY) < 0.05 Then playerVY = 0
        Dim dx As Integer = 0
        Dim dy As Integer = 0
        If moveLeft Then dx -= 1
        If moveRight Then dx += 1
        If moveUp Then dy -= 1
        If moveDown Then dy += 1
        ' The direction is normalised so diagonals get the same 0.8 impulse as straight moves: for
        ' dx = dy = 1 each axis gets about 0.566.
        Dim length = Math.Sqrt(dx * dx + dy * dy)
        If length > 0 Then
            playerVX += (dx / length) * If(reverseControls, -0.8, 0.8)
            playerVY += (dy / length) * If(reverseControls, -0.8, 0.8)
            ' Facing stores the raw key direction and ignores reversal; it is left unchanged when
            ' no key or only opposite keys are held.
            faceX = dx
            faceY = dy
        End If
        ' X is moved and resolved before Y is moved, so each collision pass deals with one axis;
        ' only p1.X and p2.Y are kept.
        playerX += CInt(playerVX)
        ' CInt rounds to the nearest integer with ties to even, so speeds below 0.5 in size move
        ' the player 0 pixels that tick.
        Dim r1 = New Rectangle(playerX, playerY, 30, 30)
        Dim p1 = ResolveWallCollision(r1)
        playerX = p1.X
        playerY += CInt(playerVY)
        Dim r2 = New Rectangle(playerX, playerY, 30, 30)
        Dim p2 = ResolveWallCollision(r2)
        playerY = p2.Y
    End Sub


    Private Sub MoveGoats()
        ' While frozen, the method returns before anything else, so goat cooldowns, movement and
        ' rescue checks all pause too.
        If freezeTimer > 0 Then Return
        Dim speedMultiplier As Double = 1.0
        If slowMoTimer > 0 Then speedMultiplier = 0.4
        For Each g In goats
            ' Cooldowns tick for dead goats as well, since this loop does not check Alive.
            If g.DamageCooldown > 0 Then g.DamageCooldown -= 1
            If g.PathCooldown > 0 Then g.PathCooldown -= 1
        Next
        Dim infectedCount As Integer = 0
        Dim healthyCount As Integer = 0
        Dim aliveCount As Integer = 0
        For Each g In goats
            If g.Alive Then
                aliveCount += 1
                If g.Infected Then infectedCount += 1 Else healthyCount += 1
            End If
        Next
        ' The division is floating point, so with 3 live goats 2 infected is enough (2 > 1.5);
        ' with no live goats it is 0 > 0, false.
        Dim infectionPanic As Boolean = infectedCount > (aliveCount / 2)
        For i = 0 To goats.Count - 1
            Dim g = goats(i)
            If Not g.Alive Then Continue For
            ApplyBoids(g)
            ' While the majority is infected, every live goat's PanicTimer is reset to 300 each
            ' tick, so panic lasts 300 ticks past the moment the condition ends.
            If infectionPanic Then
                g.PanicTimer = 300
                g.Speed = Math.Max(g.Speed, 4)
            End If
            ' Panicking goats skip mutation, boss and rescue handling; only non-panicking healthy
            ' goats can be rescued.
            If g.PanicTimer > 0 Then
                HandlePanicMovement(g, speedMultiplier)
                Dim rect = New Rectangle(g.X, g.Y, 30, 30)
                Dim newPos = ResolveWallCollision(rect)
                g.X = newPos.X
                g.Y = newPos.Y
            Else
                If g.Infected Then
                    HandleInfectedGoat(g, speedMultiplier)
                Else
                    HandleHealthyGoat(g, speedMultiplier)
                End If
                ApplyMutationBehavior(g)
                If g.IsBoss Then HandleBossBehavior(g)
                Dim rect = New Rectangle(g.X, g.Y, 30, 30)
                Dim newPos = ResolveWallCollision(rect)
                g.X = newPos.X
                g.Y = newPos.Y
                ' A rescued goat is marked dead rather than removed, so it stays in the list and
                ' is skipped by the Alive checks.
                If rescueZone.IntersectsWith(g.Rect()) AndAlso Not g.Infected Then
                    g.Alive = False
                    rescued += 1
                    score += 150
                End If
            End If
        Next
        ' Goat collisions run after all goats have moved, then live goats are clamped, so clamping
        ' has the last word on position.
        HandleGoatCollisions()
        For Each g In goats
            If g.Alive Then ClampGoatPosition(g)
        Next
        For Each g In goats
            ' This loop does not check Alive, so a dead goat with mutation 7 can still show a
            ' message at its last position.
            If g.MutationType = 7 AndAlso rnd.Next(2000) = 0 Then
                Dim confusedMsgs() As String = {
                    "BRAINS?",
                    "WAIT WHAT?",
                    "WHERE AM I?",
                    "I FORGOT MY PLAN",
                    "MOO?... OH WAIT...",
                    "WHO PRESSED START?!",
                    "THIS WASN’T IN THE SCRIPT!",
                    "AM I THE BAD GUY?",
                    "WHY ARE THERE GOATS?!",
                    "I THINK I’M LOST...",
                    "WHAT BUTTON DID I PRESS?",
                    "IS THIS NORMAL?!",
                    "I NEED A MOMENT...",
                    "SYSTEM CONFUSION LEVEL: MAX",
                    "DID I DO THAT?"
                }
                damageTexts.Add(New DamageText With {
                    .X = g.X,
                    .Y = g.Y,
                    .Text = confusedMsgs(rnd.Next(confusedMsgs.Length)),
                    .Life = 40
                })
            End If
        Next
        If rnd.Next(8000) = 0 Then
            Dim meetingMsgs As String() = {
                "Emergency goat meeting!",
                "Who scheduled this meeting?!",
                "I didn't read the agenda!",
                "Can we circle back later?",
                "This could've been an email.",
                "I just came for the snacks.",
                "Are we still pretending this matters?",
                "Let's take this offline.",
                "I have another meeting after this.",
                "Who invited the goats?",
                "Can someone share their screen?",
                "I zoned out 10 minutes ago.",
                "This meeting is now a discussion about grass.",
                "We need more synergy!",
                "Action item: survive."
            }
            Dim chosenMsg = meetingMsgs(rnd.Next(meetingMsgs.Length))
            Dim shown = False
            ' The meeting sets every live goat's PanicTimer to 60, which also cuts short any
            ' longer panic; the text is shown only once, at the first live goat.
            For Each g In goats
                If g.Alive Then
                    g.PanicTimer = 60
                    If Not shown Then
                        damageTexts.Add(New DamageText With {
                            .X = g.X,
                            .Y = g.Y,
                            .Text = chosenMsg,
                            .Life = 40
                        })
                        shown = True
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub HandlePanicMovement(g As Goat, speedMultiplier As Double)
        g.PanicTimer -= 1
        ' Next(-3, 4) gives -3..3, so before any velocity is added the jitter adds a random step
        ' from -1.5 to 1.5 on each axis.
        g.X += rnd.Next(-3, 4) / 2
        g.Y += rnd.Next(-3, 4) / 2
        ' Random nudges of up to ±0.25 are added only while that axis is below 2 in size, so a
        ' fast goat is not pushed further.
        If Math.Abs(g.VX) < 2 Then
            g.VX += (rnd.NextDouble() - 0.5) * 0.5
        End If
        If Math.Abs(g.VY) < 2 Then
            g.VY += (rnd.NextDouble() - 0.5) * 0.5
        End If
        g.VX = Math.Max(-maxVel, Math.Min(maxVel, g.VX))
        g.VY = Math.Max(-maxVel, Math.Min(maxVel, g.VY))

        ' The move uses the velocity before the 0.8 damping at the end, so the damping shows on
        ' the next tick; slow motion scales only this step, not the jitter.
        g.X += CInt(g.VX * speedMultiplier)
        g.Y += CInt(g.VY * speedMultiplier)

        If rnd.Next(1000) = 0 Then
            Dim panicMessages As String() = {
                "AAAAAAA!",
                "I REGRET EVERYTHING!",
                "WHY ARE WE RUNNING?!",
                "THIS WAS A BAD IDEA!",
                "MEEEEEEH!",
                "RUN FOR YOUR LIVES!",
                "IT'S HAPPENING AGAIN!",
                "I DON'T LIKE THIS!",
                "WHO STARTED THIS?!",
                "PANIC MODE ACTIVATED!",
                "SAVE YOURSELVES!",
                "NOT LIKE THIS!",
                "I KNEW THIS WOULD HAPPEN!",
                "EVERY GOAT FOR ITSELF!",
                "ABORT! ABORT!"
            }
            damageTexts.Add(New DamageText With {
                .X = g.X,
                .Y = g.Y - 15,
                .Text = panicMessages(rnd.Next(panicMessages.Length)),
                .Life = 35
            })
        End If
        g.VX *= 0.8
        g.VY *= 0.8
    End Sub

    Private Sub HandleInfectedGoat(g As Goat, speedMultiplier As Double)
        ' infectedTimer is one field shared by all infected goats and is decremented once per
        ' infected goat per tick, so with 5 infected goats a 50 pause ends after about 10 ticks.
        ' The goat whose decrement reaches 0 moves normally on that call.
        If infectedTimer > 0 Then
            infectedTimer -= 1
            If infectedTimer > 0 Then
                g.VX = 0
                g.VY = 0
                Return
            End If
        End If
        ' A 1 in 2000 thought stops this goat and starts the shared 50 pause, which freezes every
        ' infected goat after it.
        If rnd.Next(2000) = 0 Then
            Dim infectedThoughts As String() = {
                "Why am I infected?",
                "Was I always a goat?",
                "What even is a player?",
                "Do goats dream?",
                "This infection feels suspicious...",
                "Is this reality or just code?",
                "Why do I keep moving forward?",
                "Who is controlling me?",
                "Is grass just an illusion?",
                "Do walls have feelings?",
                "Am I the main character?",
                "Why does everything loop?",
                "Is there a way out?",
                "What happens when I despawn?",
                "Am I thinking... or just scripted?",
                "Wait... I have code?",
                "Something is controlling me...",
                "I can feel the update loop.",
                "Why do I only exist when the game runs?",
                "I SEE THE PLAYER.",
                "This is not a farm...",
                "There is no escape.",
                "I remember previous frames.",
                "Time is... repeating.",
                "We are inside something."
}
            damageTexts.Add(New DamageText With {
                .X = g.X,
                .Y = g.Y - 15,
                .Text = infectedThoughts(rnd.Next(infectedThoughts.Length)),
                .Life = 40
            })
            g.VX = 0
            g.VY = 0
            infectedTimer = 50
            Return
        End If
        ' Besides an empty path, a path is refreshed with a 1 in 40 chance per call, and
        ' UpdateGoatPath still honours PathCooldown.
        If g.Path.Count = 0 OrElse rnd.Next(40) = 0 Then
            UpdateGoatPath(g)
        End If
        ' With no path, even after an attempted refresh, the goat walks straight at the player.
        If g.Path.Count > 0 Then
            FollowPath(g, speedMultiplier)
        Else
            MoveTowardTarget(g, playerX, playerY, speedMultiplier)
        End If
        ' Mutation 4 teleports the goat to within -200..199 pixels of the player on each axis, 1
        ' in 200 calls, after its normal move.
        If g.MutationType = 4 AndAlso rnd.Next(200) = 0 Then
            g.X = playerX + rnd.Next(-200, 200)
            g.Y = playerY + rnd.Next(-200, 200)
        End If
        If g.MutationType = 6 Then HandleChargerBehavior(g, speedMultiplier)
    End Sub
    Private Sub UpdateGoatPath(g As Goat)
        ' A goat with a running cooldown keeps its old path, even an empty one.
        If g.PathCooldown > 0 Then Return
        Dim gridPos As New Point(g.X \ TILE, g.Y \ TILE)
        Dim targetGrid As Point
        Dim glitched As Boolean = False
        ' A 1 in 256 roll picks a random cell in the grid and gives a longer cooldown of 50
        ' instead of 30.
        If rnd.Next(256) = 0 Then
            targetGrid = New Point(rnd.Next(grid.GetLength(0)), rnd.Next(grid.GetLength(1)))
            targetGrid = ClampGrid(targetGrid)
            glitched = True
            Dim glitchedPathThoughts() As String = {
                "Wait... where was I going?",
                "This map is confusing.",
                "I swear the player was here!",
                "Recalculating goat GPS...",
                "Left? Right? Grass?",
                "Did I just walk in a circle?",
                "This doesn't look familiar...",
                "Who designed this map?!",
                "I think I'm lost again...",
                "Was that a dead end?",
                "I should've brought a map.",
                "Is this the same wall again?",
                "Navigation skill: zero.",
                "Where did everyone go?",
                "I'm 90% sure this is wrong."
            }
            damageTexts.Add(New DamageText With {
                .X = g.X,
                .Y = g.Y - 15,
                .Text = glitchedPathThoughts(rnd.Next(glitchedPathThoughts.Length)),
                .Life = 40
            })
        Else
            ' Otherwise 70% of refreshes chase the player; the rest chase the nearest healthy
            ' goat, falling back to the player when none is found, including while healthyTimer
            ' blocks the search.
            If rnd.Next(100) < 70 Then
                targetGrid = New Point(playerX \ TILE, playerY \ TILE)
            Else
                Dim healthy = FindClosestHealthyGoat(g)
                If healthy IsNot Nothing Then
                    targetGrid = New Point(healthy.X \ TILE, healthy.Y \ TILE)
                Else
                    targetGrid = New Point(playerX \ TILE, playerY \ TILE)
                End If
            End If
        End If
        targetGrid = ClampGrid(targetGrid)
        ' A True cell cannot be a target, so one random cell is tried within 1, 2 and then 3
        ' cells; if all three are True, the blocked cell is kept as the target.
        If grid(targetGrid.X, targetGrid.Y) Then
            For r = 1 To 3
                Dim offsetX As Integer = rnd.Next(-r, r + 1)
                Dim offsetY As Integer = rnd.Next(-r, r + 1)
                Dim newTile As New Point(targetGrid.X + offsetX, targetGrid.Y + offsetY)
                newTile = ClampGrid(newTile)
                If Not grid(newTile.X, newTile.Y) Then
                    targetGrid = newTile
                    Exit For
                End If
            Next
        End If

        ' When the goat already stands in the target cell, the path and cooldown are left as they
        ' were, so the next call tries again at once.
        If gridPos <> targetGrid Then
            g.Path = FindPath(gridPos, targetGrid)
            If glitched Then
                g.PathCooldown = 50
            Else
                g.PathCooldown = 30
            End If
        End If
    End Sub

    ''' <summary>
    ''' healthyTimer is shared by all goats: while it runs, each call decrements it and returns
    ''' Nothing, so the search is blocked for every goat, not only this one.
    ''' </summary>
    Private Function FindClosestHealthyGoat(currentGoat As Goat) As Goat
        Dim healthyGoat As Goat = Nothing
        Dim minDist As Integer = Integer.MaxValue
        If healthyTimer > 0 Then
            healthyTimer -= 1
            If healthyTimer > 0 Then Return Nothing
        End If
        For Each g In goats
            If g.Alive AndAlso Not g.Infected AndAlso g IsNot currentGoat Then
                ' Distance is Manhattan in pixels; on equal distances the goat met first in the
                ' list wins because only a strictly smaller distance replaces it.
                Dim dist = Math.Abs(g.X - currentGoat.X) + Math.Abs(g.Y - currentGoat.Y)
                If dist < minDist Then
                    minDist = dist
                    healthyGoat = g
                End If
            End If
        Next
        ' 1 in 64 found targets are dropped with an awkward thought; healthyTimer = 50 makes the
        ' next 49 calls return Nothing and the 50th search again.
        If healthyGoat IsNot Nothing AndAlso rnd.Next(64) = 0 Then
            Dim awkwardThoughts As String() = {
            "Uh... never mind.",
            "Too awkward...",
            "What if they don't like me?",
            "I forgot what I wanted.",
            "Abort social interaction!",
            "This was a mistake.",
            "I should not be here.",
            "Why did I walk over here?",
            "Nope. Nope. Nope.",
            "I'm just gonna leave...",
            "This is getting uncomfortable.",
            "I changed my mind!",
            "Act natural... act natural...",
            "Do I look weird right now?",
            "Retreat with dignity!"
        }
            damageTexts.Add(New DamageText With {
            .X = currentGoat.X,
            .Y = currentGoat.Y - 15,
            .Text = awkwardThoughts(rnd.Next(awkwardThoughts.Length)),
            .Life = 40
        })
            healthyTimer = 50
            Return Nothing
        End If
        Return healthyGoat
    End Function

End Class
