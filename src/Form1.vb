<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents GameTimer As System.Windows.Forms.Timer
    Friend WithEvents Label1 As Label

    Dim rnd As New Random()
    Dim goats As New List(Of Goat)
    Dim bullets As New List(Of Bullet)
    Dim explosions As New List(Of Explosion)
    Dim confetti As New List(Of Point)
    Dim walls As New List(Of Wall)

    Dim playerX As Integer = 300
    Dim playerY As Integer = 300

    Dim lastPlayerX As Integer = 300
    Dim lastPlayerY As Integer = 300

    Dim AIdist As Integer = 2

    Dim moveLeft, moveRight, moveUp, moveDown As Boolean

    Dim faceX As Integer = 1
    Dim faceY As Integer = 0

    Dim score As Integer = 0
    Dim level As Integer = 1
    Dim rescued As Integer = 0
    Dim gameStarted As Boolean = False

    Dim paused As Boolean = False
    Dim highScore As Integer = 0
    Dim mouseX As Integer
    Dim mouseY As Integer
    ''' <summary>
    ''' Walkability map indexed by (cell X, cell Y), where True marks a cell covered by a wall.
    ''' BuildGrid rewrites it from the walls list, and FindPath reads it to skip blocked neighbours.
    ''' </summary>
    Dim grid(25, 18) As Boolean

    Dim shootCooldown As Integer = 0
    Dim playerHealth As Integer = 100

    ''' <summary>
    ''' Fixed 120 by 120 area in the lower-left of the play field, with its top-left corner at (20,
    ''' 550).
    ''' </summary>
    Dim rescueZone As New Rectangle(20, 550, 120, 120)

    Dim powerups As New List(Of PowerUp)

    Dim rapidFireTimer As Integer = 0
    Dim shieldTimer As Integer = 0
    Dim slowMoTimer As Integer = 0
    Dim freezeTimer As Integer = 0
    Dim shakeTimer As Integer = 0
    Dim grenades As New List(Of Grenade)
    Dim grenadesize As Integer = 12

    Dim dashTimer As Integer = 0
    Dim dashCooldown As Integer = 0
    Dim playerVX As Double = 0
    Dim playerVY As Double = 0
    Private dashInvuln As Integer = 0

    Dim damageTexts As New List(Of DamageText)
    Dim worldTime As Integer = 0

    Dim portals As New List(Of Portal)

    Dim currentWeapon As WeaponType = WeaponType.Pistol

    Dim shopOpen As Boolean = False

    Dim particles As New List(Of Particle)
    Dim combo As Integer = 0
    Dim comboTimer As Integer = 0
    Dim playerAI As Boolean = False
    Dim maxVel As Double = 6
    ''' <summary>
    ''' Remaining one-pixel steps of the current scripted move. GameTimer_Tick uses AIdirX and
    ''' AIdirY to choose the direction: 1 means positive, 2 means negative, and any other value
    ''' leaves that axis still.
    ''' </summary>
    Dim AIstepsLeft As Integer = 0
    Dim AIdirX As Integer = 0
    Dim AIdirY As Integer = 0
    ReadOnly titleFont As New Font("Arial", 28, FontStyle.Bold)
    ReadOnly uiTitleFont As New Font("Arial", 24, FontStyle.Bold)
    ReadOnly menuFont As New Font("Arial", 16)
    ReadOnly uiFont As New Font("Arial", 14)
    ReadOnly smallFont As New Font("Arial", 10)
    Dim instructionFont As New Font("Arial", 12)
    Dim mainMenu As Menu99
    Dim goatRainTimer As Integer = 0
    Dim goatRainCooldown As Integer = 0
    Dim goatRainActive As Boolean = False
    Dim slipperyTimer As Integer = 0
    Dim fakeWall As Integer
    Dim reverseTimer As Integer = 0
    Dim reverseControls As Boolean = False
    Dim healthyTimer As Integer = 0
    Dim followTimer As Integer = 0
    Dim infectedTimer As Integer = 0
    Dim closestTimer As Integer = 0
    Dim highScoreText As String
    Dim newHighScoreText As String
    ''' <summary>
    ''' Drawing-variant rolls taken once per level in SpawnLevel. Each keeps its value until the
    ''' next level starts.
    ''' </summary>
    Dim fakeWallRND As Integer
    Dim brickWallRND As Integer
    Dim brickWallRND2 As Integer
    Dim brickWall2RND As Integer
    Dim brickWall2RND2 As Integer
    Dim concreteWallRND As Integer
    Dim concreteWallRND2 As Integer
    Dim scifiWallRND As Integer
    Dim scifiWallRND2 As Integer
    Dim infectedWallRND As Integer
    Dim crownRND As Integer
    Dim powerupRND As Integer
    Dim DrawUIRND As Integer
    Dim shopRND As Integer
    Dim minimapRND As Integer
    Dim portalsRND As Integer
    Dim portalsRND2 As Integer
    Dim currentMissionText As String = ""
    Dim missionTimer As Integer = 0

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Sets the form up before the first frame. It fixes the window at 900 by 700 with a single
    ''' border and no maximize button, then loads the high score before building the menu.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Double buffering lets each Invalidate-driven repaint draw off-screen first, so the many
        ' moving objects do not flicker.
        Me.DoubleBuffered = True
        Me.Width = 900
        Me.Height = 700
        Me.MaximizeBox = False
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle
        Me.CenterToScreen()
        Dim titles() As String = {
        "Exploding Goat Rescue",
        "Exploding Goat Rescue: Director's Cut",
        "Exploding Goat Rescue: Definitely Safe Edition",
        "Exploding Goat Rescue: Too Many Goats",
        "Exploding Goat Rescue: Goat Simulator's Cousin",
        "Exploding Goat Rescue: This Was A Bad Idea",
        "Exploding Goat Rescue: Banana Warfare",
        "Exploding Goat Rescue: Goat Physics Are Hard",
        "Exploding Goat Rescue: Now With 300% More Goats",
        "Exploding Goat Rescue: Please Don't Sue Us",
        "Exploding Goat Rescue: The Goat Strikes Back",
        "Exploding Goat Rescue: Farmyard Mayhem",
        "Exploding Goat Rescue: Probably Not OSHA Approved",
        "Exploding Goat Rescue: Goatocalypse",
        "Exploding Goat Rescue: We Added Explosions",
        "Exploding Goat Rescue: The Goatening",
        "Exploding Goat Rescue: Budget Was $5",
        "Exploding Goat Rescue: The Goats Are Watching",
        "Exploding Goat Rescue: Farm Physics DLC",
        "Exploding Goat Rescue: The Hay Bale Incident",
        "Exploding Goat Rescue: Goat vs Everything",
        "Exploding Goat Rescue: Please Stop The Goats",
        "Exploding Goat Rescue: Goat Mayhem Edition",
        "Exploding Goat Rescue: 100% Goat Powered",
        "Exploding Goat Rescue: The Goat Uprising",
        "Exploding Goat Rescue: Farmer's Worst Nightmare",
        "Exploding Goat Rescue: Too Much Dynamite",
        "Exploding Goat Rescue: Goat AI Is Questionable",
        "Exploding Goat Rescue: The Explosion Update",
        "Exploding Goat Rescue: Goat Chaos Engine",
        "Exploding Goat Rescue: Now With Questionable Physics",
        "Exploding Goat Rescue: Goat Madness",
        "Exploding Goat Rescue: The Unstable Build",
        "Exploding Goat Rescue: Farmyard Disaster",
        "Exploding Goat Rescue: The Goat Problem",
        "Exploding Goat Rescue: Now Even Worse",
        "Exploding Goat Rescue: Emergency Goat Protocol",
        "Exploding Goat Rescue: The Goatening 2",
        "Exploding Goat Rescue: Chaos On The Farm",
        "Exploding Goat Rescue: Goat Overflow",
        "Exploding Goat Rescue: Programmer Regrets Everything",
        "Exploding Goat Rescue: Goat May Cry",
        "Exploding Goat Rescue: Infinite Goat Loop",
        "Exploding Goat Rescue: Goat Detonation Simulator",
        "Exploding Goat Rescue: The Farm Is Not Safe",
        "Exploding Goat Rescue: Warning: Goats Inside",
        "Exploding Goat Rescue: The Goat Situation",
        "Exploding Goat Rescue: Physics Left The Chat",
        "Exploding Goat Rescue: Goatstorm",
        "Exploding Goat Rescue: We Lost Control",
        "Exploding Goat Rescue: Goat.exe Has Stopped Working"
        }

        ' The title is one of the strings above, chosen uniformly. A further 1-in-100 roll
        ' replaces it.
        Me.Text = titles(rnd.Next(titles.Length))
        If rnd.Next(100) = 0 Then
            Me.Text = "GOAT APOCALYPSE MODE ACTIVATED"
        End If
        LoadHighScore()
        SetupMenu()
    End Sub

    ''' <summary>
    ''' Clears every cell and then marks the cells each wall overlaps. Any call that changes the
    ''' walls list must be followed by this call, or FindPath will route through removed walls or
    ''' into new ones.
    ''' </summary>
    Private Sub BuildGrid()

        For x = 0 To GridMaxX
            For y = 0 To GridMaxY
                grid(x, y) = False
            Next
        Next

        For Each w In walls
            ' Every cell the wall covers is marked. For example, a wall at X=250, Y=130, 120 wide
            ' and 20 high marks cells (6, 3) to (9, 3).
            For gx = w.Rect.X \ TILE To (w.Rect.Right - 1) \ TILE
                For gy = w.Rect.Y \ TILE To (w.Rect.Bottom - 1) \ TILE
                    ' A wall reaching past the grid edge only marks its in-range cells, so the
                    ' array is never indexed out of bounds.
                    If gx >= 0 AndAlso gx <= GridMaxX AndAlso gy >= 0 AndAlso gy <= GridMaxY Then
                        grid(gx, gy) = True
                    End If
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' A* search over the grid's four-neighbour cells, with each step costing 1. It returns the
    ''' cells to walk in order, excluding start and ending at goal. For example, start (0,0) and
    ''' goal (2,0) on an open grid give the queue (1,0) then (2,0).
    ''' </summary>
    Private Function FindPath(start As Point, goal As Point) As Queue(Of Point)

        If start = goal Then Return New Queue(Of Point)

        Dim open As New List(Of Point) From {start}
        Dim cameFrom As New Dictionary(Of Point, Point)
        Dim gScore As New Dictionary(Of Point, Integer)
        Dim fScore As New Dictionary(Of Point, Integer)

        gScore(start) = 0
        fScore(start) = Heuristic(start, goal)

        Dim dirs() As Point = {
        New Point(1, 0), New Point(-1, 0),
        New Point(0, 1), New Point(0, -1)
    }
        ' A rare 1-in-128 roll reorders the neighbour directions. This only changes which equally
        ' short route wins ties.
        If rnd.Next(128) = 0 Then
            dirs = {
            New Point(0, 1), New Point(1, 0),
            New Point(0, -1), New Point(-1, 0)
            }
        End If
        ' A separate 1-in-128 roll replaces the goal with a random cell. The search, the
        ' reachability check and the returned path then all refer to that new cell.
        If rnd.Next(128) = 0 Then
            goal = New Point(rnd.Next(0, 25), rnd.Next(0, 18))
        End If
        While open.Count > 0

            ' Linear scan of the open list for the lowest fScore. On a tie, the point that entered
            ' the list earliest is kept.
            Dim current = open(0)
            Dim bestF = fScore(current)

            For Each n In open
                If fScore(n) < bestF Then
                    bestF = fScore(n)
                    current = n
                End If
            Next

            If current = goal Then Exit While

            open.Remove(current)

            For Each d In dirs
                Dim neighbor = New Point(current.X + d.X, current.Y + d.Y)

                ' Neighbours outside the grid or on a blocked cell are skipped. The start cell
                ' itself is never checked, so a search may begin inside a wall.
                If neighbor.X < 0 OrElse neighbor.X >= GridMaxX + 1 OrElse neighbor.Y < 0 OrElse neighbor.Y >= GridMaxY + 1 Then Continue For
                If grid(neighbor.X, neighbor.Y) Then Continue For

                Dim tentativeG = gScore(current) + 1

                ' A neighbour is recorded when it is new or when this route reaches it more
                ' cheaply. It is only re-added to the open list if it is not already there.
                If Not gScore.ContainsKey(neighbor) OrElse tentativeG < gScore(neighbor) Then

                    cameFrom(neighbor) = current
                    gScore(neighbor) = tentativeG
                    fScore(neighbor) = tentativeG + Heuristic(neighbor, goal)

                    If Not open.Contains(neighbor) Then
                        open.Add(neighbor)
                    End If

                End If
            Next
        End While

        ' An unreachable goal and a goal equal to start both give an empty queue, so a caller
        ' that must tell them apart compares start and goal itself.
        If Not cameFrom.ContainsKey(goal) Then Return New Queue(Of Point)

        ' cameFrom links point backwards from goal to start. Pushing onto a stack and building the
        ' queue from it yields the cells from the start's neighbour to the goal.
        Dim path As New Stack(Of Point)
        Dim temp = goal

        While temp <> start
            path.Push(temp)
            temp = cameFrom(temp)
        End While

        Return New Queue(Of Point)(path)

    End Function

    ''' <summary>
    ''' Rebuilds the play field for the current level. Damage texts, particles, grenades and
    ''' confetti are not cleared, so any still alive carry over.
    ''' </summary>
    Private Sub SpawnLevel()
        goats.Clear()
        bullets.Clear()
        explosions.Clear()
        walls.Clear()

        powerups.Clear()
        portals.Clear()
        GenerateWalls()
        ' GenerateWalls can finish by removing a rejected wall after its last BuildGrid, so the
        ' grid is rebuilt here to match the final walls.
        BuildGrid()
        ' The boss is placed before the regular goats, so its FindFreeSpot call runs first.
        SpawnBoss()
        rescued = 0
        reverseControls = False
        SpawnHealthyGoats()
        SpawnInfectedGoats()

        ' On every third level, five explosions fire at random points across 0..799 by 0..599 as
        ' the level opens.
        If level Mod 3 = 0 Then
            For i = 1 To 5
                TriggerExplosion(rnd.Next(800), rnd.Next(600))
            Next
        End If

        portals.Add(New Portal With {
    .X = rnd.Next(100, 700),
    .Y = rnd.Next(100, 500)
    })
        ' Every seventh level adds one extra infected goat with 10 health and speed 3.
        If level Mod 7 = 0 Then
            Dim spot = FindFreeSpot()
            goats.Add(New Goat With {
            .X = spot.X,
            .Y = spot.Y,
            .Infected = True,
            .Health = 10,
            .Speed = 3
        })
        End If
        ' A 1-in-8 roll adds 3 to 6 healthy/infected pairs; rnd.Next(3, 7) excludes 7. Inside
        ' that, a further 1-in-16 roll shows the banner, so the banner appears on about 1 level in
        ' 128.
        If rnd.Next(8) = 0 Then

            Dim pairs = rnd.Next(3, 7)

            For i = 1 To pairs
                Dim spot1 = FindFreeSpot()
                goats.Add(New Goat With {
                .X = spot1.X,
                .Y = spot1.Y,
                .Infected = False,
                .Speed = rnd.Next(1, 4)
            })

                Dim spot2 = FindFreeSpot()
                goats.Add(New Goat With {
                .X = spot2.X,
                .Y = spot2.Y,
                .Infected = True,
                .Speed = rnd.Next(1, 4)
            })
            Next
            If rnd.Next(16) = 0 Then
                damageTexts.Add(New DamageText With {
                    .X = 350,
                    .Y = 60,
                    .Text = "PORTAL MALFUNCTION!",
                    .Life = 80
                })
            End If
        End If
        ' Each roll's upper bound is exclusive. For example, rnd.Next(6) gives 0 to 5.
        fakeWallRND = rnd.Next(6)

        brickWallRND = rnd.Next(6)
        brickWallRND2 = rnd.Next(5)

        brickWall2RND = rnd.Next(3)
        brickWall2RND2 = rnd.Next(5)

        concreteWallRND = rnd.Next(6)
        concreteWallRND2 = rnd.Next(5)

        scifiWallRND = rnd.Next(6)
        scifiWallRND2 = rnd.Next(5)

        infectedWallRND = rnd.Next(6)
        crownRND = rnd.Next(3)
        powerupRND = rnd.Next(6)
        DrawUIRND = rnd.Next(5)
        shopRND = rnd.Next(5)
        minimapRND = rnd.Next(25)
        portalsRND = rnd.Next(100)
        portalsRND2 = rnd.Next(8)
    End Sub

    ''' <summary>
    ''' Places 7 + level walls, so level 3 asks for 10. Each wall gets up to 200 tries. A try is
    ''' rejected if it overlaps an existing wall or leaves no path from the player's cell to cell
    ''' (12, 9). When all 200 tries fail, that wall is dropped and the level has fewer walls.
    ''' </summary>
    Private Sub GenerateWalls()
        Dim wallCount As Integer = 7 + level
        For i = 1 To wallCount
            For attempt = 1 To 200
                ' Candidate walls are horizontal bars 20 pixels tall and 80 to 159 wide, with
                ' their top-left corner in 100..699 by 100..499.
                Dim newRect As New Rectangle(
                rnd.Next(100, 700),
                rnd.Next(100, 500),
                rnd.Next(80, 160),
                20
            )

                If walls.Any(Function(w) w.Rect.IntersectsWith(newRect)) Then Continue For

                ' The type is 0 to 3, and a 1-in-16 roll makes it 99.
                Dim t As Integer = rnd.Next(4)
                If rnd.Next(16) = 0 Then t = 99 Else rnd.Next(4)
                walls.Add(New Wall With {
                    .Rect = newRect,
                    .Type = t
                })
                ' The grid must include the new wall before the path check, or FindPath would
                ' ignore it.
                BuildGrid()

                ' This is the player's grid cell. For example, (300, 300) gives cell (7, 7). A player
                ' off the grid starts from an edge cell.
                Dim startPoint = ClampGrid(New Point(playerX \ TILE, playerY \ TILE))
                Dim endPoint As New Point(12, 9)

                Dim path = FindPath(startPoint, endPoint)

                ' A player already in the goal cell needs no path.
                If path.Count > 0 OrElse startPoint = endPoint Then
                    ' Exit For leaves only the attempt loop, so the outer loop moves on to the
                    ' next wall.
                    Exit For
                Else
                    ' The wall just added is always the last in the list, so removing the last
                    ' item undoes exactly this try.
                    walls.RemoveAt(walls.Count - 1)
                End If

            Next
        Next
        ' Rolled once per level, giving 0 to 4.
        fakeWall = rnd.Next(0, 5)
    End Sub

    Private Sub SpawnHealthyGoats()
        ' Integer division gives 6 healthy goats at levels 0 to 1, 7 at levels 2 to 3, 8 at levels
        ' 4 to 5, and so on.
        Dim healthyCount As Integer = 6 + level \ 2
        For i = 1 To healthyCount

            Dim spot = FindFreeSpot()

            Dim g As New Goat With {
            .X = spot.X,
            .Y = spot.Y,
            .Infected = False
        }

            goats.Add(g)
            ' About 1 healthy goat in 64 shows a random line at its spawn point for 60 ticks.
            If rnd.Next(64) = 0 Then
                Dim goatMessages() As String = {
    "Baa!",
    "I regret nothing!",
    "Where am I?",
    "This seems unsafe!",
    "Don't explode me!",
    "I saw nothing.",
    "The goats will remember this.",
    "Is this OSHA approved?",
    "I blame the farmer.",
    "This was not in the contract.",
    "Who armed the goats?",
    "I demand goat rights!",
    "This escalated quickly.",
    "I'm just here for the grass.",
    "Tell my goats I love them.",
    "We warned you.",
    "THIS IS A CERTIFIED GOAT MOMENT.",
    "The goat council will hear of this.",
    "Please stop pressing buttons.",
    "I did not sign up for explosions.",
    "Grass was better than this.",
    "I think I pushed the wrong button.",
    "Why is everything exploding?",
    "This farm has terrible safety rules.",
    "I should have stayed in the barn.",
    "This is why we can't have nice things.",
    "I blame physics.",
    "I regret entering this dimension.",
    "Is that a grenade?",
    "This seems like a bad idea.",
    "Goat.exe has stopped working.",
    "The goats are evolving.",
    "I heard a loud boom.",
    "Someone call the farmer.",
    "This job has terrible benefits.",
    "Where is HR?",
    "Did someone say bananas?",
    "I feel a disturbance in the goats.",
    "This is not my department.",
    "I knew this would happen.",
    "The prophecy was true.",
    "I have made a mistake.",
    "This looks expensive.",
    "Who approved this?",
    "The goat union warned you.",
    "Emergency goat meeting!",
    "This is chaos.",
    "Who turned on hard mode?",
    "Why is the player glowing?",
    "Goat senses tingling.",
    "I think the goats are winning.",
    "Send backup goats.",
    "This farm is cursed.",
    "This is above my pay grade.",
    "Activate goat protocol.",
    "The goat gods are watching.",
    "I require more grass.",
    "This is not normal goat behavior.",
    "I forgot my helmet.",
    "This is definitely unsafe.",
    "Abort goat mission!",
    "This area is dangerous.",
    "Incoming chaos detected.",
    "I heard the goat alarm.",
    "This was avoidable.",
    "I should have stayed home.",
    "Why are we like this?",
    "I am questioning my life choices.",
    "This feels illegal.",
    "Call the goat council.",
    "This mission is doomed.",
    "Someone pressed the wrong button.",
    "This was preventable.",
    "I blame the programmer.",
    "The goats demand justice.",
    "This is goat madness.",
    "The goat gods demand explosions.",
    "Emergency goat evacuation!",
    "Something exploded again.",
    "I saw that coming.",
    "This farm is haunted.",
    "I am surrounded by chaos.",
    "Is this the apocalypse?",
    "Everything is fine... probably.",
    "The goats are organizing.",
    "This is goat warfare.",
    "Who brought dynamite?",
    "This escalated very quickly.",
    "I have concerns.",
    "This is the worst day ever.",
    "Send more goats.",
    "The goats are unstoppable.",
    "I feel a goat storm coming.",
    "Warning: Goat chaos rising.",
    "Goat panic detected.",
    "All goats run!"
}
                damageTexts.Add(New DamageText With {
    .X = g.X,
    .Y = g.Y,
    .Text = goatMessages(rnd.Next(goatMessages.Length)),
    .Life = 60
})
            End If
        Next
    End Sub

    Private Sub SpawnInfectedGoats()
        ' Spawns 2 + level infected goats. This runs at level start and again at the end of each
        ' goat rain.
        Dim infectedCount As Integer = 2 + level
        For i = 1 To infectedCount
            Dim spot = FindFreeSpot()
            ' The mutation type is 0 to 6. Types 1 and 2 change the stats, while types 0 and 3 to
            ' 6 keep the defaults.
            Dim t As Integer = rnd.Next(7)
            Dim speed As Integer
            Dim health As Integer
            ' The default speed grows with level. For example, level 4 gives 2 + 4 \ 2 = 4, and
            ' level 5 also gives 4.
            speed = 2 + level \ 2
            health = 1
            Select Case t
                ' Type 1 is fast, with a fixed speed of 5, and a 1-in-8 roll raises it to 8 at any
                ' level.
                Case 1
                    speed = 5
                    If rnd.Next(8) = 0 Then speed = 8

                ' Type 2 trades speed for toughness, with speed 1 and 6 health.
                Case 2
                    speed = 1
                    health = 6
                Case 3
                    health = 1
            End Select
            Dim g As New Goat With {
        .X = spot.X,
        .Y = spot.Y,
        .Infected = True,
        .Speed = speed,
        .Health = health,
        .MutationType = t
    }

            ' A 1-in-128 roll relabels the goat as type 7 and shows a line above it. The speed and
            ' health from the original type are kept.
            If rnd.Next(128) = 0 Then


                g.MutationType = 7

                damageTexts.Add(New DamageText With {
            .X = g.X,
            .Y = g.Y,
            .Text = "BRAINS?... WAIT...",
            .Life = 60
        })

            End If
            goats.Add(g)

        Next
    End Sub

    ''' <summary>
    ''' Runs only on levels that are multiples of 5. It adds a boss with 20 health and speed 2 and
    ''' announces it with a title for 120 ticks.
    ''' </summary>
    Private Sub SpawnBoss()
        If level Mod 5 <> 0 Then Exit Sub

        Dim spot = FindFreeSpot()

        Dim boss As New Goat With {
        .X = spot.X,
        .Y = spot.Y,
        .Infected = True,
        .IsBoss = True,
        .Health = 20,
        .Speed = 2
    }

        goats.Add(boss)
        Dim bossTitles() As String = {
            "GOATZILLA!",
            "THE DESTROYER OF GRASS!",
            "LORD OF THE GOATS!",
            "THE UNMILKABLE!",
            "SUPREME GOAT OVERLORD!",
            "THE FLUFFY DOOM!",
            "MASTER OF THE MOUNTAINS!",
            "THE LEGENDARY HEADBUTTER!",
            "SUPREME GRASS CONSUMER!",
            "THE ALMIGHTY BLEATER!",
            "KING OF THE HILLS!",
            "THE BEARD OF DESTINY!",
            "THE RULER OF ALL BARNS!",
            "THE HORNED CHAOS!",
            "THE SUPREME GOAT EMPEROR!",
            "THE GRASS APOCALYPSE!"
        }
        Dim bossTitle As String
        ' Half the time the title comes from the fixed list, and otherwise from GenerateGoatTitle.
        Dim randomTitle As Integer = rnd.Next(2)
        If randomTitle = 0 Then
            bossTitle = bossTitles(rnd.Next(bossTitles.Length))
        Else
            bossTitle = GenerateGoatTitle()
        End If
        damageTexts.Add(New DamageText With {.X = boss.X, .Y = boss.Y - 15, .Text = bossTitle, .Life = 120})


        ' Two escorts with 2 health are placed within -40..39 pixels of the boss on each axis.
        ' They are positioned from the boss rather than through FindFreeSpot.
        For i = 1 To 2
            goats.Add(New Goat With {
        .X = boss.X + rnd.Next(-40, 40),
        .Y = boss.Y + rnd.Next(-40, 40),
        .Infected = True,
        .Health = 2
    })
        Next
    End Sub

    ''' <summary>
    ''' Main loop tick. Before the game starts it only repaints. While paused it returns before
    ''' Invalidate, so no repaint is requested from here. Otherwise it advances timers, player,
    ''' goats, bullets, effects and random events, then requests one repaint.
    ''' </summary>
    Private Sub GameTimer_Tick(sender As Object, e As EventArgs) Handles GameTimer.Tick
        If Not gameStarted Then
            Invalidate()
            Exit Sub
        End If
        If paused Then Exit Sub
        Me.BackColor = SystemColors.Control

        UpdateTimers()

        worldTime += 1
        ' The player loses 1 health every 59 ticks regardless of anything else. From 100 health
        ' with no healing, this reaches 0 after 5,900 ticks.
        If worldTime Mod 59 = 0 Then
            playerHealth -= 1
            If playerHealth <= 0 Then
                GameOver()
                ' Exiting right after GameOver skips every update and the repaint for this tick.
                Exit Sub
            End If
        End If

        UpdateCombo()
        TrySpawnPowerUp()
        ' In AI mode, a move in progress advances one pixel per tick on each active axis. Each
        ' step is pushed out of walls before the next one.
        If playerAI Then
            If AIstepsLeft > 0 Then

                AIstepsLeft -= 1

                If AIdirX = 1 Then playerX += 1
                If AIdirX = 2 Then playerX -= 1
                If AIdirY = 1 Then playerY += 1
                If AIdirY = 2 Then playerY -= 1

                Dim playerRectAI As New Rectangle(playerX, playerY, 30, 30)
                Dim resolved = ResolveWallCollision(playerRectAI)
                playerX = resolved.X
                playerY = resolved.Y

            Else
                ' Once AIdist reaches 400, the player is placed at random (1..799 across, and down
                ' to 30 px above the bottom of the window), pushed out of walls, and the counter
                ' resets to 1.
                If AIdist >= 400 Then
                    playerX = rnd.Next(1, 800)
                    playerY = rnd.Next(1, ClientSize.Height - 30)
                    Dim playerRectAI As New Rectangle(playerX, playerY, 30, 30)
                    Dim resolved = ResolveWallCollision(playerRectAI)
                    playerX = resolved.X
                    playerY = resolved.Y
                    AIdist = 1
                Else
                    MovePlayerAI()
                End If
            End If
        Else
            ' MovePlayer runs only when AI mode is off.
            MovePlayer()
        End If
        ' Everything moves before CheckCollisions, so collisions are tested on this tick's
        ' positions.
        MoveGoats()
        MoveBullets()
        InfectionSpread()
        CheckCollisions()
        UpdateExplosions()
        UpdatePowerUps()
        UpdateGrenades()
        UpdateDamageText()
        UpdatePortals()
        UpdateParticles()
        ' The cooldown counts down whether or not rain is falling. Once it reaches 0, each tick
        ' has a 1-in-4000 chance to start 180 ticks of rain and set a 2,000-tick cooldown.
        If goatRainCooldown > 0 Then
            goatRainCooldown -= 1
        ElseIf rnd.Next(4000) = 0 Then
            goatRainActive = True
            goatRainTimer = 180
            goatRainCooldown = 2000
        End If
        If goatRainActive Then
            goatRainTimer -= 1
            ' During rain, each tick has a 1-in-5 chance to drop a goat from 40 pixels above the
            ' top. Its VY is 3 to 6.
            If rnd.Next(5) = 0 Then
                Dim g As New Goat
                g.X = rnd.Next(0, 800)
                g.Y = -40
                g.VY = rnd.Next(3, 7)
                goats.Add(g)
            End If
            ' When the rain ends, a full new batch of infected goats spawns and the banner shows
            ' for 60 ticks.
            If goatRainTimer <= 0 Then
                goatRainActive = False
                SpawnInfectedGoats()
                damageTexts.Add(New DamageText With {.X = 300, .Y = 50, .Text = "GOAT RAIN!", .Life = 60})
            End If
        End If
        If goats.Count > 0 Then
            If rnd.Next(8000) = 0 Then
                Dim g = goats(rnd.Next(goats.Count))
                damageTexts.Add(New DamageText With {.X = g.X, .Y = g.Y - 20, .Text = GetGoatMessage(), .Life = 50})
            End If
        End If
        Me.Invalidate()
    End Sub

End Class
