' Draws every frame of the game window and runs the start-menu actions. OnPaint either draws the
' start screen (title, one subtitle, the menu and the high-score line) or layers the game scene in
' a fixed order, so each later call paints over the earlier ones. Animation comes from the shared
' worldTime counter, and fields such as DrawUIRND, shopRND, minimapRND, powerupRND and portalsRND
' pick which fixed joke or label to show. Several counters (eclipse, joke, mission) drop by one
' per paint, so their lengths are counted in paints, not seconds. SetupMenu wires StartGame,
' ShowOptions and QuitGame into the menu, and StartGame sets gameStarted, which switches OnPaint
' from the start screen to the game scene.
Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Draws each bullet at its top-left (X, Y). Banana bullets go to DrawBanana; any other bullet
    ''' is a gold 10x4 body with a tip and a muzzle flash.
    ''' </summary>
    Private Sub DrawBullets(g As Graphics)

        For Each b In bullets

            If b.IsBanana Then
                DrawBanana(g, b.X, b.Y)

            Else
                ' Draw a tiny detailed gatling bullet
                Dim bulletRect As New Rectangle(b.X, b.Y + 2, 10, 4) ' small thin rectangle

                ' Main bullet body
                g.FillRectangle(Brushes.Gold, bulletRect)

                ' Small googly eyes
                Dim bulletX As Integer = b.X
                Dim bulletY As Integer = b.Y
                ' The face appears only when the roll gives 0, about once in 120 draws for each
                ' bullet, so it flickers on for single frames.
                If rnd.Next(120) = 0 Then
                    g.FillEllipse(Brushes.Blue, bulletX + 2, bulletY + 2, 2, 2)  ' left eye
                    g.FillEllipse(Brushes.Blue, bulletX + 5, bulletY + 2, 2, 2)  ' right eye
                    g.FillEllipse(Brushes.Black, bulletX + 2, bulletY + 2, 1, 1)
                    g.FillEllipse(Brushes.Black, bulletX + 5, bulletY + 2, 1, 1)
                    g.FillEllipse(Brushes.Black, bulletX + 4, bulletY + 4, 2, 2)   ' mouth smile
                End If

                ' Tiny pointed tip
                Dim tip() As Point = {
                    New Point(bulletX + 10, bulletY + 2),
                    New Point(bulletX + 14, bulletY + 4),
                    New Point(bulletX + 10, bulletY + 6)
                }
                ' The tip reaches from X+10 to X+14, past the body's right edge, so bullets read
                ' as pointing right whatever way they travel.
                g.FillPolygon(Brushes.Gold, tip)
                g.DrawRectangle(Pens.Black, bulletRect)

                ' Very small muzzle flash
                Using flash As New SolidBrush(Color.FromArgb(120, Color.Yellow))
                    ' The flash spans X-4 to X+2, so it overlaps the tail of the body by 2 px.
                    g.FillEllipse(flash, bulletX - 4, bulletY + 2, 6, 4)
                End Using
            End If
        Next

    End Sub
    ''' <summary>
    ''' Draws each explosion centred on (X, Y) and sized by Size, as either confetti or a cartoon
    ''' blast.
    ''' </summary>
    Private Sub DrawExplosions(g As Graphics)
        For Each e In explosions

            If e.IsPartyExplosion Then
                ' confetti explosion
                ' The burst is centered on (X, Y). For example, Size 30 at X 100 spans 85 to 115.
                g.FillEllipse(Brushes.OrangeRed, e.X - e.Size \ 2, e.Y - e.Size \ 2, e.Size, e.Size)

                ' draw confetti pieces
                For Each p In confetti
                    ' A new colour is rolled for every piece on every frame, with each channel
                    ' from 50 to 255, so the confetti shimmers and is never near-black.
                    Dim col As Color = Color.FromArgb(rnd.Next(50, 256), rnd.Next(50, 256), rnd.Next(50, 256))
                    Using b As New SolidBrush(col)
                        g.FillEllipse(b, p.X, p.Y, 3, 3)
                    End Using
                Next

                ' move confetti downward slightly; the pieces are shared, so only the first party
                ' explosion moves them
                If e Is explosions.Find(Function(x) x.IsPartyExplosion) Then
                    ' Each frame the first party explosion draws, every shared confetti point
                    ' moves down by 1 px.
                    For i = 0 To confetti.Count - 1
                        confetti(i) = New Point(confetti(i).X, confetti(i).Y + 1)
                    Next
                End If
            Else
                ' REAL CARTOON EXPLOSION
                Dim centerX As Single = e.X
                Dim centerY As Single = e.Y
                ' Size is used as the blast diameter, so half is its radius; with Size 40, half is
                ' 20.
                Dim radius As Single = e.Size
                Dim half As Single = radius / 2

                ' 1. Bright outer blast ring (like a cartoony shockwave)
                Using ring As New Pen(Color.FromArgb(200, Color.Orange), 3)
                    g.DrawEllipse(ring, centerX - half, centerY - half, radius, radius)
                End Using

                ' 2. Smokey inner cloud
                Using cloud As New SolidBrush(Color.FromArgb(180, Color.OrangeRed))
                    ' The cloud is 0.7 of the diameter, centred; with Size 40 it is 28 px wide,
                    ' from X-14 to X+14.
                    g.FillEllipse(cloud, centerX - half * 0.7F, centerY - half * 0.7F,
                                  radius * 0.7F, radius * 0.7F)
                End Using

                ' 3. Bright core flash
                Using core As New SolidBrush(Color.FromArgb(200, Color.Yellow))
                    ' The core is 0.3 of the diameter; with Size 40 it is 12 px wide, from X-6 to
                    ' X+6.
                    g.FillEllipse(core, centerX - half * 0.3F, centerY - half * 0.3F,
                                  radius * 0.3F, radius * 0.3F)
                End Using

                ' 4. Sparks
                For i = 1 To 6
                    ' Random.Next excludes its upper bound, so with half 20 the offsets run from
                    ' -20 to 19. When half rounds to 0, as at Size 1, Next(0, 0) gives 0 and every
                    ' spark sits on the centre.
                    Dim sx = centerX + rnd.Next(-CInt(half), CInt(half))
                    Dim sy = centerY + rnd.Next(-CInt(half), CInt(half))
                    ' Spark sizes run from 2 to 5 px, because the upper bound 6 is excluded.
                    Dim sparkSize = rnd.Next(2, 6)
                    g.FillEllipse(Brushes.OrangeRed, sx, sy, sparkSize, sparkSize)
                Next

                ' 5. Outer glowing smoke ring
                Dim smokeRadius = radius * 1.2F
                ' The smoke ring is 1.2 times the diameter, so with Size 40 it is 48 px wide and
                ' reaches 4 px past the orange ring.
                Using smoke As New Pen(Color.FromArgb(120, Color.Yellow), 2)
                    g.DrawEllipse(smoke, centerX - smokeRadius / 2, centerY - smokeRadius / 2,
                                  smokeRadius, smokeRadius)
                End Using
            End If
        Next
    End Sub

    ''' <summary>
    ''' Draws each powerup as a shadow, a body coloured by Type, a pulsing dark glow and, on some
    ''' frames, a pair of eyes.
    ''' </summary>
    Private Sub DrawPowerups(g As Graphics)
        For Each p In powerups
            Dim r = p.Rect()

            ' floating animation
            Dim yOffset As Integer = CInt(Math.Sin(worldTime / 12) * 3)
            ' Sin(worldTime / 12) * 3 moves the box between -3 and +3 px. All powerups share
            ' worldTime, so they bob in step, once every 75 ticks or so.
            r.Y += yOffset

            ' shadow under the powerup
            Using sh As New SolidBrush(Color.FromArgb(80, Color.Black))
                ' The shadow is 4 px larger than the box on each side and is drawn first, so the
                ' body covers its middle.
                g.FillEllipse(sh, r.X - 4, r.Y - 4, r.Width + 8, r.Height + 8)
            End Using

            ' MAIN POWERUP BODY + DETAILS
            Select Case p.Type
                ' The fixed detail offsets are centred on (8, 8), so the crosses, bolts and eyes
                ' line up with the body only when Rect() is about 16 px. A Type outside 0 to 9
                ' draws only the shadow and glow.
                Case 0 ' Health
                    g.FillEllipse(Brushes.Green, r)
                    g.DrawEllipse(Pens.Black, r)
                    ' cute white cross
                    g.FillRectangle(Brushes.White, r.X + 6, r.Y + 2, 4, 12)
                    g.FillRectangle(Brushes.White, r.X + 2, r.Y + 6, 12, 4)

                Case 1 ' Banana
                    g.FillEllipse(Brushes.YellowGreen, r)
                    g.DrawEllipse(Pens.Black, r)
                    ' The black triangle points right, from the left edge at X+4 to a tip at X+12
                    ' in the middle.
                    Dim face() As Point = {New Point(r.X + 4, r.Y + 4), New Point(r.X + 12, r.Y + 8), New Point(r.X + 4, r.Y + 12)}
                    g.FillPolygon(Brushes.Black, face)

                Case 2 ' Rapid Fire
                    g.FillEllipse(Brushes.Cyan, r)
                    g.DrawEllipse(Pens.Black, r)
                    g.DrawEllipse(New Pen(Color.White, 2), r.X + 3, r.Y + 3, r.Width - 6, r.Height - 6)

                Case 3 ' Homing
                    g.FillEllipse(Brushes.Purple, r)
                    g.DrawEllipse(Pens.Black, r)
                    g.DrawEllipse(New Pen(Color.White), r.X + 4, r.Y + 4, r.Width - 8, r.Height - 8)

                Case 4 ' Minigun

                    g.FillEllipse(Brushes.Red, r)
                    g.DrawEllipse(Pens.Black, r)

                    ' lightning bolt
                    Dim bolt() As Point = {
                        New Point(r.X + 8, r.Y + 2),
                        New Point(r.X + 4, r.Y + 10),
                        New Point(r.X + 10, r.Y + 10),
                        New Point(r.X + 6, r.Y + 14)
                    }
                    ' The four points form a zig-zag from the top at Y+2 down to Y+14.
                    g.FillPolygon(Brushes.Yellow, bolt)
                Case 5 ' Scope
                    g.FillEllipse(Brushes.LightBlue, r)
                    g.DrawEllipse(Pens.Black, r)
                    ' thin crosshair
                    g.DrawLine(Pens.White, r.X + 8, r.Y + 2, r.X + 8, r.Y + 14)
                    ' Together with the vertical line, this forms a cross through (8, 8) that
                    ' stops 2 px inside a 16 px box.
                    g.DrawLine(Pens.White, r.X + 2, r.Y + 8, r.X + 14, r.Y + 8)

                Case 6 ' Shotgun
                    g.FillEllipse(Brushes.SaddleBrown, r)
                    g.DrawEllipse(Pens.Black, r)
                Case 7
                    g.FillEllipse(Brushes.Gold, r)
                    g.DrawEllipse(Pens.Black, r)
                Case 8 ' Rocket Launcher
                    g.FillEllipse(Brushes.MediumAquamarine, r)
                    g.DrawEllipse(Pens.Black, r)
                Case 9 ' AK
                    g.FillEllipse(Brushes.DarkBlue, r)
                    g.DrawEllipse(Pens.Black, r)
            End Select

            ' GLOWING AURA OUTSIDE
            Dim glow = 4 + Math.Sin(worldTime / 10) * 2
            ' glow swings from 2 to 6 px, so the translucent black ellipse drawn over the body
            ' grows and shrinks around it.
            Dim gx As Single = r.X - glow
            Dim gy As Single = r.Y - glow
            Dim gw As Single = r.Width + glow * 2
            Dim gh As Single = r.Height + glow * 2
            Using glowBrush As New SolidBrush(Color.FromArgb(60, Color.Black))
                g.FillEllipse(glowBrush, gx, gy, gw, gh)
            End Using
            ' One shared value decides this, so on a given frame either every powerup has eyes or
            ' none does.
            If powerupRND = 0 Then
                ' blinking eyes

                ' left eye
                g.FillEllipse(Brushes.White, r.X + 4, r.Y + 5, 4, 4)
                g.FillEllipse(Brushes.Black, r.X + 5, r.Y + 6, 2, 2)

                ' right eye
                g.FillEllipse(Brushes.White, r.X + 10, r.Y + 5, 4, 4)
                g.FillEllipse(Brushes.Black, r.X + 11, r.Y + 6, 2, 2)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Draws the HUD in the top-left corner: a dark panel with four text rows 24 px apart, plus a
    ''' taunt row when health is low.
    ''' </summary>
    Private Sub DrawUI(g As Graphics)
        ' Background panel for HUD
        Dim panelRect As New Rectangle(10, 0, 190, 140)

        ' Alpha 160 of 255 keeps the scene faintly visible through the panel.
        Using panelBrush As New SolidBrush(Color.FromArgb(160, 0, 0, 0))
            g.FillRectangle(panelBrush, panelRect)
        End Using

        ' Border around the panel
        g.DrawRectangle(Pens.White, panelRect)

        ' HUD text
        g.DrawString($"Score: {score}", uiFont, Brushes.White, 20, 10)
        g.DrawString($"Level: {level}", uiFont, Brushes.White, 20, 34)
        g.DrawString($"High Score: {highScore}", uiFont, Brushes.White, 20, 58)
        g.DrawString($"Health: {playerHealth}", uiFont, Brushes.White, 20, 82)
        ' The taunt shows at 25 or below, zero and negative health included. The text at y 106
        ' still falls inside the 140 px panel.
        If playerHealth <= 25 Then

            Dim warnings() As String = {
                "Maybe try NOT getting hit?",
                "You okay bro?",
                "Skill issue detected.",
                "Press F to pay respects.",
                "This is embarrassing."
            }
            ' DrawUIRND must be 0 to 4 to index the five taunts, and it stays on one line until
            ' that field changes.
            Dim warningText = warnings(DrawUIRND)

            g.DrawString(warningText, smallFont, Brushes.Yellow, 20, 106)
        End If

    End Sub

    ''' <summary>
    ''' Draws the shop overlay, a 500x440 box at (200, 100) with a title, two rows, a prompt and a
    ''' joke line. OnPaint calls this last and returns, so the shop sits on top of the scene.
    ''' </summary>
    Private Sub DrawShop(g As Graphics)
        'find border and set up
        Dim shopRect As New Rectangle(200, 100, 500, 440)
        Using b As New SolidBrush(Color.FromArgb(220, 0, 0, 0))
            g.FillRectangle(b, shopRect)
        End Using
        g.DrawRectangle(New Pen(Color.White, 2), shopRect)
        'draw title
        g.DrawString("UPGRADE SHOP", uiTitleFont, Brushes.Gold, 320, 120)
        'draw items
        DrawShopItem(g, 1, "+200 Health", 500, 220)
        ' Arguments are key, label, price, then text y; the row for key 1 spans y 215 to 255, and
        ' this one spans 265 to 305, leaving a 10 px gap.
        DrawShopItem(g, 2, "Rapid Fire", 600, 270)
        g.DrawString("Press ENTER to continue", uiFont, Brushes.LightGray, 320, 420)

        Dim shopjokes() As String = {
            "No refunds. Ever.",
            "If you die, that's a skill issue.",
            "Everything is overpriced. You're welcome.",
            "Buy something, I have rent to pay.",
            "Best upgrades in town!* (*only shop in town)"
        }
        ' shopRND must be 0 to 4 for the five jokes.
        Dim shopText As String = shopjokes(shopRND)
        g.DrawString(shopText, uiFont, Brushes.LightGreen, 260, 380)

    End Sub

    ''' <summary>
    ''' Draws the minimap at one tenth of world scale, shifted 210 px right. A goat at (1500, 800)
    ''' lands at (360, 80).
    ''' </summary>
    Private Sub DrawMiniMap(g As Graphics)
        Dim mapScale As Double = 0.1
        'actually draw red enemy dots

        For i = 0 To goats.Count - 1
            ' The loop runs by index, not For Each, so i can be compared with minimapRND; dead
            ' goats are skipped but still use up an index.
            Dim g0 = goats(i)
            If g0.Alive Then
                Dim mapX As Single = g0.X * mapScale + 210
                Dim mapY As Single = g0.Y * mapScale
                ' Goat 99 (black dot)
                If i = minimapRND Then
                    ' Only the living goat whose index equals minimapRND gets the 6x6 black dot;
                    ' if that goat is dead or the index is out of range, every dot is red.
                    g.FillRectangle(Brushes.Black, mapX, mapY, 6, 6)   ' bigger black dot
                Else
                    ' Normal red dot
                    g.FillRectangle(Brushes.Red, mapX, mapY, 3, 3)
                End If
            End If
        Next
        'draw player blue dot
        Dim px As Single = playerX * mapScale + 210
        Dim py As Single = playerY * mapScale
        g.FillRectangle(Brushes.Blue, px, py, 3, 3)
        'gray rectangles overlayed
        For Each w In walls
            ' Walls are drawn after the dots, so any dot that lies over a wall is hidden under
            ' gray.
            Dim wx As Single = w.Rect.X * mapScale + 210
            Dim wy As Single = w.Rect.Y * mapScale
            Dim ww As Single = w.Rect.Width * mapScale
            Dim wh As Single = w.Rect.Height * mapScale
            g.FillRectangle(Brushes.Gray, wx, wy, ww, wh)
        Next

    End Sub
    ''' <summary>
    ''' Draws one shop row: a 380x40 box with the key, name and price. It adds a lime border when
    ''' the score covers the price, and a white highlight under the mouse.
    ''' </summary>
    Private Sub DrawShopItem(g As Graphics, key As Integer, name As String, price As Integer, y As Integer)
        ' The row starts 5 px above the text baseline y and is 40 high.
        Dim itemRect As New Rectangle(260, y - 5, 380, 40)
        Using b As New SolidBrush(Color.FromArgb(100, 50, 50, 50))
            g.FillRectangle(b, itemRect)
        End Using
        g.DrawRectangle(Pens.White, itemRect)

        g.DrawString($"{key} - {name}", uiFont, Brushes.White, 270, y)
        g.DrawString($"{price} score", uiFont, Brushes.Yellow, 500, y)

        ' draw border if we can afford it
        If Not score < price Then
            g.DrawRectangle(New Pen(Color.Lime, 2), itemRect)
        End If
        ' Control.MousePosition is in screen coordinates, so PointToClient turns it into form
        ' coordinates before testing against the row box.
        Dim hover As Boolean = itemRect.Contains(PointToClient(Control.MousePosition))
        If hover Then

            ' highlight box
            Dim hoverCol As Color = Color.FromArgb(80, Color.White)
            ' Alpha 80 white brightens the row, and it is drawn over the text and borders already
            ' painted.
            g.FillRectangle(New SolidBrush(hoverCol), itemRect)

            '  hover label
            If score < price Then
                Dim rejectLines() As String = {
                    "Maybe come back with money.",
                    "Nice try, broke hero.",
                    "Window shopping detected.",
                    "Have you tried NOT being poor?",
                    "The goats believe in you. Your wallet doesn't."
                }
                ' The reject line is picked with a new Random on every paint.
                Dim newRND As New Random()
                Dim rejectText = rejectLines(newRND.Next(rejectLines.Length))
                ' The line sits 22 px under the name, still inside the row, which ends at y+35.
                g.DrawString(rejectText, uiFont, Brushes.Orange, 270, y + 22)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Draws each damage text in gray, first pulling it left so that its measured right edge is no
    ''' further right than x 880.
    ''' </summary>
    Private Sub DrawDamageText(g As Graphics)
        For Each t In damageTexts

            Dim textWidth As Integer
            Using tmpG As Graphics = Me.CreateGraphics()
                ' Width is measured with smallFont, the same font DrawString uses below, so the
                ' clamp matches what is drawn.
                textWidth = CInt(tmpG.MeasureString(t.Text, smallFont).Width)
            End Using

            ' A text 60 px wide at X 850 would end at 910, so X becomes 820.
            If t.X + textWidth > 880 Then
                t.X = 880 - textWidth
            End If

            g.DrawString(t.Text, smallFont, Brushes.SlateGray, t.X, t.Y)
        Next
    End Sub

    ''' <summary>
    ''' Tints the whole window black, faintly pulsing, with a rare darker eclipse and banner.
    ''' </summary>
    Private Sub DrawDarkness(g As Graphics)
        ' (Sin + 1) * 4 gives an alpha of 0 to 8 that rises and falls over about 3,140 ticks of
        ' worldTime.
        Dim t As Integer = CInt((Math.Sin(worldTime / 500) + 1) * 4)
        ' Static locals keep their values between calls, so the eclipse timer and its Random last
        ' across frames.
        Static eclipseTimer As Integer
        Static rndEclips As New Random()
        ' A new eclipse can start only when none is running, at a 1 in 4000 chance per paint.
        If eclipseTimer <= 0 AndAlso rndEclips.Next(4000) = 1 Then
            eclipseTimer = 120 ' lasts 2 seconds at 60 FPS
        End If
        If eclipseTimer > 0 Then
            ' The eclipse adds 40 to the alpha for as long as the timer runs, which darkens the
            ' overlay.
            t += 40
            eclipseTimer -= 1
        End If
        ' Math.Min holds the alpha at 400 or less; with the values above t never goes past 48.
        Using b As New SolidBrush(Color.FromArgb(Math.Min(t, 400), 0, 0, 0))
            g.FillRectangle(b, 0, 0, Width, Height)
        End Using
        If eclipseTimer > 0 Then
            ' The banner is drawn after the overlay in the same frames, so it is not darkened by
            ' it.
            g.DrawString("GOATS BLOCKED THE SUN!", uiFont, Brushes.DarkOrange, Width \ 2 - 120, 40)
        End If
    End Sub
    ''' <summary>
    ''' Draws each portal as a 40 px disc with a purple ring, a coral ring 1 px outside it and a
    ''' coral fill 1 px inside, plus an optional name above.
    ''' </summary>
    Private Sub DrawPortals(g As Graphics)
        Dim portalName() As String = {
            "Goat Dimension", "Totally Safe Portal", "Probably Not Explosive", "Goat HQ", "Do Not Enter (Seriously)", "Mystery Goat Tunnel", "Portal To Bad Decisions", "Goat Party Inside"}
        For Each p In portals
            g.DrawEllipse(Pens.Purple, p.X, p.Y, 40, 40)
            g.DrawEllipse(Pens.Coral, p.X - 1, p.Y - 1, 42, 42)
            g.FillEllipse(Brushes.LightCoral, p.X + 1, p.Y + 1, 38, 38)
            ' Names show only while portalsRND is below 15. Every portal shares portalsRND2, which
            ' must be 0 to 7, so all of them show the same name.
            If portalsRND < 15 Then
                Dim portalText = portalName(portalsRND2)
                ' The label starts 20 px left of the portal and 18 px above it, so it sits roughly
                ' centred over the disc.
                g.DrawString(portalText, smallFont, Brushes.MediumPurple, p.X - 20, p.Y - 18)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Draws each particle as a 3x3 square, mostly orange.
    ''' </summary>
    Private Sub DrawParticles(g As Graphics)
        Dim colrand As New Random()
        For Each p In particles

            Dim fx As Single = CSng(p.X)
            Dim fy As Single = CSng(p.Y)

            'orange base color in case the random pick below doesn't happen

            Dim finalBrush As Brush = Brushes.Orange

            ' Each particle has a 1 in 10 chance each frame to get one of the four pastel brushes,
            ' picked evenly.
            If colrand.Next(100) < 10 Then
                Dim particleColors() As Brush = {
                    Brushes.White, Brushes.Pink, Brushes.LightYellow, Brushes.LightGreen}
                finalBrush = particleColors(colrand.Next(particleColors.Length))
            End If

            ' Draw small rectangle particles for extra chaos
            g.FillRectangle(finalBrush, fx, fy, 3, 3)
        Next
    End Sub

    ''' <summary>
    ''' Draws each grenade as a round body of side grenadesize at (X, Y), with tape lines, a cap, a
    ''' pin and a blinking light.
    ''' </summary>
    Private Sub DrawGrenades(g As Graphics)
        For Each gr In grenades
            'draw grenade wrapped in tape
            Dim gxf As Single = gr.X
            Dim gyf As Single = gr.Y
            Dim s As Integer = grenadesize      'core 12x12 body
            Dim bodyRectF As New RectangleF(gxf, gyf, s, s)
            g.FillEllipse(Brushes.DarkOliveGreen, bodyRectF)         'dark green body

            'draw pieces of black tape
            g.DrawEllipse(Pens.Black, bodyRectF)    'draw body outline
            ' The tape lines sit at fixed offsets of 3, 6 and 9 across and 4 and 8 down, so they
            ' fit a 12 px body.
            g.DrawLine(Pens.Black, gxf + 3, gyf + 2, gxf + 3, gyf + s - 2)  'vert tape1
            g.DrawLine(Pens.Black, gxf + 6, gyf + 2, gxf + 6, gyf + s - 2)  'vert tape2
            g.DrawLine(Pens.Black, gxf + 9, gyf + 2, gxf + 9, gyf + s - 2)  'vert tape3
            g.DrawLine(Pens.Black, gxf + 2, gyf + 4, gxf + s - 2, gyf + 4)  'horz tape1
            g.DrawLine(Pens.Black, gxf + 2, gyf + 8, gxf + s - 2, gyf + 8)  'horz tape2

            'draw grey top
            g.FillRectangle(Brushes.DarkGray, gxf + 3, gyf - 3, 6, 4)       'grey top
            g.DrawRectangle(Pens.Black, gxf + 3, gyf - 3, 6, 4)             'outline
            g.DrawEllipse(Pens.Silver, gxf + 5, gyf - 6, 4, 4)              'pin

            'draw flashing red light
            If (worldTime Mod 20) < 10 Then
                ' The light is on while worldTime Mod 20 is 0 to 9 and off for the next 10; at 45,
                ' 45 Mod 20 is 5, so it shows.
                g.FillEllipse(Brushes.Red, gxf + 5, gyf - 5, 3, 3)          'flash led when worldTime%20 fist half.
            End If
        Next

    End Sub

    ''' <summary>
    ''' Paints one frame. Call order is layer order, and each draw covers what came before it.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim g As Graphics = e.Graphics

        If Not gameStarted Then
            DrawStartScreen(g)
            ' Before the game starts, only the start screen is drawn; no game layer or timer runs.
            Return
        End If

        ' The shake runs before any world drawing, so whatever it does to g applies to every layer
        ' below.
        ApplyScreenShake(g)

        DrawPlayer(g)
        DrawWalls(g)
        DrawGoats(g)
        DrawBullets(g)
        DrawExplosions(g)
        DrawPowerups(g)
        DrawUI(g)
        DrawMiniMap(g)
        DrawGrenades(g)
        DrawDamageText(g)
        ' The darkness goes over the player, goats, HUD and minimap, but under the portals, rescue
        ' zone, shop, particles and banners drawn after it.
        DrawDarkness(g)
        DrawPortals(g)

        g.FillRectangle(Brushes.Gold, rescueZone)

        ' keep shop drawing
        If shopOpen Then
            DrawShop(g)
            ' Returning here skips particles, jokes and mission text, so jokeCooldown and
            ' missionTimer do not count down while the shop is open.
            Return
        End If
        DrawParticles(g)
        Static rndd As New Random()
        ' These statics last across paints, so a chosen joke stays on screen until its cooldown
        ' runs out.
        Static jokeCooldown As Integer
        Static jokeText As String
        ' A new joke can start only when none is showing, at a 1 in 2000 chance per paint.
        If jokeCooldown <= 0 AndAlso rndd.Next(2000) = 1 Then

            Dim jokes() As String = {
                "The goats are plotting.",
                "Developer forgot to remove this.",
                "This game contains 100% real goats.",
                "Did you remember to blink?",
                "Achievement Unlocked: Existing",
                "Warning: Goat Intelligence Rising",
                "Tip: Don't explode."
            }

            jokeText = jokes(rndd.Next(jokes.Length))
            jokeCooldown = 180 ' How long 3 seconds at 60 FPS
        End If

        ' Draw joke if active
        If jokeCooldown > 0 Then
            g.DrawString(jokeText, uiFont, Brushes.DarkCyan, Me.Width \ 2 - 120, 60)
            ' The cooldown drops once per paint, so 180 means 180 frames on screen.
            jokeCooldown -= 1
        End If

        ' MISSION TEXT COOLDOWN
        If missionTimer > 0 Then
            g.DrawString(currentMissionText, uiFont, Brushes.DarkGoldenrod, Me.Width \ 2 - 150, 80)
            ' missionTimer counts down here by one per paint, so StartGame's 240 means 240 frames.
            missionTimer -= 1
        End If

    End Sub
    ''' <summary>
    ''' Runs from the menu. It sets gameStarted so the next paint draws the game scene, picks a
    ''' mission banner and then builds the level.
    ''' </summary>
    Private Sub StartGame()
        gameStarted = True

        '  show mission text when starting
        Dim rndd As New Random()
        Dim missions() As String = {
            "Mission: Survive the goat uprising",
            "Mission: Try not to explode",
            "Mission: Rescue the goats (they disagree)",
            "Mission: Don't press random buttons",
            "Mission: Contain the goat chaos",
            "Mission: Pretend you know what you're doing",
            "Mission: Avoid becoming goat food",
            "Mission: Stop the goat apocalypse",
            "Mission: Herd the unherdable",
            "Mission: Fix what you definitely broke",
            "Mission: Escape the goat dimension",
            "Mission: Collect all the questionable decisions",
            "Mission: Outsmart the smartest goat",
            "Mission: Keep the barn standing (optional)",
            "Mission: Survive your own strategy",
            "Mission: Negotiate with the goat council",
            "Mission: Prevent total nonsense (good luck)",
            "Mission: Make it look intentional"
        }

        ' Each of the 18 missions is equally likely.
        currentMissionText = missions(rndd.Next(missions.Length))
        missionTimer = 240 ' lasts 4 seconds (60 FPS × 4)

        ' SpawnLevel runs after the mission text is set, so that text is ready before the level is
        ' built.
        SpawnLevel()
    End Sub

    ''' <summary>
    ''' Shows one of ten joke lines, picked at random, in a modal message box; no setting is
    ''' changed.
    ''' </summary>
    Private Sub ShowOptions()
        Dim rndd As New Random()
        Dim jokes() As String = {
            "Options coming soon.",
            "Options are still in beta.",
            "Options were eaten by a goat.",
            "Options DLC required.",
            "Options are on vacation.",
            "Options crashed. Please blame the goats.",
            "Options are hiding.",
            "Options are still loading... since 1998.",
            "Options will arrive in the next universe update.",
            "Options not found. Did you check under the goats?"
        }

        Dim chosen As String = jokes(rndd.Next(jokes.Length))
        MessageBox.Show(chosen, "Options")
    End Sub

    ''' <summary>
    ''' Asks for confirmation with a random joke; only Yes ends the application, and No just
    ''' returns.
    ''' </summary>
    Private Sub QuitGame()
        Dim rndd As New Random()
        Dim jokes() As String = {
            "Are you sure you want to abandon the goats?",
            "Quit game? The goats will remember this.",
            "Leaving already? The goats just got warmed up.",
            "Quit? But the goats worked so hard today.",
            "Warning: Quitting may anger the Goat Council.",
            "Are you sure? Goat chaos awaits."
        }

        Dim message As String = jokes(rndd.Next(jokes.Length))
        Dim d As DialogResult = MessageBox.Show(message, "Quit Game", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If d = DialogResult.Yes Then
            Application.Exit()
        End If
    End Sub

    ''' <summary>
    ''' Builds the main menu: Start Game, Options and Quit always, in that order, and sometimes a
    ''' fourth joke entry.
    ''' </summary>
    Private Sub SetupMenu()
        Dim items As New List(Of MenuItem) From {
            New MenuItem("Start Game", AddressOf StartGame),
            New MenuItem("Options", AddressOf ShowOptions),
            New MenuItem("Quit", AddressOf QuitGame)
        }
        Dim rndd As New Random()
        ' The extra joke entry appears with a chance of 40 in 100 each time the menu is built.
        If rndd.Next(100) < 40 Then
            Dim extraNames() As String = {
                "Pet The Goat", "Summon Goat Council", "Free Banana", "Enable Goat Mode", "Press For Chaos"}

            Dim extraName As String = extraNames(rndd.Next(extraNames.Length))
            ' The lambda captures extraName, so the box shows the same label the entry displays.
            items.Add(New MenuItem(extraName, Sub() MessageBox.Show(extraName)))

        End If
        ' A new menu replaces the old one on each call, so the extra entry can appear or vanish
        ' between builds.
        mainMenu = New Menu99(items, menuFont)
    End Sub
    ''' <summary>
    ''' Draws the title, a subtitle, the menu and the high-score line centred at y 100, 160, 250 and
    ''' 450.
    ''' </summary>
    Private Sub DrawStartScreen(g As Graphics)
        ' Draw Game Title
        DrawCentered(g, "EXPLODING GOAT RESCUE", titleFont, 100)

        ' Pick One random joke once menu is shown
        Static rndd As New Random()
        Static subtitle As String = ""
        Static subtitleChosen As Boolean = False

        ' The statics keep the choice for the whole run, so the subtitle is picked on the first
        ' draw and stays the same on later repaints.
        If Not subtitleChosen Then
            Dim subtitles() As String = {
                "Now With 300% More Goats",
                "Probably Safe",
                "Winner of 0 Awards",
                "Made With Questionable Decisions",
                "Based On A True Goat Story",
                "Please Do Not Try This At Home",
                "Farm Chaos Simulator",
                "The Goats Are Winning"
            }
            subtitle = subtitles(rndd.Next(subtitles.Length))
            subtitleChosen = True
        End If

        ' Joke display
        DrawCentered(g, subtitle, smallFont, 160)

        ' Draw game menu + game logic
        mainMenu.Draw(g, ClientSize.Width, 250)

        ' Draw high score at bottom (reserved for later)
        DrawCentered(g, highScoreText, smallFont, 450)
    End Sub
    ''' <summary>
    ''' Centres text across the client area at a fixed y; with a client width of 900 and a text
    ''' width of 300, x is 300.
    ''' </summary>
    Private Sub DrawCentered(g As Graphics, text As String, font As Font, y As Integer)
        Dim sz = g.MeasureString(text, font)
        ' Text wider than the client area gives a negative x, and it is cut off equally on both
        ' sides.
        Dim x As Single = (ClientSize.Width - sz.Width) / 2
        ' The text is always black, whatever colour is behind it.
        g.DrawString(text, font, Brushes.Black, x, y)
    End Sub
End Class
