' Drives the goats each tick: path following, fleeing and flocking for healthy goats, chasing,
' charger and boss routines, pair collisions, infection spread, bullet motion, spawn-point search
' and a pathfinding distance estimate. The methods share form-level state: the goats and bullets
' lists, damageTexts for floating messages, rnd, and the followTimer and closestTimer throttles,
' which are single fields rather than per-goat values. Velocity-driven movers add to VX and VY,
' cap the velocity at g.Speed, move by velocity times speedMultiplier and then apply friction.
' Healthy goats instead move by direct whole-pixel steps. Many methods also add a random
' DamageText line as a side effect.
Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Steers a goat along its queued tile path: it accelerates toward the centre of the next node,
    ''' caps the speed, optionally jitters, moves, applies friction, and pops the node once the goat
    ''' is close enough. g.Path must hold at least one node, because Queue.Peek throws on an empty
    ''' queue.
    ''' </summary>
    Private Sub FollowPath(g As Goat, speedMultiplier As Double)

        ' Starts False on every call; confusion carries over between calls only through the shared
        ' followTimer field, not through any per-goat state.
        Dim isConfused As Boolean

        ' Start follow debuff
        If followTimer > 0 Then
            ' followTimer is decremented on every FollowPath call, whichever goat is moving, so
            ' one 50-count confusion spell is spent across all goats. After it is set to 50, the
            ' calls that leave it at 49 down to 1 are confused (49 calls), and the call that
            ' brings it to 0 is not.
            followTimer -= 1
            isConfused = True

            If followTimer = 0 Then
                isConfused = False
            End If
        End If

        ' Every so often, a Goat gets confused and too proud to ask for directions
        If rnd.Next(8000) = 0 And isConfused = False Then

            ' Reached with a 1 in 8000 chance, and only while no confusion is active; the jitter
            ' starts on the next call because isConfused stays False for this one.
            Dim lines As String() = {"This doesn't look right...", "Did I miss a turn?", "Goat GPS recalculating...", "I should have taken the other path.", "Who designed this map?!", "I swear I've been here before...", "This path feels suspicious.", "Was that a shortcut or a mistake?", "I'm definitely lost now.", "This can't be the right way.", "Maybe it's this way?", "I think I'm going in circles.", "Why is everything the same?!", "This map is trolling me.", "I should've followed the others."}

            damageTexts.Add(New DamageText With {
                        .X = g.X,
                        .Y = g.Y - 15,
                        .Text = lines(rnd.Next(lines.Length)),
                        .Life = 40})
            followTimer = 50
        End If

        Dim nextNode = g.Path.Peek()
        ' Converts the node's tile indices to the pixel centre of that tile; for example, with a
        ' TILE of 32, node (3, 2) gives (112, 80).
        Dim tx = nextNode.X * TILE + TILE \ 2
        Dim ty = nextNode.Y * TILE + TILE \ 2
        Dim dx As Double = tx - g.X
        Dim dy As Double = ty - g.Y
        Dim dist = Math.Sqrt(dx * dx + dy * dy)

        ' Skipping the case where the goat sits exactly on the target avoids a division by zero;
        ' otherwise a unit vector scaled by 0.5 is added as acceleration.
        If dist > 0 Then
            dx /= dist
            dy /= dist
            g.VX += dx * 0.5
            g.VY += dy * 0.5
        End If

        Dim maxSpeed As Integer = g.Speed
        Dim speed As Double = Math.Sqrt(g.VX * g.VX + g.VY * g.VY)
        ' Rescales the velocity to length maxSpeed and keeps its direction; for example, VX 3 and
        ' VY 4 (length 5) with Speed 2 become 1.2 and 1.6.
        If speed > maxSpeed Then
            g.VX = g.VX / speed * maxSpeed
            g.VY = g.VY / speed * maxSpeed
        End If

        ' Confused random direction
        If isConfused Then
            ' Next(-3, 4) yields -3 to 3 on each axis. The jitter is added after the cap, so a
            ' confused goat can briefly exceed its Speed.
            g.VX += rnd.Next(-3, 4)
            g.VY += rnd.Next(-3, 4)
        End If


        ' CInt rounds to the nearest integer (halves go to even) and throws OverflowException for
        ' NaN or out-of-range values; the catch then zeroes the velocity instead of moving. If
        ' only the Y update fails, the X step has already been applied.
        Try
            ' apply velocity to goat original
            g.X += CInt(g.VX * speedMultiplier)
            g.Y += CInt(g.VY * speedMultiplier)
        Catch ex As Exception
            ' Fallback in case of NaN or extreme overflow
            g.VX = 0
            g.VY = 0
        End Try

        ' apply friction
        g.VX *= 0.92
        ' Keeps 92 percent of the velocity each call, so without new acceleration the speed decays
        ' geometrically, for example 2.0, then 1.84, then about 1.69.
        g.VY *= 0.92

        ' Check if close to node
        If Math.Abs(tx - g.X) < 10 AndAlso Math.Abs(ty - g.Y) < 10 Then
            ' The arrival test is a 20 by 20 pixel square around the node centre, checked after
            ' the move. Dequeuing makes the next call steer toward the following node.
            g.Path.Dequeue()
        End If

    End Sub
    ''' <summary>
    ''' Moves a healthy goat by whole-pixel steps rather than velocity: it flees a nearby infected
    ''' goat, drifts toward nearby healthy goats and toward the rescue zone, then adds a stored
    ''' random wander. The steps add up, so a goat can move up to 5 pixels per axis in one call.
    ''' </summary>
    Private Sub HandleHealthyGoat(g As Goat, speedMultiplier As Double)

        ' IQ higher, therefor found later... can see in distance though
        Dim target As Goat = FindClosestInfectedGoat(g)

        If target IsNot Nothing Then
            ' Uses Manhattan distance, and fleeing starts below 200; an infected goat 120 pixels
            ' to the left and 50 above gives 170. The target is also Nothing while the shared
            ' closestTimer throttle is running.
            Dim distance = Math.Abs(target.X - g.X) + Math.Abs(target.Y - g.Y)

            If distance < 200 Then
                ' Math.Sign of the offset away from the target gives -1, 0 or 1, so the flee step
                ' is 2 pixels per axis at any distance. An axis where the coordinates are equal
                ' gets no push.
                Dim dirX = Math.Sign(g.X - target.X)
                Dim dirY = Math.Sign(g.Y - target.Y)
                g.X += dirX * 2
                g.Y += dirY * 2
            End If
        End If

        ' Stay close to other Goats
        Dim avgX As Integer = 0
        Dim avgY As Integer = 0
        Dim count As Integer = 0

        ' Sums the positions of other alive, uninfected goats within a Manhattan distance of 150;
        ' excluding g keeps the goat from pulling toward its own position.
        For Each [friend] As Goat In goats
            If [friend].Alive AndAlso
               Not [friend].Infected AndAlso
               [friend] IsNot g Then

                Dim d = Math.Abs([friend].X - g.X) + Math.Abs([friend].Y - g.Y)
                If d < 150 Then
                    avgX += [friend].X
                    avgY += [friend].Y
                    count += 1
                End If
            End If
        Next

        If count > 0 Then
            ' Integer division truncates toward zero, and the goat then steps at most one pixel
            ' per axis toward that centre.
            avgX \= count
            avgY \= count

            Dim dirX = Math.Sign(avgX - g.X)
            Dim dirY = Math.Sign(avgY - g.Y)

            g.X += dirX
            g.Y += dirY
        End If

        ' Move toward rescue zone if nearby
        Dim distToRescue = Math.Abs(g.X - rescueZone.X) + Math.Abs(g.Y - rescueZone.Y)
        ' Closeness is measured from the zone's top-left corner (rescueZone.X, rescueZone.Y),
        ' while the step aims at the zone's centre, built from integer halves of its width and
        ' height.
        If distToRescue < 300 Then
            Dim dirX = Math.Sign(rescueZone.X + rescueZone.Width \ 2 - g.X)
            Dim dirY = Math.Sign(rescueZone.Y + rescueZone.Height \ 2 - g.Y)

            g.X += dirX
            g.Y += dirY
        End If

        ' Erratic movement to look human sometimes when unable to think

        If rnd.Next(40) = 0 Then
            ' Next(-1, 2) yields -1, 0 or 1. The direction is stored on the goat and applied on
            ' every call until the next 1 in 40 reroll.
            g.DirX = rnd.Next(-1, 2)
            g.DirY = rnd.Next(-1, 2)
        End If

        g.X += g.DirX
        g.Y += g.DirY

        ' Sometimes they celebrate
        If rnd.Next(10000) = 0 Then

            Dim lines As String() = {
                "WE CAN DO THIS!", "RUN FOR THE GRASS!", "DON'T PANIC!", "STAY TOGETHER!", "BELIEVE IN YOURSELF!", "FOR THE HERD!", "WE RISE AS GOATS!", "NO GOAT LEFT BEHIND!", "THIS IS OUR MOMENT!", "CHARGE!!!", "WE WERE BORN FOR THIS!",
                "HOLD THE LINE!", "TO VICTORY... OR GRASS!", "STAND STRONG, GOATS!", "THIS IS GOAT HISTORY!"}

            damageTexts.Add(New DamageText With {
           .X = g.X,
           .Y = g.Y - 15,
           .Text = lines(rnd.Next(lines.Length)),
           .Life = 40
       })
        End If

    End Sub
    ''' <summary>
    ''' Returns the nearest alive infected goat other than currentGoat by Manhattan distance. It
    ''' returns Nothing when no such goat exists or while the closestTimer throttle is active.
    ''' Because closestTimer is a single field, a throttle started for one goat blinds every goat
    ''' that calls this method.
    ''' </summary>
    Private Function FindClosestInfectedGoat(currentGoat As Goat) As Goat

        ' slow the Goat
        If closestTimer > 0 Then
            ' After closestTimer is set to 50, the next 49 calls return Nothing; the call that
            ' decrements it to 0 falls through and performs the search.
            closestTimer -= 1

            ' Skip movement
            If closestTimer > 0 Then
                Return Nothing
            End If
        End If

        Dim closest As Goat = Nothing
        Dim minDist As Integer = Integer.MaxValue

        For Each target In goats
            If target.Alive AndAlso target.Infected AndAlso target IsNot currentGoat Then
                Dim dist = Math.Abs(target.X - currentGoat.X) + Math.Abs(target.Y - currentGoat.Y)

                ' The strict comparison keeps the earlier goat in list order when two goats are
                ' equally close.
                If dist < minDist Then
                    minDist = dist
                    closest = target
                End If
            End If
        Next

        ' With a 1 in 10000 chance, a target that was found is ignored: a dismissive line appears
        ' and the throttle starts, so this call and the following 49 return Nothing.
        If closest IsNot Nothing AndAlso rnd.Next(10000) = 0 Then
            Dim lines As String() = {"Nah, he's probably fine.", "That goat looks normal to me.", "It's just a phase.", "Maybe they're just tired?", "I'm sure it's nothing!", "They're just acting weird, it's fine.", "I’ve seen worse, honestly.",
                "Totally normal goat behavior.", "Nothing to worry about here!", "I think we're overreacting.", "Probably just hungry.", "This happens all the time, right?",
                "Looks healthy enough to me!", "Let’s just ignore it.", "Yeah... I'm not concerned."}

            damageTexts.Add(New DamageText With {
        .X = currentGoat.X,
        .Y = currentGoat.Y - 15,
        .Text = lines(rnd.Next(lines.Length)),
        .Life = 40
                        })

            closestTimer = 50
            Return Nothing
        End If

        Return closest
    End Function
    ''' <summary>
    ''' Gives a mutated goat a 1 in 1000 chance per call to show a line that matches its
    ''' MutationType. Only types 1, 2, 3 and 5 have cases, so any other value shows nothing.
    ''' </summary>
    Private Sub ApplyMutationBehavior(g As Goat)

        ' Yell random lines depending on mutation

        Select Case g.MutationType

            Case 1 ' Speed

                If rnd.Next(1000) = 0 Then

                    Dim dialogues As String() = {
                        "NYOOOOM!", "Too fast for you!", "Speed goat activated!", "I am SPEED!", "ZOOM ZOOM!", "CAN'T STOP ME!",
                        "FASTER THAN LIGHT!", "MAXIMUM VELOCITY!", "CATCH ME IF YOU CAN!", "BLUR MODE ENGAGED!",
                        "I HAVE BECOME SPEED!", "WHO NEEDS BRAKES?!", "HYPER GOAT ONLINE!", "WHEEEEE!",
                       "SPEED LEVEL: OVER 9000!"
                    }

                    ' Create a DamageText to represent the Goat's speech
                    damageTexts.Add(New DamageText With {
                        .X = g.X,
                        .Y = g.Y - 15,
                        .Text = dialogues(rnd.Next(dialogues.Length)),
                        .Life = 35
                    })
                End If

            Case 2 ' Tank

                If rnd.Next(1000) = 0 Then

                    Dim dialogues As String() = {
                        "You can't stop me!", "Built like a brick!", "TANK GOAT!", "Is that all you've got?",
                        "I AM UNSTOPPABLE!", "NOTHING CAN BREAK ME!", "TRY HARDER!", "I EAT DAMAGE FOR BREAKFAST!",
                        "IS THAT A SCRATCH?!", "BRING IT ON!", "TOO STRONG!", "I DON'T EVEN FEEL THAT!",
                        "MAXIMUM GOAT POWER!", "YOU'LL NEED MORE THAN THAT!", "I WAS BUILT FOR THIS!"
                    }

                    damageTexts.Add(New DamageText With {
                        .X = g.X,
                        .Y = g.Y - 15,
                        .Text = dialogues(rnd.Next(dialogues.Length)),
                        .Life = 35
                    })
                End If

            Case 3 ' Fragile

                If rnd.Next(1000) = 0 Then

                    Dim dialogues As String() = {
                        "Please be gentle!", "I bruise easily!", "Why am I so fragile?!", "I should have stayed home...",
                        "Ouch, that really hurt!", "Hey, watch it!", "I think I need a break...",
                        "That didn't feel good!", "Easy there!", "I'm not made of steel!", "Can we tone it down?",
                        "I wasn't ready for that!", "That was a bit much!", "Please, have mercy!"
                    }

                    damageTexts.Add(New DamageText With {
                        .X = g.X,
                        .Y = g.Y - 15,
                        .Text = dialogues(rnd.Next(dialogues.Length)),
                        .Life = 35
                    })
                End If

            Case 5 ' Explosive

                If rnd.Next(1000) = 0 Then

                    Dim dialogues As String() = {
                        "This might hurt...", "Stand back!", "Uh oh...", "I feel explosive today!",
                        "Things are about to get messy!", "You might want to run!", "Boom incoming!",
                        "Hope you're ready!", "This won't end well!", "Brace yourself!",
                        "I can't hold it in!", "It's go time!", "Too late to stop now!", "Here comes trouble!"
                    }

                    damageTexts.Add(New DamageText With {
                        .X = g.X,
                        .Y = g.Y - 15,
                        .Text = dialogues(rnd.Next(dialogues.Length)),
                        .Life = 35
                    })
                End If

        End Select

    End Sub
    ''' <summary>
    ''' Runs a wind-up and dash against the player. Within a Euclidean distance of 250, a 60-call
    ''' countdown starts, and when it runs out the goat gets a velocity burst toward the player.
    ''' Only velocity changes here; position is not updated. Outside the range nothing runs, so the
    ''' countdown pauses.
    ''' </summary>
    Private Sub HandleChargerBehavior(g As Goat, speedMultiplier As Double)
        Dim dx = playerX - g.X
        Dim dy = playerY - g.Y
        Dim dist = Math.Sqrt(dx * dx + dy * dy)

        If dist < 250 Then
            ' A new wind-up needs a non-positive ChargeTimer and no charge in progress. After a
            ' burst, ChargeTimer holds 120, so this stays false until ChargeTimer is at or below
            ' zero again.
            If g.ChargeTimer <= 0 AndAlso Not g.Charging Then
                g.ChargeTimer = 60
                g.Charging = True
            End If

            If g.Charging Then

                ' speak
                If g.ChargeTimer = 60 AndAlso rnd.Next(8) = 0 Then

                    ' Only the first call of a wind-up sees ChargeTimer at 60, so the battle cry
                    ' appears at most once per charge, with a 1 in 8 chance.
                    Dim lines As String() = {
                       "CHAAAAARGE!", "FOR THE GOAT KING!", "NYOOOOOM!", "HEADBUTT MODE!", "WITNESS MEEE!",
                       "FOR GLORY!", "RAM THEM DOWN!", "NO MERCY!", "FULL SPEED AHEAD!", "UNSTOPPABLE!",
                       "TO VALHALLA!", "CRUSH THEM ALL!", "HOOF FURY!", "FEEL THE IMPACT!", "GOAT RAMPAGE!"
                   }

                    damageTexts.Add(New DamageText With {
                       .X = g.X,
                       .Y = g.Y - 15,
                       .Text = lines(rnd.Next(lines.Length)),
                       .Life = 40
                   })
                End If

                ' The timer counts from 60 down to 0 over 60 calls, so the burst fires on the 61st
                ' call of the charge, when the timer is already 0.
                If g.ChargeTimer > 0 Then
                    g.ChargeTimer -= 1
                Else
                    ' Burst with velocity
                    g.VX += dx / dist * 3
                    ' dx / dist is a unit direction, so the burst adds a velocity of length 3
                    ' toward the player; a player 30 pixels right and 40 below gives (1.8, 2.4).
                    g.VY += dy / dist * 3
                    g.Charging = False
                    g.ChargeTimer = 120
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Each call rolls four independent chances, so several actions can happen together: a shout (1
    ''' in 32), five minions (1 in 64), an eight-way volley (1 in 64) and an explosion at the boss
    ''' position (1 in 256).
    ''' </summary>
    Private Sub HandleBossBehavior(g As Goat)

        ' Say random stuff

        If rnd.Next(32) = 0 Then

            Dim lines As String() = {
                "YOU CANNOT STOP ME!",
                "I AM THE GOAT KING!",
                "YOUR GRASS BELONGS TO ME!",
                "TREMBLE BEFORE MY GOAT ARMY!",
                "THIS IS MY FINAL FORM!",
                "YOUR DEFEAT IS INEVITABLE!",
                "BOW BEFORE MY MIGHT!",
                "I WILL CRUSH YOU!",
                "YOU DARE CHALLENGE ME?!",
                "THIS WORLD WILL FALL!",
                "MY POWER IS UNMATCHED!",
                "I FEED ON YOUR FEAR!",
                "YOU ARE NOTHING!",
                "YOUR END IS NEAR!",
                "NO ONE ESCAPES MY WRATH!"
            }

            damageTexts.Add(New DamageText With {
                .X = g.X,
                .Y = g.Y - 20,
                .Text = lines(rnd.Next(lines.Length)),
                .Life = 50
            })
        End If

        ' Spawn minions periodically
        If rnd.Next(64) = 0 Then
            ' Adds five infected goats at random angles, 30 to 79 pixels from the boss because the
            ' upper bound of Next is exclusive, each with Speed 2.
            For i As Integer = 1 To 5
                Dim angle = rnd.NextDouble() * Math.PI * 2
                Dim radius = rnd.Next(30, 80)
                goats.Add(New Goat With {
                      .X = g.X + CInt(Math.Cos(angle) * radius),
                      .Y = g.Y + CInt(Math.Sin(angle) * radius),
                      .Infected = True,
                      .Speed = 2
                        })
            Next
        End If

        ' Fire bullets in all directions
        If rnd.Next(64) = 0 Then
            ' angleStep from 0 to 7 times pi/4 gives eight directions 45 degrees apart. Each
            ' bullet gets a direction of length 2, which MoveBullets multiplies by 10 into a
            ' 20-pixel step per call.
            For angleStep As Integer = 0 To 7
                Dim angle = angleStep * (Math.PI / 4)
                bullets.Add(New Bullet With {
                        .X = g.X + 15,
                        .Y = g.Y + 15,
                        .DX = Math.Cos(angle) * 2,
                        .DY = Math.Sin(angle) * 2
                    })
            Next
        End If

        ' Explode in the middle
        If rnd.Next(256) = 0 Then
            TriggerExplosion(g.X, g.Y)
        End If

    End Sub
    ''' <summary>
    ''' Chases a target point with velocity: a rounded direction adds 0.3 per axis, the velocity is
    ''' capped at g.Speed and applied times speedMultiplier, and friction of 0.9 follows. Each call
    ''' also has a 1 in 16 chance of showing a taunt.
    ''' </summary>
    Private Sub MoveTowardTarget(g As Goat, targetX As Integer, targetY As Integer, speedMultiplier As Double)
        If rnd.Next(16) = 0 Then
            Dim lines As String() = {
           "GET BACK HERE!",
           "YOU LOOK LIKE GRASS!",
           "I WILL CATCH YOU!",
           "COME HERE, HUMAN!",
           "RUNNING IS FUTILE!",
           "YOU CAN'T ESCAPE ME!",
           "I'M RIGHT BEHIND YOU!",
           "KEEP RUNNING, I DARE YOU!",
           "NOWHERE TO HIDE!",
           "I SMELL FEAR!",
           "FASTER! I LIKE THE CHALLENGE!",
           "YOU'RE NOT GETTING AWAY!",
           "I'VE GOT YOU IN MY SIGHTS!",
           "THIS CHASE JUST GOT FUN!",
           "I NEVER LOSE MY PREY!"
        }

            damageTexts.Add(New DamageText With {
           .X = g.X,
           .Y = g.Y - 15,
           .Text = lines(rnd.Next(lines.Length)),
           .Life = 40
            })
        End If

        Dim dx As Integer = targetX - g.X
        Dim dy As Integer = targetY - g.Y
        Dim len As Double = Math.Sqrt(dx * dx + dy * dy)

        If len > 0 Then
            ' dx and dy are Integers, so CInt rounds each unit component to -1, 0 or 1. An offset
            ' of (3, 4) becomes (1, 1), while (10, 1) gives 0.995 and 0.0995 and becomes (1, 0).
            ' The push therefore points in one of eight directions and is not normalized to length
            ' one.
            dx = CInt(dx / len)
            dy = CInt(dy / len)

            ' Apply velocity
            g.VX += dx * 0.3
            g.VY += dy * 0.3
        End If

        ' Cap the max velocity relative to speed
        Dim maxSpeed As Integer = g.Speed
        Dim speed As Double = Math.Sqrt(g.VX * g.VX + g.VY * g.VY)
        ' This is the same cap as in FollowPath: a velocity longer than Speed is rescaled to
        ' exactly Speed in the same direction.
        If speed > maxSpeed Then
            g.VX = g.VX / speed * maxSpeed
            g.VY = g.VY / speed * maxSpeed
        End If

        ' Apply movement using speed multiplier
        g.X += CInt(g.VX * speedMultiplier)
        g.Y += CInt(g.VY * speedMultiplier)

        ' Friction to slow down over time
        g.VX *= 0.9
        ' Keeping 90 percent per call makes this chase decay slightly faster than the 0.92 used
        ' for path following.
        g.VY *= 0.9
    End Sub
    ''' <summary>
    ''' Handles each unordered pair of alive goats once, because j starts at i + 1. An overlapping
    ''' pair spreads infection at once and is pushed one pixel apart, with an extra 0.5 velocity
    ''' each.
    ''' </summary>
    Private Sub HandleGoatCollisions()
        For i As Integer = 0 To goats.Count - 1
            Dim g1 = goats(i)
            If Not g1.Alive Then Continue For

            For j As Integer = i + 1 To goats.Count - 1
                Dim g2 = goats(j)
                If Not g2.Alive Then Continue For

                ' Quick bounding box proximity check before intersecting
                Dim dx = Math.Abs(g1.X - g2.X)
                Dim dy = Math.Abs(g1.Y - g2.Y)
                ' The 30-pixel per-axis test is a cheap filter, so Rect() and IntersectsWith run
                ' only for nearby pairs.
                If dx < 30 AndAlso dy < 30 Then
                    If g1.Rect().IntersectsWith(g2.Rect()) Then

                        ' Infection on contact here is instant, unlike the exposure count in
                        ' InfectionSpread. Once the first test infects g2, the second test is
                        ' false because g1 is infected, so at most one assignment runs.
                        If g1.Infected And Not g2.Infected Then
                            g2.Infected = True
                        End If
                        If Not g1.Infected And g2.Infected Then
                            g1.Infected = True
                        End If

                        ' Bounce both goats back
                        Dim pushX = Math.Sign(g1.X - g2.X)
                        ' The sign of the offset moves g1 away from g2 and g2 the opposite way.
                        ' Goats on exactly the same spot get a push of 0 on both axes and stay
                        ' overlapped.
                        Dim pushY = Math.Sign(g1.Y - g2.Y)
                        g1.X += pushX
                        g1.Y += pushY
                        g2.X -= pushX
                        g2.Y -= pushY

                        ' Apply velocity push
                        g1.VX += pushX * 0.5
                        g1.VY += pushY * 0.5
                        g2.VX -= pushX * 0.5
                        g2.VY -= pushY * 0.5

                        ' Show random angry goat text
                        If rnd.Next(10000) = 0 Then
                            Dim phrases As String() = {
           "Watch it!",
           "Hey! Personal space!",
           "You bumped me!",
           "Move it, wool brain!",
           "Traffic jam!",
           "Excuse you!",
           "Can't you see where you're going?",
           "That was unnecessary!",
           "Back off a bit!",
           "You're in my way!",
           "Seriously?!",
           "Give me some room!",
           "Mind the space!",
           "You're crowding me!",
           "This isn't a stampede!"}

                            ' Integer division places the text at the midpoint between the two
                            ' goats.
                            Dim midX = (g1.X + g2.X) \ 2
                            Dim midY = (g1.Y + g2.Y) \ 2
                            Dim message = phrases(rnd.Next(phrases.Length))
                            damageTexts.Add(New DamageText With {
           .X = midX, .Y = midY, .Text = message, .Life = 35
       })
                        End If
                    End If
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Tries up to 500 random points for a 30 by 30 spot that clears every wall and is reachable
    ''' from the player's tile, and falls back to (200, 200) if every attempt fails. The fallback
    ''' point is not tested against walls or reachability.
    ''' </summary>
    Private Function FindFreeSpot() As Point
        For attempt As Integer = 1 To 500
            ' Because the upper bounds are exclusive, candidates range over X from 50 to 799 and Y
            ' from 50 to 599.
            Dim freeX As Integer = rnd.Next(50, 800)
            Dim freeY As Integer = rnd.Next(50, 600)

            ' Try to create a test rectangle
            Dim testRect As New Rectangle(freeX, freeY, 30, 30)

            ' Check if it intersects any wall
            Dim intersectsWall As Boolean = False
            For Each wall In walls
                If testRect.IntersectsWith(wall.Rect) Then
                    intersectsWall = True
                    Exit For
                End If
            Next

            ' A wall overlap rejects the candidate before any message or pathfinding is spent on
            ' it.
            If intersectsWall Then Continue For ' Try another spot

            ' One in 32 wall-free candidates is accepted without the reachability check, so a
            ' returned spot may not be reachable.
            If rnd.Next(32) = 0 Then
                Dim lines As String() = {"Good enough.", "Close enough!", "Perfect spot... probably.", "I'm not checking this.", "Ship it!"}
                damageTexts.Add(New DamageText With {
        .X = freeX,
        .Y = freeY,
        .Text = lines(rnd.Next(lines.Length)),
        .Life = 40
                    })
                Return New Point(freeX, freeY)
            End If

            ' Check if the path from player position to this point exists
            Dim startTile As New Point(playerX \ TILE, playerY \ TILE)
            Dim endTile As New Point(freeX \ TILE, freeY \ TILE)
            ' Both points become tile indices through integer division by TILE, so reachability is
            ' tested between tiles rather than exact pixels; a non-empty path counts as reachable.
            Dim path = FindPath(startTile, endTile)

            If path.Count > 0 Then
                ' This spot is reachable
                Return New Point(freeX, freeY)
            End If
        Next

        ' Fallback if no valid position found

        damageTexts.Add(New DamageText With {
        .X = 200,
        .Y = 200,
        .Text = "Fine... use the default.",
        .Life = 40})
        Return New Point(200, 200)
    End Function
    ''' <summary>
    ''' Spreads infection gradually. Each alive healthy goat that overlaps an alive infected goat
    ''' gains 1 InfectionTimer per overlapping carrier per call. It turns infected once the count
    ''' exceeds 60, that is on the 61st increment, so two carriers touching one goat double the
    ''' rate.
    ''' </summary>
    Private Sub InfectionSpread()
        For Each carrier In goats.Where(Function(g) g.Infected AndAlso g.Alive)
            ' Both Where filters are lazy. The inner one is re-run for each carrier, so a goat
            ' infected earlier in the pass is no longer a target. The outer one checks Infected as
            ' it advances, so a goat infected during the pass also acts as a carrier if it comes
            ' later in the list.
            For Each target In goats.Where(Function(g) Not g.Infected AndAlso g.Alive)
                If carrier.Rect().IntersectsWith(target.Rect()) Then
                    target.InfectionTimer += 1
                    If target.InfectionTimer > 60 Then
                        target.Infected = True
                        ' Half of the newly infected goats show a panic line at their own
                        ' position.
                        If rnd.Next(2) = 0 Then

                            ' Show confused infected Goat
                            Dim panicMessages As String() = {
           "WAIT... WHAT?!",
           "I FEEL WEIRD!",
           "BRAAAINS?!",
           "THIS IS NOT GOOD",
           "WHY AM I GREEN?!",
           "WHAT IS HAPPENING TO ME?!",
           "I DON'T LIKE THIS!",
           "MY HEAD FEELS FUNNY!",
           "UH... IS THIS NORMAL?!",
           "I THINK I'M CHANGING!",
           "SOMETHING'S VERY WRONG!",
           "I CAN'T CONTROL IT!",
           "WHY DO I FEEL HUNGRY?!",
           "THIS IS GETTING STRANGE!",
           "I NEED HELP... NOW!"
       }

                            Dim chosenMessage = panicMessages(rnd.Next(panicMessages.Length))

                            damageTexts.Add(New DamageText With {
           .X = target.X,
           .Y = target.Y,
           .Text = chosenMessage,
           .Life = 45
       })
                        End If
                    End If
                    ' Runs on every contact, not only when an infection succeeds, so each call in
                    ' which a carrier touches a healthy goat resets the carrier's PanicTimer to
                    ' 120.
                    carrier.PanicTimer = 120
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Advances every bullet and removes those leaving the area from 0 to 900 by 0 to 700. A bullet
    ''' survives its first wall hit by reversing and is removed on the second.
    ''' </summary>
    Private Sub MoveBullets()

        'angry bullet responses when wall collises
        Dim angryPhrases As String() = {
            "Boing!", "Nice try!", "Nope!", "Physics has left the chat!", "That wall had feelings!",
            "Well that escalated quickly!", "I meant to do that!", "Gravity is optional, right?",
            "Task failed successfully!", "Insert dramatic sound effect here!", "Oops... that looked expensive!",
            "Achievement unlocked: Ouch!", "10/10 would not recommend!", "And that's why we can't have nice things!",
            "Next time, maybe don't do that!"
        }

        ' Iterating backwards lets RemoveAt(i) drop the current bullet without shifting any bullet
        ' that has not been visited yet.
        For i As Integer = bullets.Count - 1 To 0 Step -1
            Dim b = bullets(i)
            b.Update(rnd)
            ' DX and DY are scaled by 10 each call, so a boss bullet with a direction of length 2
            ' covers 20 pixels per call.
            b.X = b.X + b.DX * 10
            b.Y = b.Y + b.DY * 10

            If b.X < 0 OrElse b.X > 900 OrElse b.Y < 0 OrElse b.Y > 700 Then
                bullets.RemoveAt(i)
                Continue For
            End If

            ' Check bullet collision with walls
            Dim bulletRect As New Rectangle(b.X, b.Y, 6, 6)
            For Each wall In walls
                ' Walls of Type 99 are excluded from this test, so bullets pass through them.
                If bulletRect.IntersectsWith(wall.Rect) And Not wall.Type = 99 Then
                    If Not b.Bounced Then
                        ' Negating both components sends the bullet straight back along its path
                        ' instead of reflecting it off a single axis.
                        b.DX = -b.DX ' Bounce horizontally
                        b.DY = -b.DY ' Bounce vertically
                        b.Bounced = True

                        If rnd.Next(64) = 0 Then
                            ' Pick a random angry phrase
                            Dim phrase As String = angryPhrases(rnd.Next(angryPhrases.Length))

                            ' Show angry text on screen
                            damageTexts.Add(New DamageText With {
                                .X = b.X,
                                .Y = b.Y,
                                .Text = phrase,
                                .Life = 45
                            })
                        End If

                    Else
                        ' The second wall hit removes the bullet, and Exit For then leaves the
                        ' wall loop so the removed bullet is not tested again.
                        bullets.RemoveAt(i) ' Bounce limit reached
                    End If

                    Exit For
                End If
            Next

        Next

    End Sub
    ''' <summary>
    ''' Estimates grid distance as Manhattan distance; for example, (2, 3) to (5, 7) gives 3 + 4 =
    ''' 7. With a 1 in 20000 chance per call, a message appears and the estimate shifts by Next(-3,
    ''' 6), a value from -3 to 5.
    ''' </summary>
    Private Function Heuristic(a As Point, b As Point) As Integer
        Dim dx = Math.Abs(a.X - b.X)
        Dim dy = Math.Abs(a.Y - b.Y)

        Dim baseDistance As Integer = dx + dy

        ' Goat getting puzzled sometimes
        If rnd.Next(20000) = 0 Then

            Dim confusionMessages As String() = {
        "AI got distracted by a butterfly 🦋",
        "Pathfinding stopped for coffee ☕",
        "GPS signal lost 📡",
        "AI is questioning its life choices 🤔",
        "Oops, wrong turn!",
        "Recalculating... forever 🔄",
        "Brain.exe has stopped working 💻",
        "AI took a snack break 🍪",
        "Loading motivation... 0% 😴",
        "I swear this made sense a second ago!",
        "Error 404: Direction not found ❌",
        "AI is buffering... please wait ⏳",
        "Shortcut detected... probably a trap 🪤",
        "Who put that wall there?! 🧱",
        "Autopilot has left the building ✈️"
    }

            Dim chosen As String = confusionMessages(rnd.Next(confusionMessages.Length))

            damageTexts.Add(New DamageText With {
        .X = a.X,
        .Y = a.Y,
        .Text = chosen,
        .Life = 45
    })

            baseDistance += rnd.Next(-3, 6)
            ' distance sometimes longer AI to simulate thinking trouble
        End If
        Return baseDistance

    End Function
End Class
