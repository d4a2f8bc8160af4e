' The rules the jobs rest on, grouped by the part of Form1 that holds them.
Public Class RuleTests

    ''' <summary>
    ''' Casts the result of FindPath to Queue(Of Point) and copies it to a list, so the tests can
    ''' take Count and Last. A result of any other type makes CType throw.
    ''' </summary>
    Private Shared Function Route(game As GameDriver, start As Point, goal As Point) As List(Of Point)
        Return CType(game.Call("FindPath", start, goal), Queue(Of Point)).ToList()
    End Function

    <Fact>
    Public Sub FindPathGoesRoundWallsAndGivesNothingForAnUnreachableGoal()
        Using game As New GameDriver()
            game.StartCalm()
            ' A wall blocks the cell of its top-left corner: column 5 is shut but for row 10.
            For row = 0 To 17
                ' Walls sit 40 px apart down x = 200. Each one is listed under the cell of its
                ' top-left corner, so rows 0 to 17 of column 5 are closed and row 10 is the only
                ' gap.
                If row <> 10 Then game.Walls.Add(New Form1.Wall With {.Rect = New Rectangle(200, row * 40, 20, 20)})
            Next
            game.Call("BuildGrid")
            ' The straight way along row 5 is shut, so the route has to pass through the gap at
            ' (5, 10).
            Dim detour = Route(game, New Point(2, 5), New Point(8, 5))
            Assert.Equal(New Point(8, 5), detour.Last())
            Assert.Contains(New Point(5, 10), detour)
            ' The 16 points are 5 moves down to row 10, 6 across to column 8 and 5 back up to row
            ' 5. The goal is counted and the start is not, and every step changes only one axis.
            Assert.Equal(16, detour.Count)
            ' This wall at y = 400 lands on row 10 and closes the only gap.
            game.Walls.Add(New Form1.Wall With {.Rect = New Rectangle(200, 400, 20, 20)})
            game.Call("BuildGrid")
            ' An unreachable goal gives an empty queue, not Nothing.
            Assert.Empty(Route(game, New Point(2, 5), New Point(8, 5)))
        End Using
    End Sub

    <Fact>
    Public Sub GeneratedWallsNeverOverlapOrCutTheRouteToTheCentre()
        Using game As New GameDriver()
            game.StartCalm()
            For level = 1 To 8
                game("level") = level
                ' Walls left from the previous level are cleared, so each count and overlap check
                ' sees only this level's walls.
                game.Walls.Clear()
                game.Call("GenerateWalls")
                game.Call("BuildGrid")
                Dim walls = game.Walls
                ' The upper bound grows with the level, from 8 at level 1 to 15 at level 8.
                Assert.InRange(walls.Count, 1, 7 + level)
                Assert.NotEmpty(Route(game, New Point(7, 7), New Point(12, 9)))
                ' Each unordered pair of walls is checked once.
                For i = 0 To walls.Count - 1
                    For j = i + 1 To walls.Count - 1
                        Assert.False(walls(i).Rect.IntersectsWith(walls(j).Rect))
                    Next
                Next
            Next
        End Using
    End Sub

    <Fact>
    Public Sub WallsPushOutAlongTheSmallerOverlapButType99LetsThrough()
        Using game As New GameDriver()
            game.StartCalm()
            Dim wall As New Form1.Wall With {.Rect = New Rectangle(120, 100, 40, 40)}
            game.Walls.Add(wall)
            ' The box spans x 100 to 130 and the wall starts at x = 120, so the overlap is 10 px
            ' across and 30 px down. The smaller overlap pushes the box 10 px left, to x = 90.
            Assert.Equal(New Point(90, 100), game.Call("ResolveWallCollision", New Rectangle(100, 100, 30, 30)))
            ' Here the overlap is 30 px across (125 to 155) but only 15 px down (100 to 115). The
            ' box is pushed 15 px up, to y = 70.
            Assert.Equal(New Point(125, 70), game.Call("ResolveWallCollision", New Rectangle(125, 85, 30, 30)))
            wall.Type = 99
            ' After the wall's Type is set to 99, the box keeps its position.
            Assert.Equal(New Point(100, 100), game.Call("ResolveWallCollision", New Rectangle(100, 100, 30, 30)))
        End Using
    End Sub

    <Fact>
    Public Sub ABulletBouncesOffItsFirstWallAndGoesAtTheSecond()
        Using game As New GameDriver()
            game.StartCalm()
            Dim bullet As New Form1.Bullet With {.X = 95, .Y = 300, .DX = 1}
            game.Bullets.Add(bullet)
            game.Walls.Add(New Form1.Wall With {.Rect = New Rectangle(110, 290, 20, 40)})
            ' The bullet starts 15 px short of the first wall, heading right, and one MoveBullets
            ' call is enough to bounce it.
            game.Call("MoveBullets")
            Assert.True(bullet.Bounced)
            Assert.Equal(-1.0, bullet.DX)
            Assert.Contains(bullet, game.Bullets)
            ' This second wall lies on the way back (x 80 to 100). A bullet that has already
            ' bounced is removed when it hits it.
            game.Walls.Add(New Form1.Wall With {.Rect = New Rectangle(80, 290, 20, 40)})
            game.Call("MoveBullets")
            Assert.DoesNotContain(bullet, game.Bullets)
        End Using
    End Sub

    <Fact>
    Public Sub KillsPayFortyTimesTheComboUntilItLapsesAndABossPaysFiveHundred()
        ' Four infected goats stand 100 px apart, so a bullet aimed at one touches no other.
        Dim goats = Enumerable.Range(0, 4).Select(Function(i) New Form1.Goat With {.X = 400 + i * 100, .Y = 500, .Infected = True}).ToList()
        Dim boss As New Form1.Goat With {.X = 100, .Y = 500, .Infected = True, .IsBoss = True}
        Dim fragile As New Form1.Goat With {.X = 100, .Y = 600, .Infected = True, .MutationType = 3}
        Using game As New GameDriver()
            game.StartCalm(goats.Concat({boss, fragile}).ToArray())
            Dim kill = Function(g As Form1.Goat) As Integer
                           Dim before = CInt(game("score"))
                           ' The bullet is placed 10 px inside the goat's corner so that
                           ' CheckCollisions finds the overlap.
                           game.Bullets.Add(New Form1.Bullet With {.X = g.X + 10, .Y = g.Y + 10})
                           game.Call("CheckCollisions")
                           Assert.False(g.Alive)
                           Return CInt(game("score")) - before
                       End Function
            ' Each ordinary kill pays 40 more than the one before (55, 95, 135) while the combo
            ' builds.
            Assert.Equal(55, kill(goats(0)))
            Assert.Equal(95, kill(goats(1)))
            Assert.Equal(135, kill(goats(2)))
            Assert.Equal(515, kill(boss))
            Assert.Equal(3, game("combo"))
            ' After 121 UpdateCombo calls the combo has lapsed to 0, so the next kill pays the
            ' first-kill 55 again.
            For frame = 1 To 121
                game.Call("UpdateCombo")
            Next
            Assert.Equal(0, game("combo"))
            Assert.Equal(55, kill(goats(3)))
            ' Ordinary kills leave no explosion. Only the goat with MutationType 3 leaves one.
            Assert.Empty(game.Explosions)
            kill(fragile)
            Assert.Single(game.Explosions)
        End Using
    End Sub

    <Fact>
    Public Sub ShieldSparesHealthDashSparesScoreAndTheCooldownSparesBoth()
        Dim biter As New Form1.Goat With {.X = 310, .Y = 300, .Infected = True}
        Using game As New GameDriver()
            game.StartCalm(biter)
            game("score") = 1000
            Dim touch = Sub()
                            ' playerX is set to 300 before each touch, which puts the player next
                            ' to the goat at x = 310.
                            game("playerX") = 300
                            game.Call("CheckCollisions")
                        End Sub
            game("shieldTimer") = 100
            ' With the shield up, the touch costs 100 score (1000 to 900) and no health.
            touch()
            Assert.Equal(900, game("score"))
            Assert.Equal(100, game("playerHealth"))
            ' An immediate second touch costs nothing. DamageCooldown is reset to 0 before each
            ' later touch so that it can bite again.
            touch()
            Assert.Equal(900, game("score"))
            biter.DamageCooldown = 0
            game("shieldTimer") = 0
            game("dashInvuln") = 20
            ' While dashInvuln is active, the touch costs 10 health (100 to 90) and no score.
            touch()
            Assert.Equal(900, game("score"))
            Assert.Equal(90, game("playerHealth"))
            biter.DamageCooldown = 0
            game("dashInvuln") = 0
            game("score") = 50
            ' With neither protection, health drops another 10. The score of 50 ends at 0.
            touch()
            Assert.Equal(0, game("score"))
            Assert.Equal(80, game("playerHealth"))
        End Using
    End Sub

    <Fact>
    Public Sub InfectionSpreadsByContactAndAnInfectedMajorityPanicsTheHerd()
        Dim carrier As New Form1.Goat With {.X = 500, .Y = 500, .Infected = True}
        Dim touched As New Form1.Goat With {.X = 510, .Y = 505}
        Dim distant As New Form1.Goat With {.X = 840, .Y = 20}
        Using game As New GameDriver()
            game.StartCalm(carrier, touched, distant)
            ' After the first tick, the goat 10 px away is infected, and the far goat is not yet
            ' panicking.
            game.Tick()
            Assert.True(touched.Infected)
            Assert.Equal(0, distant.PanicTimer)
            game.Tick()
            ' By the second tick, 2 of the 3 goats are infected. The far goat shows a PanicTimer
            ' of 299 and a Speed of at least 4.
            Assert.Equal(299, distant.PanicTimer)
            Assert.True(distant.Speed >= 4)
        End Using
    End Sub

    <Fact>
    Public Sub OnlyGoatsInsideTheBlastRadiusDieButEveryHitScoresAndChains()
        Dim edge As New Form1.Goat With {.X = 465, .Y = 300, .Infected = True}
        Using game As New GameDriver()
            game.StartCalm(edge)
            game.Explosions.Add(New Form1.Explosion With {.X = 500, .Y = 300, .Size = 20, .Life = 25})
            ' The goat's box overlaps the blast's box, but its corner lies 35 px out, past the radius.
            For frame = 1 To 10
                ' The loop stops at the first frame that scores, so exactly one hit is measured.
                If CInt(game("score")) > 0 Then Exit For
                game.Call("UpdateExplosions")
            Next
            Assert.True(edge.Alive)
            ' The goat outside the radius lives, but the hit still pays 50 and costs the player 5
            ' health. It also adds a second explosion.
            Assert.Equal(50, game("score"))
            Assert.Equal(95, game("playerHealth"))
            Assert.Equal(2, game.Explosions.Count)
        End Using
    End Sub

    <Fact>
    Public Sub HealthPowerUpCapsAtAThousandButTheShopsHealthDoesNot()
        Using game As New GameDriver()
            game.StartCalm()
            game("playerHealth") = 900
            ' The power-up sits 5 px from the player's x = 300, so the next Tick picks it up.
            game.PowerUps.Add(New Form1.PowerUp With {.X = 305, .Y = 305, .Type = 0})
            game.Tick()
            ' 900 plus the power-up is held at 1000.
            Assert.Equal(1000, game("playerHealth"))
            game("playerHealth") = 900
            game("score") = 500
            game("shopOpen") = True
            ' Shop item 1 costs 500 and lifts health from 900 to 1100, past the power-up's cap.
            game.Key(Keys.D1)
            Assert.Equal(1100, game("playerHealth"))
            Assert.Equal(0, game("score"))
        End Using
    End Sub

    <Fact>
    Public Sub ShopRefusesBelowItsPricesAndSellsRapidFireForSixHundred()
        Using game As New GameDriver()
            game.StartCalm()
            game("shopOpen") = True
            game("score") = 499
            ' At 499, below the 500 price, key 1 shows exactly one dialog starting "Shop|" and
            ' leaves health at 100.
            Assert.StartsWith("Shop|", Assert.Single(GameDriver.Dialogs(Sub() game.Key(Keys.D1))))
            Assert.Equal(100, game("playerHealth"))
            game("score") = 599
            ' At 599, below the 600 price, key 2 shows the dialog and leaves both the timer and
            ' the score unchanged.
            Assert.StartsWith("Shop|", Assert.Single(GameDriver.Dialogs(Sub() game.Key(Keys.D2))))
            Assert.Equal(0, game("rapidFireTimer"))
            Assert.Equal(599, game("score"))
            game("score") = 600
            game.Key(Keys.D2)
            Assert.Equal(9999, game("rapidFireTimer"))
            Assert.Equal(0, game("score"))
            ' Buying rapid fire sets its timer to 9999 but keeps the weapon on Pistol.
            Assert.Equal(Form1.WeaponType.Pistol, game("currentWeapon"))
        End Using
    End Sub

    <Theory>
    <InlineData("0", "High Score: 0 — even the goats are disappointed. 🐐")>
    <InlineData("not a number", "High Score: 0 — even the goats are disappointed. 🐐")>
    <InlineData("499", "High Score: 499 — rookie numbers!")>
    <InlineData("500", "High Score: 500 — respectable goat fighting.")>
    <InlineData("2000", "High Score: 2000 — goats fear you now.")>
    <InlineData("10000", "High Score: 10000 — are you secretly a goat terminator?!")>
    Public Sub HighScoreTiersOnLoad(saved As String, shown As String)
        ' A saved value that is not a number shows as 0. The tier boundaries tested are 500, 2000
        ' and 10000.
        Using game As New GameDriver(savedHighScore:=saved)
            Assert.Equal(shown, game("highScoreText"))
        End Using
    End Sub

    <Fact>
    Public Sub OnlyABeatenHighScoreIsSaved()
        Using game As New GameDriver(savedHighScore:="100")
            Dim saved = Path.Combine(game.SaveDir, "highscore.txt")
            game("score") = 100
            game.Call("SaveHighScore")
            ' A score equal to the saved 100 leaves the file at "100" and leaves newHighScoreText
            ' as Nothing.
            Assert.Equal("100", File.ReadAllText(saved))
            Assert.Null(game("newHighScoreText"))
            game("score") = 101
            game.Call("SaveHighScore")
            ' A score of 101 beats the saved one, so it replaces the file's text and sets
            ' newHighScoreText.
            Assert.Equal("101", File.ReadAllText(saved))
            Assert.NotNull(game("newHighScoreText"))
        End Using
    End Sub

    <Fact>
    Public Sub BossTitlesComeFromTheFixedListAndFromGenerateGoatTitle()
        Using game As New GameDriver()
            game.StartCalm()
            Dim titles As New List(Of String)
            For spawn = 1 To 12
                game("level") = 4
                ' Single on the next line requires exactly one boss after each press of L.
                game.Key(Keys.L)
                Dim boss = game.Goats.Single(Function(g) g.IsBoss)
                ' The title is the latest damage text placed at the boss's X and 15 px above its
                ' Y.
                titles.Add(game.DamageTexts.Last(Function(t) t.X = boss.X AndAlso t.Y = boss.Y - 15).Text)
            Next
            ' The fixed titles end in "!"; GenerateGoatTitle gives "PREFIX TYPE OF ...".
            Assert.Contains(titles, Function(t) t.EndsWith("!"))
            ' Both kinds of title are expected to turn up somewhere in the 12 spawns.
            Assert.Contains(titles, Function(t) Not t.EndsWith("!") AndAlso t.Contains(" OF "))
        End Using
    End Sub

End Class
