''' <summary>
''' Runs a falling-block game on a walled byte grid and picks moves for a computer player. initPuits
''' must run first, as it builds the grids, pieces and images. Each move or turn is tried on the
''' trial piece, checked by pieceCollision, applied to the real piece only if it fits, and the trial
''' piece is then reset from the real one. incorporePiece fixes a landed piece, clears full rows and
''' brings in the next piece, while afficher redraws only changed cells. choisitJeu and
''' ChoisitJeuProf1 rank every shift and rotation through evalueMouvement, which simulates a drop,
''' scores the board and restores it.
''' </summary>
Public Class puits
    ''' <summary>
    ''' Board grid. After initPuits, columns 1 to 12 and rows 0 to 25 are open (0), while columns 0
    ''' and 13 to 16 and rows 26 to 29 hold 1 as walls. A landed cell holds its piece's number,
    ''' which is also its index into TableauImages.
    ''' </summary>
    Dim Tableau(,) As Byte
    Private largeur As Byte
    Private hauteur As Byte
    Private niveau As Byte
    Private maPiece As piece
    Private PieceSuivante As piece
    ''' <summary>
    ''' Trial copy: a move or turn is tried on it, pieceCollision checks only it, and it is copied
    ''' back from maPiece after each try, so between calls it matches maPiece.
    ''' </summary>
    Private maPieceTest As piece
    Private score As Integer
    Private nombreLignes As Integer
    Private tempsIntervalle As Integer
    ''' <summary>
    ''' Index 0 is the empty cell image and 1 to 7 are the piece images; index 8 stays unset.
    ''' </summary>
    Private TableauImages(8) As Image
    Private newImage As Image
    ''' <summary>
    ''' What afficher last drew at each cell, so that only cells whose content changed are painted
    ''' again.
    ''' </summary>
    Private TableauDessine(,) As Byte
    Private maform As System.Windows.Forms.Form
    Public GameOver As Boolean

    Const racine As String = ""
    Const sonRotation As String = "rotation.wav"
    Const sonLigne As String = "ligne.wav"
    Const sonContact As String = "touch.wav"
    Const sonDeplacement As String = "deplacement.wav"


    ''' <summary>
    ''' Open columns run 1 to largeurPlateau and open rows 0 to hauteurPlateau; initPuits sizes both
    ''' grids with five spare indices for the walls.
    ''' </summary>
    Const largeurPlateau As Byte = 12
    Const hauteurPlateau As Byte = 25
    ''' <summary>
    ''' When True, choisitJeu paints each candidate score and the chosen move on the form; at False
    ''' none of that drawing runs.
    ''' </summary>
    Const affichePensee As Boolean = False


    Public Function lireNiveau() As Byte
        Return niveau
    End Function
    Public Function lireTempsIntervalle() As Integer
        Return tempsIntervalle
    End Function
    Public Function reduitTempsIntervalle() As Integer
        ' The product and the division are floating point, so a long interval doesn't overflow,
        ' and the Integer assignment rounds: 1000 gives 700, then 490, then 343.
        tempsIntervalle = tempsIntervalle * 7.0 / 10

        ' Keeps the interval at 1 or more.
        If tempsIntervalle < 1 Then tempsIntervalle = 1

        Return tempsIntervalle
    End Function
    Public Function augmenteTempsIntervalle() As Integer
        ' Worked out in Double and held at Integer.MaxValue, so that pressing on never overflows.
        tempsIntervalle = Math.Min(tempsIntervalle * 10.0 / 7, Integer.MaxValue)

        ' From 1, 10/7 rounds back to 1 and would never grow, so a value under 2 jumps to 10
        ' instead.
        If tempsIntervalle < 2 Then tempsIntervalle = 10

        Return tempsIntervalle
    End Function
    Public Function lireLignes() As Integer
        Return nombreLignes
    End Function
    ''' <summary>
    ''' Resets the counters to level 1 with interval 1000, builds both grids and the three pieces,
    ''' and loads the brick images; every other method uses the grids or pieces created here.
    ''' </summary>
    Public Sub initPuits(ByVal cestmaForm As System.Windows.Forms.Form)
        Dim i As Byte
        Dim j As Byte

        largeur = largeurPlateau
        hauteur = hauteurPlateau
        niveau = 1
        tempsIntervalle = 1000
        score = 0
        nombreLignes = 0
        GameOver = False
        maform = cestmaForm

        'Bordures
        ReDim Tableau(largeur + 5, hauteur + 5)
        ReDim TableauDessine(largeur + 5, hauteur + 5)
        ' Everything is filled as wall first, then the playing area is opened. The walls are thick
        ' enough that the 4 by 4 box of a piece at any origin pieceCollision accepts stays inside
        ' the array.
        For i = 0 To largeur + 4
            For j = 0 To hauteur + 4
                Tableau(i, j) = 1
            Next
        Next
        'Ouverture
        For i = 1 To largeur
            For j = 0 To hauteur
                Tableau(i, j) = 0
            Next
        Next

        ' 127 matches no image index, so the first afficher draws every open cell.
        For i = 1 To largeur
            For j = 0 To hauteur
                TableauDessine(i, j) = 127
            Next
        Next

        maPiece = New piece()
        maPieceTest = New piece()
        PieceSuivante = New piece()

        maPiece.initpiece()
        ' largeur / 2 - 1 is 5 here, so each new piece is shifted 5 columns right of where
        ' initpiece leaves it.
        maPiece.bouge(largeur / 2 - 1, 0)
        PieceSuivante.initpiece()
        PieceSuivante.bouge(largeur / 2 - 1, 0)
        ' The trial copy starts equal to the real piece, as every move method expects.
        maPieceTest.copiePiece(maPiece)

        ' Images load from the current working directory, and so do sounds, as racine is empty.
        newImage = Image.FromFile("brique" & maPiece.lireNumero() & ".gif")

        Dim m As Byte

        TableauImages(0) = Image.FromFile("briqueVide.gif")
        For m = 1 To 7
            TableauImages(m) = Image.FromFile("brique" & m & ".gif")
        Next m

    End Sub
    Public Sub ajouteUnniveau()
        ' niveau is a Byte, so it stops at 254; the interval still shrinks on every call.
        If niveau < 254 Then niveau = niveau + 1
        reduitTempsIntervalle()
    End Sub
    ''' <summary>
    ''' Only columns 1 to largeur are checked, so walls never make a row full. A full row plays the
    ''' line sound, which also happens during the drops simulated by evalueMouvement.
    ''' </summary>
    Public Function lignePleine(ByVal ligne As Short) As Boolean
        Dim i As Byte
        Dim monson As SoundClass

        For i = 1 To largeur
            If Tableau(i, ligne) = 0 Then Return False
        Next
        monson = New SoundClass()
        monson.PlaySoundFile(racine & sonLigne)
        Return True
    End Function
    ''' <summary>
    ''' Each row from ligne up to 1 takes the row above it and row 0 is then emptied, so everything
    ''' above the cleared row drops by one. At level 1 the sixth line raises the level; at level 2
    ''' the eleventh does.
    ''' </summary>
    Private Sub videLigne(ByVal ligne As Short)
        Dim j As Integer
        Dim i As Integer
        For j = ligne To 1 Step -1
            For i = 1 To largeur
                Tableau(i, j) = Tableau(i, j - 1)
            Next
        Next
        For i = 1 To largeur
            Tableau(i, 0) = 0
        Next
        nombreLignes = nombreLignes + 1
        If nombreLignes > niveau * 5 Then ajouteUnniveau()
    End Sub
    ''' <summary>
    ''' Rows are scanned top down: clearing row j only shifts rows above it, which were already
    ''' found not full, so no full row is skipped.
    ''' </summary>
    Private Sub menageLignesPleines()
        Dim j As Integer
        For j = 1 To hauteur
            If lignePleine(j) Then videLigne(j)
        Next
    End Sub
    ''' <summary>
    ''' The turn is tried on the trial copy; only if it fits is the real piece turned and the sound
    ''' played. The copy is reset either way, so a refused turn leaves both pieces as they were.
    ''' </summary>
    Public Sub pivoterPiece()

        maPieceTest.PivoterPiece()
        If pieceCollision() = False Then

            maPiece.PivoterPiece()
            Dim monson As SoundClass
            monson = New SoundClass()
            monson.PlaySoundFile(racine & sonRotation)

        End If
        maPieceTest.copiePiece(maPiece)
    End Sub
    Public Sub antiPivoterPiece()

        maPieceTest.AntiPivoterPiece()
        If pieceCollision() = False Then
            maPiece.AntiPivoterPiece()
            Dim monson As SoundClass
            monson = New SoundClass()
            monson.PlaySoundFile(racine & sonRotation)
        End If
        maPieceTest.copiePiece(maPiece)
    End Sub
    ''' <summary>
    ''' Paints the 4 by 4 preview area, 20 pixels per cell from x = (largeur + 2) * 20, which is
    ''' 280, with the empty image. afficher only draws the next piece's filled cells there, so the
    ''' old piece must be wiped before a new one appears.
    ''' </summary>
    Public Sub effaceZoneSuivante()
        Dim g As System.Drawing.Graphics
        Dim i As Byte, j As Byte

        g = maform.CreateGraphics()
        For i = 0 To 3
            For j = 0 To 3
                g.DrawImage(TableauImages(0), (largeur + 2) * 20 + i * 20, j * 20, 20, 20)
            Next
        Next
        g.Dispose()
    End Sub

    ''' <summary>
    ''' Paints only cells whose content differs from TableauDessine, then records what it drew. The
    ''' scan covers the open area plus one wall cell on the left, right and bottom. A cell covered
    ''' by the current piece shows that piece's image; otherwise the grid value picks the image, so
    ''' a wall shows brick 1.
    ''' </summary>
    Public Sub afficher()
        Dim index1 As Integer
        Dim index2 As Integer
        Dim pieceX As Short = maPiece.lireX()
        Dim pieceY As Short = maPiece.lireY()
        Dim g As System.Drawing.Graphics
        g = maform.CreateGraphics()

        For index1 = 0 To largeur + 1
            For index2 = 0 To hauteur + 1
                If maPiece.lireXY(index1 - pieceX, index2 - pieceY) = 1 Then
                    If TableauDessine(index1, index2) <> maPiece.lireNumero() Then
                        g.DrawImage(TableauImages(maPiece.lireNumero()), index1 * 20, index2 * 20, 20, 20)
                        TableauDessine(index1, index2) = maPiece.lireNumero()
                    End If
                Else
                    If TableauDessine(index1, index2) <> Tableau(index1, index2) Then
                        g.DrawImage(TableauImages(Tableau(index1, index2)), index1 * 20, index2 * 20, 20, 20)
                        TableauDessine(index1, index2) = Tableau(index1, index2)
                    End If
                End If
            Next
        Next

        ' The preview skips the cache and is drawn on every call over whatever effaceZoneSuivante
        ' last cleared.
        For index1 = 0 To 3
            For index2 = 0 To 3
                If (PieceSuivante.lireXY(index1, index2) = 1) Then g.DrawImage(TableauImages(PieceSuivante.lireNumero()), (largeur + 2) * 20 + index1 * 20, index2 * 20, 20, 20)
            Next
        Next
        g.Dispose()

    End Sub
    ''' <summary>
    ''' Returns True when the real piece moved. Only the destination is tested, so a shift of
    ''' several columns can pass over blocks in between.
    ''' </summary>
    Public Function bougepiece(ByVal mvx As Short, ByVal mvy As Short) As Boolean
        Dim resultat As Boolean

        maPieceTest.bouge(mvx, mvy)
        If (pieceCollision() = False) Then
            maPiece.bouge(mvx, mvy)
            resultat = True
        Else
            resultat = False
        End If
        maPieceTest.copiePiece(maPiece)
        Return resultat
    End Function
    ''' <summary>
    ''' Drops the piece one row at a time until blocked and returns the rows fallen; with 25 rows
    ''' the count fits a Byte.
    ''' </summary>
    Public Function chutePiece() As Byte
        Dim Compteur As Byte = 0
        While (bougepiece(0, 1)) : Compteur = Compteur + 1 : End While

        Return Compteur
    End Function
    ''' <summary>
    ''' Writes each filled cell of the piece into the grid with the piece's number, then clears full
    ''' rows.
    ''' </summary>
    Public Sub incorporePiece()

        Dim index1 As Integer
        Dim index2 As Integer

        Dim pieceX As Short = maPiece.lireX()
        Dim pieceY As Short = maPiece.lireY()

        For index1 = 0 To 3
            For index2 = 0 To 3
                If maPiece.lireXY(index1, index2) <> 0 Then Tableau(index1 + pieceX, index2 + pieceY) = maPiece.lireNumero()
            Next
        Next
        menageLignesPleines()
        ' The trial copy must be synced to the new current piece before pieceCollision below,
        ' because that test reads only the trial copy; a collision at the spawn spot ends the
        ' game.
        maPiece.copiePiece(PieceSuivante)
        maPieceTest.copiePiece(maPiece)
        effaceZoneSuivante()
        PieceSuivante.initpiece()
        PieceSuivante.bouge(largeur / 2 - 1, 0)
        If pieceCollision() = True Then GameOver = True
    End Sub
    ''' <summary>
    ''' First rejects an origin outside columns 0 to largeur or rows 0 to hauteur, then checks the
    ''' trial copy's 4 by 4 box against non-empty cells, walls included. Example: a piece at x = 11
    ''' with a filled cell in its column 2 reaches column 13, a wall, and collides. Every contact
    ''' found plays the touch sound, including each blocked step of a drop.
    ''' </summary>
    Public Function pieceCollision() As Boolean

        Dim index1 As Integer
        Dim index2 As Integer
        Dim pieceTestX As Short = maPieceTest.lireX()
        Dim pieceTestY As Short = maPieceTest.lireY()
        Dim monson As SoundClass

        'Test si on est en dehors du tableau
        If (pieceTestY < 0 Or pieceTestX < 0 Or pieceTestX > largeur Or pieceTestY > hauteur) Then
            Return True
        End If

        ' Test si on a un contact avec la mole
        For index1 = 0 To 3
            For index2 = 0 To 3
                If maPieceTest.lireXY(index1, index2) <> 0 And Tableau(index1 + pieceTestX, index2 + pieceTestY) <> 0 Then
                    monson = New SoundClass()
                    monson.PlaySoundFile(racine & sonContact)

                    Return True
                End If
            Next
        Next
        Return False
    End Function
    Function estGameOver() As Boolean
        Return GameOver
    End Function
    ''' <summary>
    ''' Higher is better and every term is a penalty. Example: 2 holes, average height 4, spread 6,
    ''' 1 well and 3 blocks over holes give -20 - 6 - 4 - 5 - 9 = -44.
    ''' </summary>
    Public Function evaluePosition() As Integer
        Dim nbtrous As Integer
        Dim hauteurMoy As Integer
        Dim ecartsMoy As Integer

        nbtrous = compteTrous()
        hauteurMoy = Me.hauteurMoyenne()
        ecartsMoy = Me.ecartsHauteurMoyenne(hauteurMoy)

        Return nbtrous * (-10) - 1 * ecartsMoy - 1 * hauteurMoy - 5 * Me.compteCols() - 3 * Me.compteBouchons
    End Function
    ''' <summary>
    ''' The result is the change in evaluePosition plus the rows fallen plus 10 per line cleared.
    ''' Example: -40 before, -44 after, 18 rows fallen and one line give -4 + 18 + 10 = 24.
    ''' </summary>
    Public Function evalueMouvement(ByVal piecex As Byte, ByVal piecerotation As Byte) As Integer
        Dim hauteurChute As Byte
        Dim eval As Integer = evaluePosition()
        Dim i, j As Byte
        Dim tableausauvegarde(largeur + 1, hauteur + 1) As Byte
        Dim pnbLignes As Integer
        Dim pniveau As Byte
        Dim ptempsIntervalle As Integer
        Dim piecesauvegarde As piece
        Dim evaluation As Integer

        ' Only the open area is saved and restored; the walls are never written.
        For i = 1 To largeur
            For j = 0 To hauteur
                tableausauvegarde(i, j) = Tableau(i, j)
            Next
        Next

        ' Level and interval are saved too, because clearing lines may call ajouteUnniveau.
        pnbLignes = nombreLignes
        pniveau = niveau
        ptempsIntervalle = tempsIntervalle
        piecesauvegarde = New piece
        piecesauvegarde.copiePiece(maPiece)
        Me.InstallePiece(piecex, piecerotation)

        'place la piece au bon endroit
        hauteurChute = 0
        While (Me.bougepiece(0, 1) = True)
            hauteurChute = hauteurChute + 1
        End While

        Dim x As Short = maPiece.lireX()
        Dim y As Short = maPiece.lireY()

        ' The piece is written here rather than through incorporePiece, which would also replace
        ' the next piece and could set GameOver.
        For i = 0 To 3
            For j = 0 To 3

                If (maPiece.lireXY(i, j) <> 0) Then
                    Tableau(i + x, j + y) = maPiece.lireNumero()
                End If

            Next
        Next
        menageLignesPleines()

        evaluation = evaluePosition() - eval + hauteurChute + 10 * (nombreLignes - pnbLignes)


        For i = 1 To largeur
            For j = 0 To hauteur
                Tableau(i, j) = tableausauvegarde(i, j)
            Next
        Next

        nombreLignes = pnbLignes
        niveau = pniveau
        tempsIntervalle = ptempsIntervalle
        'remet la piece à sa place
        maPiece.copiePiece(piecesauvegarde)
        maPieceTest.copiePiece(maPiece)

        Return evaluation
    End Function
    ''' <summary>
    ''' The target must already have run initPuits, since its grids and pieces are filled here, not
    ''' created. The grid copy uses this well's own size and covers column 0 but not the right or
    ''' bottom walls. Images, the form and TableauDessine are not copied.
    ''' </summary>
    Public Sub copiePuits(ByVal autrePuits As puits)

        Dim j As Byte
        Dim i As Byte
        For i = 0 To largeur
            For j = 0 To hauteur
                Tableau(i, j) = autrePuits.Tableau(i, j)
            Next
        Next

        largeur = autrePuits.largeur
        hauteur = autrePuits.hauteur
        niveau = autrePuits.niveau
        maPiece.copiePiece(autrePuits.maPiece)
        PieceSuivante.copiePiece(autrePuits.PieceSuivante)
        maPieceTest.copiePiece(autrePuits.maPieceTest)
        score = autrePuits.score
        nombreLignes = autrePuits.nombreLignes
        tempsIntervalle = autrePuits.tempsIntervalle
        GameOver = autrePuits.GameOver
    End Sub
    ''' <summary>
    ''' Tries every shift 0 to largeur - 1 with every rotation 0 to 3, counts how many reach the
    ''' best score, installs one of those at random and returns the best score.
    ''' </summary>
    Public Function choisitJeu() As Integer
        'Evalue chaque position et rotation et installe la piece sur une des meilleures
        Dim tableauScores(largeur, 4) As Integer
        Dim i As Byte
        Dim j As Byte
        Dim x As Byte
        Dim y As Byte
        Dim nombrechoix As Integer
        Dim choix As Byte
        Dim g As System.Drawing.Graphics
        Dim fnt As System.Drawing.Font
        Dim ourBrush As System.Drawing.SolidBrush
        Dim meilleurscore As Integer
        Dim leTexte As String
        Dim m As Byte

        fnt = New System.Drawing.Font("Arial", 16)
        ourBrush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)
        meilleurscore = -64000


        ' affichePensee is False, so g is never created and none of these drawing branches run.
        If (affichePensee = True) Then
            g = maform.CreateGraphics()
            g.FillRectangle(Brushes.WhiteSmoke, 240, 200, 600, 300)
        End If

        For i = 0 To largeur - 1

            For j = 0 To 3
                tableauScores(i, j) = evalueMouvement(i, j)
                If (tableauScores(i, j) = meilleurscore) Then nombrechoix = nombrechoix + 1
                If (tableauScores(i, j) > meilleurscore) Then
                    nombrechoix = 1
                    meilleurscore = tableauScores(i, j)
                End If
                If (affichePensee = True) Then
                    g.DrawString(tableauScores(i, j), fnt, ourBrush, 250 + 40 * i, 200 + 50 * j)
                End If
            Next
        Next
        Randomize()
        ' Rnd is in [0, 1), so this gives 1 to nombrechoix: with 3 ties, Rnd = 0.5 gives 2.5, then
        ' 2, the second tie.
        choix = CInt(Int(nombrechoix * Rnd() + 1))
        If (affichePensee) Then
            leTexte = "Meilleur score : " & CStr(meilleurscore) & " - " & CStr(nombrechoix) & " fois - choix  " & CStr(choix)
            g.DrawString(leTexte, fnt, ourBrush, 250, 380)

            'Affiche les rotations de la piece
            For m = 0 To 3
                For i = 0 To 3
                    For j = 0 To 3
                        If maPiece.lireXY(i, j) = 1 Then g.DrawImage(TableauImages(maPiece.lireNumero()), 650 + i * 10, 200 + j * 10 + m * 50, 10, 10)
                    Next
                Next
                maPiece.PivoterPiece()
            Next
        End If

        ' This scan visits moves in the same order as the first, so the choix-th best score met is
        ' the one drawn.
        m = 0
        For i = 0 To largeur - 1
            For j = 0 To 3
                If ((tableauScores(i, j) = meilleurscore)) Then
                    m = m + 1
                    If (affichePensee = True) Then g.DrawString(tableauScores(i, j), fnt, Brushes.Red, 250 + 40 * i, 200 + 50 * j)
                    If m = choix Then
                        x = i
                        y = j
                        If (affichePensee = True) Then g.DrawString(tableauScores(i, j), fnt, Brushes.Orange, 250 + 40 * i, 200 + 50 * j)
                    End If
                End If
            Next
        Next


        ' x is a shift from the leftmost position, not a board column.
        Me.InstallePiece(x, y)
        fnt.Dispose()
        ourBrush.Dispose()

        Return meilleurscore
    End Function
    ''' <summary>
    ''' Pushes the piece against the left wall, turns it upright, shifts it i columns right, then
    ''' turns it k times. Each turn goes through pivoterPiece, so a blocked turn is skipped but
    ''' still counted, and the piece may end with fewer than k turns.
    ''' </summary>
    Public Sub InstallePiece(ByVal i As Byte, ByVal k As Byte)

        While (bougepiece(-1, 0) = True)

        End While
        'remet la piece droite comme le joueur joue
        While (maPiece.lireRotation() <> 0)
            pivoterPiece()
        End While
        ' The piece turns back against the left wall, where no wall blocks a turn, and only then
        ' shifts. The whole shift is one bougepiece call, so only the destination is tested. If
        ' that spot collides, the piece stays at the left wall.
        bougepiece(i, 0)

        ' i is reused as the turn counter once the shift is done.
        i = 0
        While (i < k)
            i = i + 1
            Me.pivoterPiece()
        End While
    End Sub
    ''' <summary>
    ''' Looks two pieces ahead: for each shift and rotation it plays the current piece, lets
    ''' choisitJeu place the next one, and scores the pair as that best next score plus twice the
    ''' first move's evalueMouvement. State comes back from sauvegarde before each trial and at the
    ''' end.
    ''' </summary>
    Public Function ChoisitJeuProf1() As Integer
        Dim i As Byte
        Dim j As Byte
        Dim choix As Byte
        Dim leTexte As String

        Dim tableauScores(largeur, 4) As Integer
        Dim meilleurscore As Integer = -64000

        Dim nombrechoix As Byte = 0
        ' initPuits loads the images from disk again for this copy; they are disposed at the end.
        Dim sauvegarde As puits = New puits()
        sauvegarde.initPuits(maform)
        sauvegarde.copiePuits(Me)
        Dim evaluation As Integer

        For i = 0 To largeur - 1
            For j = 0 To 3

                Me.copiePuits(sauvegarde)
                evaluation = Me.evalueMouvement(i, j)
                Me.InstallePiece(i, j)
                Me.chutePiece()
                ' incorporePiece also clears the preview on the form and creates a new next piece;
                ' the copiePuits at the next trial restores the pieces and GameOver.
                Me.incorporePiece()
                tableauScores(i, j) = Me.choisitJeu() + 2 * evaluation
                If (tableauScores(i, j) = meilleurscore) Then nombrechoix = nombrechoix + 1
                If (tableauScores(i, j) > meilleurscore) Then
                    meilleurscore = tableauScores(i, j)
                    nombrechoix = 1
                End If
            Next
        Next

        Me.copiePuits(sauvegarde)

        ' Same draw among ties as in choisitJeu, but this scan takes rotation as the outer loop,
        ' so a given choix may select a different tie; each tie can still be drawn.
        Randomize()
        choix = CInt(Int(nombrechoix * Rnd() + 1))
        nombrechoix = 0
        For j = 0 To 3

            For i = 0 To largeur - 1
                leTexte = leTexte & " " & CStr(tableauScores(i, j))
                If (tableauScores(i, j) = meilleurscore) Then
                    nombrechoix = nombrechoix + 1
                    If nombrechoix = choix Then
                        Me.InstallePiece(i, j)
                        leTexte = leTexte & "!"
                    End If
                End If
            Next
            leTexte = leTexte & vbNewLine
        Next
        For Each image As Image In sauvegarde.TableauImages
            If image IsNot Nothing Then image.Dispose()
        Next
        sauvegarde.newImage.Dispose()

        Return meilleurscore
    End Function
    ''' <summary>
    ''' In each open column, scanning from row 1 down, every empty cell below the first filled one
    ''' is a hole. Example: filled rows 20 and 22 with rows 21, 23, 24 and 25 empty give 4.
    ''' </summary>
    Public Function compteTrous() As Integer
        Dim Trous As Int32 = 0
        Dim index1 As Byte, index2 As Byte
        Dim zeroauDessus As Boolean

        For index1 = 1 To largeur
            zeroauDessus = True
            For index2 = 1 To hauteur
                If ((Not zeroauDessus) And Tableau(index1, index2) = 0) Then Trous += 1
                If (Tableau(index1, index2) <> 0) Then zeroauDessus = False
            Next
        Next

        Return Trous
    End Function
    ''' <summary>
    ''' Same count limited to rows 1 to Portee, which is 24 minus the average height, capped at
    ''' hauteur; with average height 5, only rows 1 to 19 are scanned.
    ''' </summary>
    Public Function compteTrousAPortee() As Integer
        Dim Trous As Int32 = 0
        Dim index1 As Byte, index2 As Byte, Portee As Byte
        Dim zeroauDessus As Boolean


        Portee = 20 - Me.hauteurMoyenne() + 4
        If Portee > hauteur Then Portee = hauteur
        For index1 = 1 To largeur
            zeroauDessus = True
            For index2 = 1 To Portee
                If ((Not zeroauDessus) And Tableau(index1, index2) = 0) Then Trous += 1
                If (Tableau(index1, index2) <> 0) Then zeroauDessus = False
            Next
        Next

        Return Trous
    End Function
    ''' <summary>
    ''' For each hole in the same row range as compteTrousAPortee, adds the unbroken run of filled
    ''' cells just above it. Example: a hole at row 22 under filled rows 20 and 21 and an empty row
    ''' 19 adds 2; a second hole in the column counts its own run again.
    ''' </summary>
    Public Function compteBouchons() As Integer

        Dim bouchons As Int32 = 0
        Dim index1 As Byte, index2 As Byte, index3 As Short
        Dim zeroauDessus As Boolean
        Dim Portee As Byte

        Portee = 20 - Me.hauteurMoyenne() + 4
        If Portee > hauteur Then Portee = hauteur
        For index1 = 1 To largeur
            zeroauDessus = True
            For index2 = 1 To Portee
                If ((Not zeroauDessus) And Tableau(index1, index2) = 0) Then
                    'Il faut compter tous les blocks au dessus
                    index3 = index2 - 1
                    ' AndAlso stops before reading row -1 when the run reaches the top.
                    While (index3 >= 0 AndAlso Tableau(index1, index3) <> 0)
                        index3 = index3 - 1
                        bouchons = bouchons + 1
                    End While

                End If
                If (Tableau(index1, index2) <> 0) Then zeroauDessus = False
            Next
        Next

        Return bouchons
    End Function
    ''' <summary>
    ''' Counts 3-row windows where an empty column lies between two filled ones. Starting at index1
    ''' = 0 lets the left wall act as a side, and index1 + 2 reaches column 13, the right wall. A
    ''' gap 4 rows deep counts twice, once per window.
    ''' </summary>
    Public Function compteCols() As Integer
        Dim Cols As Integer = 0
        Dim index1 As Byte, index2 As Byte

        For index1 = 0 To largeur - 1
            For index2 = 0 To hauteur - 2
                If _
                    Tableau(index1, index2) <> 0 And Tableau(index1, index2 + 1) <> 0 And Tableau(index1, index2 + 2) <> 0 And _
                    Tableau(index1 + 1, index2) = 0 And Tableau(index1 + 1, index2 + 1) = 0 And Tableau(index1 + 1, index2 + 2) = 0 And _
                    Tableau(index1 + 2, index2) <> 0 And Tableau(index1 + 2, index2 + 1) <> 0 And Tableau(index1 + 2, index2 + 2) <> 0 _
                Then
                    Cols = Cols + 1
                End If
            Next
        Next


        Return Cols
    End Function
    ''' <summary>
    ''' A column's height is hauteur - row + 1 for its first filled row from row 1 down; an empty
    ''' column stops at wall row 26 and counts 0, one filled at row 1 counts 25. The sum is divided
    ''' by largeur and rounded to Integer: a total of 40 gives 3.
    ''' </summary>
    Public Function hauteurMoyenne() As Integer

        Dim hauteurindex As Integer
        Dim index1 As Byte, index2 As Byte
        Dim casenonvide As Boolean
        For index1 = 1 To largeur
            casenonvide = False
            index2 = 1
            While (casenonvide = False)
                If (Tableau(index1, index2) <> 0) Then
                    casenonvide = True
                    hauteurindex = hauteurindex + hauteur - index2 + 1
                End If
                index2 = index2 + 1
            End While
        Next
        hauteurindex = hauteurindex / largeur
        Return hauteurindex
    End Function
    ''' <summary>
    ''' Sums each column's distance from the given average, with heights found as in hauteurMoyenne:
    ''' heights 3 and 5 around 4 add 2.
    ''' </summary>
    Public Function ecartsHauteurMoyenne(ByVal hauteurMoyenne As Integer) As Integer
        Dim ecarts As Integer
        Dim hauteurindex As Integer
        Dim index1 As Byte, index2 As Byte
        Dim casenonvide As Boolean
        For index1 = 1 To largeur
            casenonvide = False
            index2 = 1
            While (casenonvide = False)
                If (Tableau(index1, index2) <> 0) Then
                    casenonvide = True
                    hauteurindex = 1 + hauteur - index2
                    If hauteurindex > hauteurMoyenne Then
                        ecarts = ecarts + hauteurindex - hauteurMoyenne
                    Else
                        ecarts = ecarts - hauteurindex + hauteurMoyenne
                    End If
                End If
                index2 = index2 + 1
            End While
        Next

        Return ecarts
    End Function

End Class
