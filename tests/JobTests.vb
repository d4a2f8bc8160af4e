' One test for each job in ../shared/JOBS.md, numbered as there. Job 17 (Escape ends the process)
' is left to a run of the program.
Public Class JobTests

    <Fact>
    Public Sub Job01_StartShowsTheMenuWindowWithTheSavedHighScore()
        ' The driver writes "750" into highscore.txt under a fresh config folder before Form1
        ' loads, so the expected text below can only come from what the form reads back at start.
        Using game As New GameDriver(savedHighScore:="750")
            Assert.Equal(New Size(900, 700), game.Form.Size)
            ' Either title is accepted, so the assertion holds whichever caption the form picks
            ' when it starts.
            Assert.True(game.Form.Text.StartsWith("Exploding Goat Rescue") OrElse game.Form.Text = "GOAT APOCALYPSE MODE ACTIVATED")
            Assert.Equal("High Score: 750 — respectable goat fighting.", game("highScoreText"))
            Dim screen = game.Paint()
            ' The helper asks whether any pixel in a full-width band of 30 rows, starting at top,
            ' passes the colour test; for a top of 100 it scans rows 100 to 129 across all 900
            ' columns.
            Dim row = Function(top As Integer, test As Func(Of Color, Boolean)) Enumerable.Range(0, 900).Any(Function(x) Enumerable.Range(top, 30).Any(Function(y) test(screen.GetPixel(x, y))))
            Dim black = Function(c As Color) c.R < 60 AndAlso c.G < 60 AndAlso c.B < 60
            Assert.True(row(100, black), "title")
            Assert.True(row(160, black), "subtitle")
            ' A red pixel (R above 200, G below 60) in rows 245 to 274 marks the highlighted menu
            ' entry, which the test expects there with nothing selected yet.
            Assert.True(row(245, Function(c) c.R > 200 AndAlso c.G < 60), "selected menu entry in red")
            Assert.True(row(450, black), "high-score line")
        End Using
    End Sub

    <Fact>
    Public Sub Job02_MenuSelectionWrapsAndEnterRunsTheSelectedItem()
        Using game As New GameDriver()
            ' The menu object is read once, and its selectedIndex and items fields are peeked
            ' through reflection after each key.
            Dim menu = game("mainMenu")
            Dim selected = Function() CInt(GameDriver.Peek(menu, "selectedIndex"))
            Dim count = CType(GameDriver.Peek(menu, "items"), IList).Count
            game.Key(Keys.Up)
            ' Up from the first entry wraps to the last; with four items the index goes from 0 to
            ' 3.
            Assert.Equal(count - 1, selected())
            game.Key(Keys.Down)
            ' Down from the last entry wraps back to 0.
            Assert.Equal(0, selected())
            game.Key(Keys.Down)
            Assert.Equal(1, selected())
            game.Key(Keys.Up)
            ' Up returns to index 0 before Enter, so Enter runs the first item and sets
            ' gameStarted.
            game.Key(Keys.Enter)
            Assert.True(CBool(game("gameStarted")))
        End Using
        ' A second form is used so the selection state from the first block cannot affect the
        ' dialog checks.
        Using game As New GameDriver()
            ' A single Down opens no dialog; Dialogs would have returned an entry for each one it
            ' closed.
            Assert.Empty(GameDriver.Dialogs(Sub() game.Key(Keys.Down)))
            Dim jokes = GameDriver.Dialogs(
                Sub()
                    ' Forty alternating Down/Up presses must bring up at least one dialog, and
                    ' each one must have the caption "Menu".
                    For i = 1 To 40
                        game.Key(If(i Mod 2 = 0, Keys.Up, Keys.Down))
                    Next
                End Sub)
            Assert.NotEmpty(jokes)
            Assert.All(jokes, Sub(d) Assert.StartsWith("Menu|", d))
        End Using
    End Sub

    <Fact>
    Public Sub Job03_OptionsShowsAJokeDialog()
        Using game As New GameDriver()
            ' One Down selects index 1, the Options entry.
            game.Key(Keys.Down)
            ' Dialogs answers No and returns "caption|text", so the caption and the start of the
            ' text are checked in one string.
            Assert.StartsWith("Options|Options ", Assert.Single(GameDriver.Dialogs(Sub() game.Key(Keys.Enter))))
            Assert.False(CBool(game("gameStarted")))
        End Using
    End Sub

    <Fact>
    Public Sub Job04_QuitAnsweredNoLeavesTheGameAsItWas()
        Using game As New GameDriver()
            ' Two Downs select index 2, the Quit entry.
            game.Key(Keys.Down)
            game.Key(Keys.Down)
            Assert.StartsWith("Quit Game|", Assert.Single(GameDriver.Dialogs(Sub() game.Key(Keys.Enter))))
            ' The Quit dialog is answered No, so the form stays visible and no game starts.
            Assert.True(game.Form.Visible)
            Assert.False(CBool(game("gameStarted")))
            ' Two Ups go back from index 2 to 0, showing that the menu still responds after the
            ' dialog.
            game.Key(Keys.Up)
            game.Key(Keys.Up)
            game.Key(Keys.Enter)
            Assert.True(CBool(game("gameStarted")))
        End Using
    End Sub

    <Fact>
    Public Sub Job05_ExtraMenuItemShowsItsOwnName()
        Using game As New GameDriver()
            Dim items As IList = Nothing
            ' Up to 200 attempts at 3 ms each; the loop stops as soon as SetupMenu yields a fourth
            ' item.
            For attempt = 1 To 200
                ' SetupMenu seeds its own Random from the clock, so each try waits for a new tick.
                Threading.Thread.Sleep(3)
                game.Call("SetupMenu")
                items = CType(GameDriver.Peek(game("mainMenu"), "items"), IList)
                If items.Count = 4 Then Exit For
            Next
            ' If no attempt produced four items the test fails here rather than at the index
            ' below.
            Assert.Equal(4, items.Count)
            ' Up from index 0 wraps to index 3, the extra item.
            game.Key(Keys.Up)
            ' The dialog's caption is empty, so the string starts with "|" followed by the item's
            ' own text and a space.
            Assert.StartsWith("|" & CStr(items(3).Text) & " ", Assert.Single(GameDriver.Dialogs(Sub() game.Key(Keys.Enter))))
        End Using
    End Sub

    <Fact>
    Public Sub Job06_StartGameSpawnsLevelOne()
        Using game As New GameDriver()
            ' Enter with index 0 selected starts level 1.
            game.Key(Keys.Enter)
            Assert.True(CBool(game("gameStarted")))
            Assert.Equal(1, game("level"))
            Assert.NotEmpty(game.Walls)
            ' FindPath must return a non-empty queue between grid cells (7, 7) and (12, 9), so the
            ' generated walls leave these two cells connected.
            Assert.NotEmpty(CType(game.Call("FindPath", New Point(7, 7), New Point(12, 9)), Queue(Of Point)))
            Assert.True(Enumerable.Count(game.Goats, Function(g) Not g.Infected) >= 6)
            Assert.True(Enumerable.Count(game.Goats, Function(g) g.Infected) >= 3)
            ' No goat's rectangle may overlap any wall's rectangle after spawning.
            Assert.DoesNotContain(game.Goats, Function(g) game.Walls.Any(Function(w) w.Rect.IntersectsWith(g.Rect())))
            Assert.Single(game.Portals)
            Assert.StartsWith("Mission: ", CStr(game("currentMissionText")))
        End Using
    End Sub

    <Fact>
    Public Sub Job07_ArrowKeysMoveWithMomentumAndSlideAlongWalls()
        Using game As New GameDriver()
            ' StartCalm leaves one healthy goat in the top-right corner and puts the player at
            ' (300, 300).
            game.StartCalm()
            game.Key(Keys.Right)
            game.Tick(5)
            ' After five frames with Right held, x must be past 300; the value is kept to compare
            ' against after release.
            Dim held = CInt(game("playerX"))
            Assert.True(held > 300)
            game.KeyUp(Keys.Right)
            game.Tick()
            ' One frame after Right is released, x must still grow, so velocity carries over from
            ' the held frames.
            Assert.True(CInt(game("playerX")) > held, "coasts on after release")

            game("playerX") = 300
            ' Velocity is zeroed along with the position, so the wall test starts from rest.
            game("playerVX") = 0.0
            ' The wall's left edge is at x 331; a player 30 px wide stopped at x 301 has its right
            ' edge exactly on it.
            Dim wall As New Form1.Wall With {.Rect = New Rectangle(331, 200, 20, 200)}
            game.Walls.Add(wall)
            game.Key(Keys.Right)
            game.Key(Keys.Down)
            game.Tick(5)
            ' Right and Down are both held: x stays at 301 against the wall while y keeps growing.
            Assert.Equal(301, game("playerX"))
            Assert.True(CInt(game("playerY")) > 300, "slides down the wall")
            ' The same wall object is changed in place; type 99 must let the player move on past x
            ' 340 within eight frames.
            wall.Type = 99
            game.Tick(8)
            Assert.True(CInt(game("playerX")) > 340, "a type 99 wall lets the player through")
        End Using
    End Sub

    <Fact>
    Public Sub Job08_EachWeaponFiresItsOwnShot()
        Using game As New GameDriver()
            game.StartCalm()
            ' The mouse is 200 px left of the player's centre; the player still faces right.
            game.Mouse(115, 315)
            ' Each tuple holds the weapon key, the bullet count one Space must produce and the
            ' cooldown it must set, for example D2 gives 7 bullets and a cooldown of 25.
            For Each shot In {(Keys.D1, 1, 10), (Keys.D2, 7, 25), (Keys.D3, 1, 3), (Keys.D4, 1, 40)}
                game.Bullets.Clear()
                ' Cooldown and velocity are reset before each weapon, so one shot's cooldown
                ' cannot block the next and the recoil check starts from 0.
                game("shootCooldown") = 0
                game("playerVX") = 0.0
                game.Key(shot.Item1)
                game.Key(Keys.Space)
                Assert.Equal(shot.Item2, game.Bullets.Count)
                Assert.Equal(shot.Item3, game("shootCooldown"))
                ' Every bullet must travel left, toward the mouse, even though the player faces
                ' right.
                Assert.All(game.Bullets, Sub(b) Assert.True(b.DX < 0))
                Assert.True(CDbl(game("playerVX")) > 0, "recoil pushes away from the aim")
            Next
            ' After the loop the list holds only the D4 shot, whose horizontal speed must lie
            ' between -2.5 and -1.5.
            Assert.InRange(game.Bullets(0).DX, -2.5, -1.5)
            game.Bullets.Clear()
            game("shootCooldown") = 0
            game.Key(Keys.D5)
            game.Key(Keys.Space)
            Dim banana = Assert.Single(game.Bullets)
            ' The D5 shot goes right at 3.0 even though the mouse is to the left, unlike the other
            ' weapons.
            Assert.Equal(3.0, banana.DX)
            Assert.Equal(40, game("shootCooldown"))
            ' A second Space during the 40-frame cooldown adds no bullet.
            game.Key(Keys.Space)
            Assert.Single(game.Bullets)
        End Using
    End Sub

    <Fact>
    Public Sub Job09_SpreadShotFiresThreeForTenScore()
        Using game As New GameDriver()
            game.StartCalm()
            game("score") = 100
            ' The mouse is 200 px right of the player's centre (315, 315).
            game.Mouse(515, 315)
            game.Key(Keys.Insert)
            Dim panic = game.DamageTexts.Any(Function(t) t.Text = "PANIC SHOT!")
            ' A "PANIC SHOT!" text means the spread fired 7 bullets instead of 3, so both outcomes
            ' are accepted.
            Assert.Equal(If(panic, 7, 3), game.Bullets.Count)
            ' The spread costs 10 score: 100 drops to 90, and the cooldown becomes 10.
            Assert.Equal(90, game("score"))
            Assert.Equal(10, game("shootCooldown"))
            ' Insert pressed again within the cooldown costs nothing, so the score stays at 90.
            game.Key(Keys.Insert)
            Assert.Equal(90, game("score"))
            game("shootCooldown") = 0
            ' With rapidFireTimer running, the next spread sets a cooldown of 3 instead of 10 and
            ' still costs 10, leaving 80.
            game("rapidFireTimer") = 100
            game.Key(Keys.Insert)
            Assert.Equal(3, game("shootCooldown"))
            Assert.Equal(80, game("score"))
        End Using
    End Sub

    <Fact>
    Public Sub Job10_GrenadeBouncesOffAWallAndExplodesAfterNinetyFrames()
        Using game As New GameDriver()
            game.StartCalm()
            game("score") = 250
            game.Mouse(515, 315)
            ' The wall spans x 330 to 350 and y 280 to 340, straight ahead of the grenade thrown
            ' to the right.
            game.Walls.Add(New Form1.Wall With {.Rect = New Rectangle(330, 280, 20, 60)})
            game.Key(Keys.G)
            Dim grenade = Assert.Single(game.Grenades)
            ' A grenade costs 100 score: 250 drops to 150.
            Assert.Equal(150, game("score"))
            ' A grenade thrown the wrong way shows "OOPS! Wrong way!", so the direction is checked
            ' only when that text is absent.
            Assert.True(grenade.DX > 0 OrElse game.DamageTexts.Any(Function(t) t.Text = "OOPS! Wrong way!"))
            game.Tick(10)
            Assert.True(grenade.DX < 0, "back off the wall")
            ' After 10 + 79 = 89 frames the grenade still exists; frame 90 removes it and adds an
            ' explosion of size 40 and life 40.
            game.Tick(79)
            Assert.Single(game.Grenades)
            game.Tick()
            Assert.Empty(game.Grenades)
            Assert.Contains(game.Explosions, Function(e) e.Size = 40 AndAlso e.Life = 40)
        End Using
    End Sub

    <Fact>
    Public Sub Job11_DashJumpsTheWayThePlayerLastMoved()
        Using game As New GameDriver()
            game.StartCalm()
            game.Key(Keys.Up)
            ' Three frames moving up give the last direction of travel; releasing Up before the
            ' dash leaves that direction as the only one stored.
            game.Tick(3)
            game.KeyUp(Keys.Up)
            Dim x0 = CInt(game("playerX"))
            Dim y0 = CInt(game("playerY"))
            game.Key(Keys.ShiftKey)
            ' A "GOAT DASH!" text means a 300 px dash instead of 120, so the expected distance
            ' follows whichever happened.
            Dim jump = If(game.DamageTexts.Any(Function(t) t.Text = "GOAT DASH!"), 300, 120)
            Assert.Equal(y0 - jump, game("playerY"))
            ' The dash is straight up: y drops by the dash length and x is unchanged.
            Assert.Equal(x0, game("playerX"))
            Assert.Equal(120, game("dashCooldown"))
            Assert.Equal(20, game("dashInvuln"))
            ' A second Shift during the 120-frame dash cooldown moves the player no further.
            game.Key(Keys.ShiftKey)
            Assert.Equal(y0 - jump, game("playerY"))
        End Using
    End Sub

    <Fact>
    Public Sub Job12_ShotgunBlastFollowsTheFacingDirection()
        Using game As New GameDriver()
            game.StartCalm()
            game("score") = 1000
            game.Key(Keys.Up)
            ' One frame moving up sets the facing direction to up before Q and W are pressed.
            game.Tick()
            game.KeyUp(Keys.Up)
            game.Key(Keys.Q)
            ' Q fires 11 pellets for 100 score, taking 1000 down to 900.
            Assert.Equal(11, game.Bullets.Count)
            ' The summed vertical speed must be more negative than the summed horizontal speed is
            ' large, so the blast as a whole goes mainly up.
            Assert.True(game.Bullets.Sum(Function(b) b.DY) < -Math.Abs(game.Bullets.Sum(Function(b) b.DX)), "forward is up")
            Assert.Equal(900, game("score"))
            game.Bullets.Clear()
            ' W fires the same 11 pellets the other way, mainly down, for another 100, leaving
            ' 800.
            game.Key(Keys.W)
            Assert.Equal(11, game.Bullets.Count)
            Assert.True(game.Bullets.Sum(Function(b) b.DY) > Math.Abs(game.Bullets.Sum(Function(b) b.DX)), "back is down")
            Assert.Equal(800, game("score"))
        End Using
    End Sub

    <Fact>
    Public Sub Job13_PauseStopsTheGameUntilPressedAgain()
        Using game As New GameDriver()
            game.StartCalm()
            game.Tick()
            game.Key(Keys.P)
            game.Tick(5)
            ' One frame before pausing makes worldTime 1; five paused frames leave it at 1.
            Assert.Equal(1, game("worldTime"))
            game.Key(Keys.P)
            game.Tick()
            ' After P again, one frame makes it 2.
            Assert.Equal(2, game("worldTime"))
        End Using
    End Sub

    <Fact>
    Public Sub Job14_SkipLevelSpawnsTheNextOne()
        Using game As New GameDriver()
            game.StartCalm()
            ' L skips from level 1 to 2, which must spawn at least 7 healthy and 4 infected goats,
            ' more than level 1's 6 and 3.
            game.Key(Keys.L)
            Assert.Equal(2, game("level"))
            Assert.NotEmpty(game.Walls)
            Assert.True(Enumerable.Count(game.Goats, Function(g) Not g.Infected) >= 7)
            Assert.True(Enumerable.Count(game.Goats, Function(g) g.Infected) >= 4)
        End Using
    End Sub

    <Fact>
    Public Sub Job15_AutopilotSeeksHealthyGoatsAndBacksOffAndShootsInfectedOnes()
        Using game As New GameDriver()
            ' The only goat is a healthy one 300 px to the player's right.
            game.StartCalm(New Form1.Goat With {.X = 600, .Y = 300})
            game("freezeTimer") = 1000
            ' F1 turns on the autopilot, which then moves the player with no arrow keys pressed.
            game.Key(Keys.F1)
            game.Tick(10)
            Assert.True(CInt(game("playerX")) > 300, "toward the healthy goat")
            game.Goats.Clear()
            ' The healthy goat is replaced by an infected one 100 px to the right of wherever the
            ' player has reached.
            game.Goats.Add(New Form1.Goat With {.X = CInt(game("playerX")) + 100, .Y = 300, .Infected = True})
            game("playerVX") = 0.0
            game.Tick()
            Assert.True(CDbl(game("playerVX")) < 0, "away from the infected goat")
            ' The autopilot must fire exactly one bullet, aimed almost straight right, with
            ' horizontal speed above 0.9.
            Assert.True(Assert.Single(game.Bullets).DX > 0.9, "shot at it")
        End Using
    End Sub

    <Fact>
    Public Sub Job16_HonkShowsAGoatDialog()
        Using game As New GameDriver()
            game.StartCalm()
            Assert.StartsWith("Goat Communication|", Assert.Single(GameDriver.Dialogs(Sub() game.Key(Keys.H))))
        End Using
    End Sub

    <Fact>
    Public Sub Job18_TouchingAndZoneRescueGoats()
        Dim touched As New Form1.Goat With {.X = 305, .Y = 305}
        Dim inZone As New Form1.Goat With {.X = 60, .Y = 600}
        Using game As New GameDriver()
            ' The infected goat in the corner is still alive after the two rescues, so the level
            ' is not cleared on this frame.
            game.StartCalm(touched, inZone, New Form1.Goat With {.X = 840, .Y = 20, .Infected = True})
            game.Tick()
            ' One frame rescues the goat overlapping the player and the goat inside the zone near
            ' (60, 600).
            Assert.False(touched.Alive)
            Assert.False(inZone.Alive)
            ' The two rescues together give 250 score and a rescued count of 2.
            Assert.Equal(250, game("score"))
            Assert.Equal(2, game("rescued"))
        End Using
    End Sub

    <Fact>
    Public Sub Job19_ShootingGoats()
        Dim target As New Form1.Goat With {.X = 500, .Y = 300, .Infected = True, .Health = 2}
        Dim bystander As New Form1.Goat With {.X = 500, .Y = 500}
        Dim far As New Form1.Goat With {.X = 700, .Y = 449, .Infected = True, .Health = 5}
        Using game As New GameDriver()
            game.StartCalm(target, bystander, far)
            game("freezeTimer") = 1000
            game("score") = 1000
            Dim shoot = Sub(g As Form1.Goat)
                            ' The bullet is placed 10 px into the goat with no speed, so it hits
                            ' on the next frame without travelling.
                            game.Bullets.Add(New Form1.Bullet With {.X = g.X + 10, .Y = g.Y + 10})
                            game.Tick()
                        End Sub
            shoot(target)
            ' The first hit takes health from 2 to 1, adds 15 score and removes the bullet.
            Assert.Equal(1, target.Health)
            Assert.Equal(1015, game("score"))
            Assert.Empty(game.Bullets)
            shoot(target)
            Assert.False(target.Alive)
            ' The killing hit adds 55, taking 1015 to 1070.
            Assert.Equal(1070, game("score"))
            shoot(bystander)
            Assert.False(bystander.Alive)
            ' Shooting a healthy goat kills it and costs 50, taking 1070 to 1020.
            Assert.Equal(1020, game("score"))
            ' A unit-length aim 20 degrees below the x axis reaches a goat 400 px away on that line
            ' (this seed gives no wobble on the way).
            game("rnd") = New Random(1)
            ' From (312, 316), 400 px along this line reaches about (688, 453), close to the goat
            ' placed at (700, 449).
            game.Bullets.Add(New Form1.Bullet With {.X = 312, .Y = 316, .DX = Math.Cos(Math.PI / 9), .DY = Math.Sin(Math.PI / 9)})
            game.Tick(40)
            ' Forty frames give the bullet time to reach that goat, and the single hit takes its
            ' health from 5 to 4.
            Assert.Equal(4, far.Health)
        End Using
    End Sub

    <Fact>
    Public Sub Job20_InfectedContactKnocksBackAndHurtsOncePerCooldown()
        Dim biter As New Form1.Goat With {.X = 310, .Y = 300, .Infected = True}
        Using game As New GameDriver(seed:=2)
            ' A healthy goat in the corner keeps the level from being cleared.
            game.StartCalm(biter, New Form1.Goat With {.X = 840, .Y = 20})
            game("freezeTimer") = 1000
            game("score") = 1000
            game.Tick()
            Assert.Empty(game.Explosions)
            ' The biter is 10 px to the right, so the contact pushes the player 10 px left, from
            ' 300 to 290.
            Assert.Equal(290, game("playerX"))
            Assert.Equal(900, game("score"))
            ' One bite costs 100 score and 10 health and starts a 60-frame cooldown on that goat.
            Assert.Equal(90, game("playerHealth"))
            Assert.Equal(60, biter.DamageCooldown)
            ' The player is moved back into contact, but the next frame does no harm because the
            ' cooldown is still running.
            game("playerX") = 300
            game.Tick()
            Assert.Equal(900, game("score"))
            Assert.Equal(90, game("playerHealth"))
        End Using
    End Sub

    <Fact>
    Public Sub Job21_InfectedGoatsChaseAndHealthyGoatsFlee()
        Dim chaser As New Form1.Goat With {.X = 600, .Y = 300, .Infected = True, .Speed = 2}
        Dim fleeing As New Form1.Goat With {.X = 600, .Y = 380}
        Using game As New GameDriver()
            ' The two healthy goats at x 150 are left of the player, away from the goats under
            ' test.
            game.StartCalm(chaser, fleeing, New Form1.Goat With {.X = 150, .Y = 300}, New Form1.Goat With {.X = 150, .Y = 340})
            game.Tick(20)
            ' Over 20 frames at speed 2 the infected goat must move more than 20 px left, toward
            ' the player at x 300.
            Assert.True(chaser.X < 580, "closes in on the player")
            ' The healthy goat starts 80 px below the infected one and must move further down,
            ' away from it.
            Assert.True(fleeing.Y > 380, "moves away from the infected goat")
        End Using
    End Sub

    <Fact>
    Public Sub Job22_PowerUpsArePickedUpByTouch()
        Using game As New GameDriver()
            game.StartCalm()
            ' Each power-up is placed at (305, 305), overlapping the player, and one frame is run
            ' to pick it up.
            Dim pick = Function(type As Integer) As Form1.PowerUp
                           Dim p As New Form1.PowerUp With {.X = 305, .Y = 305, .Type = type}
                           game.PowerUps.Add(p)
                           game.Tick()
                           Return p
                       End Function
            pick(0)
            Assert.Equal(300, game("playerHealth"))
            ' Each tuple is a power-up type, the timer it sets and that timer's value, for example
            ' type 5 sets freezeTimer to 300.
            For Each timed In {(1, "rapidFireTimer", 600), (2, "shieldTimer", 600), (3, "slowMoTimer", 600), (5, "freezeTimer", 300), (7, "slipperyTimer", 300)}
                pick(timed.Item1)
                Assert.Equal(timed.Item3, game(timed.Item2))
            Next
            pick(4)
            Assert.NotEmpty(game.Explosions)
            Dim shy = pick(6)
            ' Type 6 is still in the list after a frame in contact, so it is removed by hand
            ' before the next pick.
            Assert.Contains(shy, game.PowerUps)
            game.PowerUps.Remove(shy)
            pick(8)
            Assert.Contains(game.DamageTexts, Function(t) t.Text.Contains("rubber chicken"))
            pick(9)
            ' Apart from type 6, no power-up may remain at (305, 305), so the type 9 one was
            ' picked up.
            Assert.Empty(game.PowerUps.Where(Function(p) p.Type <> 6 AndAlso p.X = 305 AndAlso p.Y = 305))
        End Using
    End Sub

    <Fact>
    Public Sub Job23_ExplosionsKillInfectedGoatsAndChain()
        Dim goat As New Form1.Goat With {.X = 500, .Y = 300, .Infected = True}
        Using game As New GameDriver()
            game.StartCalm(goat, New Form1.Goat With {.X = 840, .Y = 20})
            game("freezeTimer") = 1000
            ' The explosion is centred on the infected goat's position.
            game.Call("TriggerExplosion", 500, 300)
            Dim blast = Assert.Single(game.Explosions)
            Dim confetti = CType(game("confetti"), List(Of Point)).Count
            If blast.IsPartyExplosion Then
                ' A party explosion fills the confetti list, whose count must be 75 or 201; a
                ' normal one gives 20 particles and a shake of 10 frames.
                Assert.Contains(confetti, {75, 201})
            Else
                Assert.Equal(20, CType(game("particles"), IList).Count)
                Assert.Equal(10, game("shakeTimer"))
            End If
            ' The goat may take up to 25 frames to die; the loop stops at the first frame it is
            ' found dead.
            For frame = 1 To 25
                If Not goat.Alive Then Exit For
                game.Tick()
            Next
            Assert.False(goat.Alive)
            ' The kill gives 50 score, and the player, 200 px from the blast, ends with 95 health.
            Assert.Equal(50, game("score"))
            Assert.Equal(95, game("playerHealth"))
            ' An explosion other than the first one must appear, which shows the blast set off
            ' another.
            Assert.Contains(game.Explosions, Function(e) e IsNot blast)
        End Using
    End Sub

    <Fact>
    Public Sub Job24_ShopOpensWhenNoGoatIsLeftAndEnterGoesOn()
        Using game As New GameDriver()
            game.StartCalm(New Form1.Goat With {.X = 305, .Y = 305})
            ' The only goat overlaps the player and is rescued on the first frame, leaving no goat
            ' and opening the shop.
            game.Tick()
            Assert.True(CBool(game("shopOpen")))
            game.Key(Keys.Right)
            ' While the shop is open, Right does not set moveRight.
            Assert.False(CBool(game("moveRight")))
            game.Key(Keys.Enter)
            Assert.False(CBool(game("shopOpen")))
            ' Enter closes the shop and spawns level 2 with new goats.
            Assert.Equal(2, game("level"))
            Assert.NotEmpty(game.Goats)
        End Using
    End Sub

    <Fact>
    Public Sub Job25_GameOverStopsTheTimerSavesTheScoreAndNoEnds()
        ' Application.Run and the No answer that ends the program run on a separate thread, so the
        ' test thread's message loop is left untouched.
        GameDriver.OnOwnThread(
            Sub()
                Using game As New GameDriver()
                    game.StartCalm()
                    game("score") = 1234
                    game("playerHealth") = 1
                    game("worldTime") = 58
                    ' The program's own loop and timer: its next frame drains the last health point.
                    game.GameTimer.Enabled = True
                    ' timerRan starts True, so if no dialog opens the whileOpen check never runs
                    ' and the assertion below fails.
                    Dim timerRan As Boolean = True
                    ' Dialogs' timer is created on this thread and fires within Application.Run's
                    ' loop; while the Game Over dialog is open it records whether the game timer
                    ' is still enabled.
                    Dim dialog = Assert.Single(GameDriver.Dialogs(Sub() Application.Run(game.Form), Sub() timerRan = game.GameTimer.Enabled))
                    Assert.False(timerRan)
                    Assert.StartsWith("Game Over|", dialog)
                    Assert.Contains("Score: 1234", dialog)
                    ' The save directory must hold 1234 as the high score once the program ends.
                    Assert.Equal("1234", File.ReadAllText(Path.Combine(game.SaveDir, "highscore.txt")))
                    ' Answering No must end the program, leaving the form disposed.
                    Assert.True(game.Form.IsDisposed, "No ends the program")
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub Job26_ABeatenHighScoreIsShownAtTheNextStart()
        Dim saveDir As String
        Using game As New GameDriver(savedHighScore:="100")
            game("score") = 2500
            ' SaveHighScore writes 2500 into this driver's save directory, replacing the 100
            ' written before the form loaded.
            game.Call("SaveHighScore")
            saveDir = game.SaveDir
        End Using
        ' The parent of SaveDir is the earlier configHome, so the second form reads the same
        ' highscore.txt.
        Using nextStart As New GameDriver(configHome:=Path.GetDirectoryName(saveDir))
            Assert.Equal(2500, nextStart("highScore"))
            ' A score of 2500 gets a different label from the 750 in the menu test.
            Assert.Equal("High Score: 2500 — goats fear you now.", nextStart("highScoreText"))
        End Using
    End Sub

    <Fact>
    Public Sub Job27_LevelRules()
        Using game As New GameDriver()
            game.StartCalm()
            ' Setting level 2 before L makes the skip spawn level 3, which must start with 5
            ' explosions.
            game("level") = 2
            game.Key(Keys.L)
            Assert.Equal(5, game.Explosions.Count)
            game("level") = 4
            game.Key(Keys.L)
            ' Skipping from 4 to 5 must spawn exactly one boss with 20 health, two goats with 2
            ' health and a text 15 px above the boss.
            Dim boss = Assert.Single(game.Goats, Function(g) g.IsBoss)
            Assert.Equal(20, boss.Health)
            Assert.Equal(2, Enumerable.Count(game.Goats, Function(g) g.Health = 2))
            Assert.Contains(game.DamageTexts, Function(t) t.X = boss.X AndAlso t.Y = boss.Y - 15)
            game("level") = 6
            game.Key(Keys.L)
            ' Skipping from 6 to 7 must spawn an infected goat with 10 health and speed 3.
            Assert.Contains(game.Goats, Function(g) g.Infected AndAlso g.Health = 10 AndAlso g.Speed = 3)
        End Using
    End Sub

    <Fact>
    Public Sub Job28_WorldEvents()
        Using game As New GameDriver()
            game.StartCalm()
            game("freezeTimer") = 1000
            game("reverseControls") = True
            game("reverseTimer") = 50
            game.Key(Keys.Right)
            game.Tick(5)
            ' With reversed controls, five frames of Right move the player left of 300.
            Assert.True(CInt(game("playerX")) < 300, "reversed controls send Right to the left")
            game.KeyUp(Keys.Right)
            ' The frame after worldTime 58 must take exactly one health point, leaving 99.
            game("worldTime") = 58
            game.Tick()
            Assert.Equal(99, game("playerHealth"))

            ' A portal timer of 1 runs out on the next frame.
            Dim portal As New Form1.Portal With {.X = 600, .Y = 400, .Timer = 1}
            game.Portals.Add(portal)
            game.Tick()
            ' After firing, the portal's timer is reset to 600.
            Assert.Equal(600, portal.Timer)
            ' The portal either spawns an infected goat at (600, 400) or shows a text at that
            ' spot, and either outcome is accepted.
            Assert.True(game.Goats.Any(Function(g) g.X = 600 AndAlso g.Y = 400 AndAlso g.Infected) OrElse game.DamageTexts.Any(Function(t) t.X = 600 AndAlso t.Y = 400))

            Dim infected = Enumerable.Count(game.Goats, Function(g) g.Infected)
            game("goatRainActive") = True
            ' A goat rain with one frame left ends on the next frame and must add at least 3
            ' infected goats.
            game("goatRainTimer") = 1
            game.Tick()
            Assert.False(CBool(game("goatRainActive")))
            Assert.True(Enumerable.Count(game.Goats, Function(g) g.Infected) >= infected + 3, "a wave of infected goats")
            Assert.Contains(game.DamageTexts, Function(t) t.Text = "GOAT RAIN!")
        End Using
    End Sub

    <Fact>
    Public Sub Job29_ScreenDrawsTheWorldAndTheShop()
        Using game As New GameDriver()
            game.StartCalm()
            game.Walls.Add(New Form1.Wall With {.Rect = New Rectangle(500, 100, 100, 20)})
            Dim frame = game.Paint()
            ' The pixel (80, 610) must be exactly gold, the colour drawn at the rescue zone near
            ' (60, 600).
            Assert.Equal(Color.Gold.ToArgb(), frame.GetPixel(80, 610).ToArgb())
            ' The player at (300, 300) covers (315, 325); Near allows each channel to differ by
            ' less than 24.
            Assert.True(GameDriver.Near(frame.GetPixel(315, 325), Color.DodgerBlue), "player")
            ' (595, 110) lies inside the wall added above, which spans x 500 to 600 and y 100 to
            ' 120.
            Assert.True(GameDriver.Near(frame.GetPixel(595, 110), Color.Firebrick), "brick wall")
            Assert.True(frame.GetPixel(15, 130).R < 110, "HUD panel")
            game("shopOpen") = True
            ' This reads the bitmap painted before shopOpen was set, so the spot is still light.
            Assert.True(frame.GetPixel(210, 530).R > 200)
            ' A fresh paint with the shop open must draw a dark panel over that same spot.
            Assert.True(game.Paint().GetPixel(210, 530).R < 60, "shop panel")
        End Using
    End Sub

End Class
