' One test for each thing a player does, through the form as a player drives it.
Public Class TetriskTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own form, shown in the
    ''' constructor and disposed after.
    ''' </summary>
    Private ReadOnly f As New Tetrisk()

    Public Sub New()
        ' Couleur opens the brick images by bare file name, which resolves against the working
        ' folder.
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        f.Show()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        f.Dispose()
    End Sub

    Private ReadOnly Property Bouton As Button
        Get
            Return CType(Champ(f, "Button1"), Button)
        End Get
    End Property

    Private ReadOnly Property Minuteur As Timer
        Get
            Return CType(Champ(f, "Timer1"), Timer)
        End Get
    End Property

    Private ReadOnly Property Etat As String
        Get
            Return CType(Champ(f, "ToolStripStatusLabel1"), ToolStripStatusLabel).Text
        End Get
    End Property

    Private ReadOnly Property Puits As puits
        Get
            Return CType(Champ(f, "monPuits"), puits)
        End Get
    End Property

    Private ReadOnly Property Chute As piece
        Get
            Return CType(Champ(Puits, "maPiece"), piece)
        End Get
    End Property

    ' Clicks the button; the timer is held back so that only the test's ticks move the piece.
    Private Sub Demarre()
        Bouton.PerformClick()
        ' Six hundred thousand milliseconds is ten minutes; the timer stays enabled, which later
        ' tests check.
        Minuteur.Interval = 600000
    End Sub

    Private Sub Tic()
        ' Runs the tick handler on the calling thread with the form as sender, so one call is one
        ' step of the game.
        Appel(f, "Timer1_Tick", f, EventArgs.Empty)
    End Sub

    ' A key pressed on the button, as the message loop hands it on: to the control unless the
    ' key routing takes it first.
    Private Sub Touche(ByVal touche As Keys)
        ' &H100 is the Win32 WM_KEYDOWN message, with the key code in wParam.
        Dim message = Windows.Forms.Message.Create(Bouton.Handle, &H100, New IntPtr(touche), IntPtr.Zero)
        If Bouton.PreProcessControlMessage(message) <> PreProcessControlState.MessageProcessed Then Appel(Bouton, "WndProc", message)
    End Sub

    Private Function Pixel(ByVal colonne As Integer, ByVal ligne As Integer) As Color
        Dim ecran As New Bitmap(1, 1)
        Using g = Graphics.FromImage(ecran)
            ' Cells are drawn as 20-pixel squares from the form's client origin, so adding 10
            ' samples a cell's centre; Couleur reads (10,10) of a brick image for the same reason.
            g.CopyFromScreen(f.PointToScreen(New Point(colonne * 20 + 10, ligne * 20 + 10)), Point.Empty, New Size(1, 1))
        End Using
        Return ecran.GetPixel(0, 0)
    End Function

    Private Shared Function Couleur(ByVal fichier As String) As Color
        Return New Bitmap(fichier).GetPixel(10, 10)
    End Function

    ' The row of the first cell of a piece's left column: calePiece keeps one there.
    Private Shared Function Haut(ByVal p As piece) As Short
        Dim k As Short = 0
        ' Loops until it finds a cell, so the piece must have one in column 0.
        While p.lireXY(0, k) = 0 : k += 1S : End While
        Return k
    End Function

    <Fact>
    Public Sub DemarrageMontreGameOverEtLeBouton()
        Assert.Equal("Tetrisk", f.Text)
        Assert.Equal("Game Over", Etat)
        Assert.True(Bouton.Visible)
        Assert.True(Bouton.Top > CType(Champ(f, "Label5"), Label).Bottom)
        Assert.Null(Puits)
    End Sub

    <Fact>
    Public Sub LeBoutonLanceUnePartie()
        Demarre()
        Assert.Equal("Game On", Etat)
        Assert.Equal(Couleur("brique1.gif").ToArgb(), Pixel(0, 10).ToArgb())
        ' The falling piece starts at row 1, so its top cell shows at screen row 1 plus its first
        ' filled row; the next piece is drawn from column 14.
        Assert.Equal(Couleur("brique" & Chute.lireNumero() & ".gif").ToArgb(), Pixel(Chute.lireX(), 1 + Haut(Chute)).ToArgb())
        Dim suivante = CType(Champ(Puits, "PieceSuivante"), piece)
        Assert.Equal(Couleur("brique" & suivante.lireNumero() & ".gif").ToArgb(), Pixel(14, Haut(suivante)).ToArgb())
        Tic()
        Assert.Equal("0 lignes - niveau1 - Temps = 1000", Etat)
        Assert.Equal(2, Chute.lireY())
    End Sub

    <Fact>
    Public Sub ChaqueTicDescendLaPiecePuisLaBloque()
        Demarre()
        Tic()
        Assert.Equal(2, Chute.lireY())
        Dim forme = Chute.lireNumero()
        Puits.chutePiece()
        Dim suivante = CType(Champ(Puits, "PieceSuivante"), piece)
        Dim numero = suivante.lireNumero()
        Tic()
        ' After the drop, the tick writes the piece into the grid as four cells holding its shape
        ' number, and the piece shown as next becomes the falling one at column 6, row 1.
        Dim cellules = From i In Enumerable.Range(1, 12) From j In Enumerable.Range(1, 25) Select Grille(Puits)(i, j)
        Assert.Equal(4, cellules.Count(Function(c) c = forme))
        Assert.Equal(numero, Chute.lireNumero())
        Assert.Equal(1, Chute.lireY())
        Assert.Equal(6, suivante.lireX())
        Assert.Equal(1, suivante.lireY())
    End Sub

    <Fact>
    Public Sub LesFlechesDeplacentDUneColonneJusquAuMur()
        Demarre()
        Touche(Keys.Left)
        Assert.Equal(5, Chute.lireX())
        Touche(Keys.Right)
        Assert.Equal(6, Chute.lireX())
        ' From column 6 five presses reach column 1; the wall refuses the other three.
        For k = 1 To 8 : Touche(Keys.NumPad4) : Next
        Assert.Equal(1, Chute.lireX())
        Touche(Keys.NumPad6)
        Assert.Equal(2, Chute.lireX())
    End Sub

    <Fact>
    Public Sub LesTouchesTournentDUnQuart()
        Demarre()
        Touche(Keys.Up)
        ' Up turns back one quarter, 0 to 3; Home and NumPad7 then go two quarters forward to 1,
        ' and the last three keys net one quarter forward to 2.
        Assert.Equal(3, Chute.lireRotation())
        Touche(Keys.Home)
        Touche(Keys.NumPad7)
        Assert.Equal(1, Chute.lireRotation())
        Touche(Keys.PageUp)
        Touche(Keys.NumPad8)
        Touche(Keys.NumPad9)
        Assert.Equal(2, Chute.lireRotation())
    End Sub

    <Fact>
    Public Sub BasDescendDUneLigneEtRelanceLeMinuteur()
        Demarre()
        Touche(Keys.Down)
        Touche(Keys.NumPad2)
        Assert.Equal(3, Chute.lireY())
        Assert.True(Minuteur.Enabled)
    End Sub

    <Fact>
    Public Sub EspaceLaisseTomberLaPiece()
        Demarre()
        Touche(Keys.Space)
        Assert.True(Chute.lireY() > 20)
        Assert.False(Puits.bougepiece(0, 1))
    End Sub

    <Fact>
    Public Sub UneLignePleinePartEtCompte()
        Demarre()
        Remplit(Puits, 25, 1, 2)
        PoseForme(Puits, 7, 1, 1)
        Touche(Keys.Space)
        Tic()
        Tic()
        Assert.Equal(1, Puits.lireLignes())
        Assert.Equal(7, Grille(Puits)(1, 25))
        Assert.Equal(0, Grille(Puits)(3, 25))
        Assert.StartsWith("1 lignes - niveau1", Etat)
    End Sub

    <Fact>
    Public Sub PlusEtMoinsChangentLaVitesse()
        Demarre()
        ' Add raises the level and sets 700; each Subtract divides by 0.7, so 45 presses pass
        ' Integer.MaxValue and hold there, and one Add then gives 2147483647 × 0.7 = 1503238552.9,
        ' rounded to 1503238553.
        Touche(Keys.Add)
        Tic()
        Assert.Equal(2, Puits.lireNiveau())
        Assert.Equal(700, Minuteur.Interval)
        Touche(Keys.Subtract)
        Tic()
        Assert.Equal(1000, Minuteur.Interval)
        Assert.Equal("0 lignes - niveau2 - Temps = 1000", Etat)
        For k = 1 To 45 : Touche(Keys.Subtract) : Next
        Tic()
        Assert.Equal(Integer.MaxValue, Minuteur.Interval)
        Touche(Keys.Add)
        Tic()
        Assert.Equal(1503238553, Minuteur.Interval)
    End Sub

    <Fact>
    Public Sub EchapArreteEtRelanceLeMinuteur()
        Demarre()
        ' While paused, Down must not restart the timer; a second Escape does.
        Touche(Keys.Escape)
        Touche(Keys.Down)
        Assert.False(Minuteur.Enabled)
        Touche(Keys.Escape)
        Assert.True(Minuteur.Enabled)
    End Sub

    <Fact>
    Public Sub PConfieLaPieceAuJoueurAutomatique()
        Demarre()
        For j = 22 To 25 : Remplit(Puits, j, 12) : Next
        PoseForme(Puits, 6, 6, 1)
        Touche(Keys.Home)
        Touche(Keys.Home) ' debout, il ne peut tourner contre le mur de droite
        Touche(Keys.P)
        ' The automatic player's search runs on a background thread so that Join can fail the test
        ' after 30 seconds instead of hanging it.
        Dim choix As New Threading.Thread(AddressOf Tic) With {.IsBackground = True}
        choix.Start()
        Assert.True(choix.Join(30000))
        Assert.Equal(12, Chute.lireX())
        Assert.Equal(0, Chute.lireRotation())
        Touche(Keys.Space)
        Tic()
        Assert.Equal(4, Puits.lireLignes())
        Touche(Keys.P)
        ' After the second P the player no longer moves the piece, so a tick leaves its column as
        ' it was.
        Dim x = Chute.lireX()
        Tic()
        Assert.Equal(x, Chute.lireX())
    End Sub

    <Fact>
    Public Sub LesEtiquettesDonnentLesFiguresDuPuits()
        Demarre()
        Dim t = Grille(Puits)
        ' Columns 2 and 4 are nine high with one hole at (4,20): (9 + 9) / 12 = 1.5 rounds to 2,
        ' and the gaps are 7 + 7 + 10 × 2 = 34.
        For j = 17 To 25 : t(2, j) = 1 : t(4, j) = 1 : Next
        t(4, 20) = 0
        Tic()
        Assert.Equal("Trous : 1", CType(Champ(f, "Label1"), Label).Text)
        Assert.Equal("HMoy : 2", CType(Champ(f, "Label2"), Label).Text)
        Assert.Equal("EcMoy : 34", CType(Champ(f, "Label3"), Label).Text)
        Assert.Equal("eval : -110", CType(Champ(f, "Label4"), Label).Text)
        Assert.Equal("nombre Cols : 11", CType(Champ(f, "Label5"), Label).Text)
    End Sub

    <Fact>
    Public Sub LaPileEnHautFinitLaPartie()
        Demarre()
        For j = 1 To 25 : Remplit(Puits, j, 1) : Next
        PoseForme(Puits, 7, 5, 0)
        Dim message As Form = Nothing
        ' The message box runs its own message loop, so this timer still ticks inside Tic and
        ' closes whatever other form is open.
        Using fermeture As New Timer() With {.Interval = 100}
            AddHandler fermeture.Tick, Sub()
                                           message = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(o) o IsNot f)
                                           If message IsNot Nothing Then message.Close()
                                       End Sub
            fermeture.Start()
            Tic()
        End Using
        Assert.Equal("Game Over", Etat)
        Assert.NotNull(message)
        ' A new game starts with an empty well.
        Demarre()
        Assert.Equal("Game On", Etat)
        Assert.Equal(0, Grille(Puits)(5, 25))
    End Sub

    <Fact>
    Public Sub LesSonsAbsentsNArretentRien()
        Demarre()
        ' The move left at column 1 is refused, and the turn, drop and line clear follow; the line
        ' must count whether or not any sound file is present.
        PoseForme(Puits, 7, 1, 1)
        Remplit(Puits, 25, 1, 2)
        Touche(Keys.Left)
        Touche(Keys.Home)
        Touche(Keys.Space)
        Tic()
        Assert.Equal(1, Puits.lireLignes())
    End Sub
End Class
