''' <summary>
''' Drives the well built by NouveauPuits, setting its grid and falling piece through the Acces
''' helpers and then calling its methods as the game does. Columns 1 to 12 are the play area and row
''' 25 is the bottom, so walls, the stack, line clearing, levels, the drop interval and the
''' automatic player's figures can each be set up cell by cell.
''' </summary>
Public Class PuitsTests
    <Fact>
    Public Sub LesMursEtLaPileArretentLaPiece()
        Dim p = NouveauPuits()
        Dim m = PoseForme(p, 7, 1, 1) ' O
        Assert.False(p.bougepiece(-1, 0))
        Assert.Equal(1, m.lireX())
        PoseForme(p, 7, 11, 1)
        Assert.False(p.bougepiece(1, 0))
        Assert.Equal(11, m.lireX())
        ' The O at column 4, row 8 covers columns 4–5 and rows 8–9, so going down would put a cell
        ' on (5,10); at column 2, row 9 a shift of 2 lands on that block while a shift of 1 does
        ' not.
        Grille(p)(5, 10) = 3
        PoseForme(p, 7, 4, 8)
        Assert.False(p.bougepiece(0, 1))
        Assert.Equal(8, m.lireY())
        PoseForme(p, 7, 2, 9)
        Assert.False(p.bougepiece(2, 0))
        Assert.True(p.bougepiece(1, 0))
        Assert.Equal(3, m.lireX())
    End Sub

    <Fact>
    Public Sub UnQuartBloqueLaisseLaPieceCommeElleEtait()
        Dim p = NouveauPuits()
        Dim m = PoseForme(p, 6, 12, 5) ' I debout contre le mur de droite
        p.pivoterPiece()
        p.antiPivoterPiece()
        Assert.Equal(0, m.lireRotation())
        Assert.Equal(1, m.lireXY(0, 3))
        PoseForme(p, 6, 5, 5)
        p.pivoterPiece()
        Assert.Equal(1, m.lireRotation())
        Assert.Equal(1, m.lireXY(3, 0))
    End Sub

    <Fact>
    Public Sub LesLignesPleinesPartentEtLeHautDescend()
        Dim p = NouveauPuits()
        ' Rows 24 and 25 lack only columns 1 and 2, which the dropped O fills, so both rows clear
        ' and the block at (5,23) falls two rows to (5,25).
        Remplit(p, 25, 1, 2)
        Remplit(p, 24, 1, 2)
        Grille(p)(5, 23) = 4
        PoseForme(p, 7, 1, 1)
        p.chutePiece()
        p.incorporePiece()
        Assert.Equal(2, p.lireLignes())
        Assert.Equal(4, Grille(p)(5, 25))
        Assert.Equal(0, Grille(p)(5, 24))
        Assert.Equal(0, Grille(p)(1, 25))
        Assert.Equal(1, p.lireNiveau())
    End Sub

    <Fact>
    Public Sub LeNiveauMontePasseNiveauFoisCinqLignes()
        Dim p = NouveauPuits()
        ' Starting from 4 lines, the first clear makes 5, not yet past 1 × 5, so the level stays
        ' 1; the second makes 6 and the level becomes 2, with the interval 1000 × 0.7 = 700.
        Fixe(p, "nombreLignes", 4)
        Remplit(p, 25)
        p.incorporePiece()
        Assert.Equal(1, p.lireNiveau())
        Remplit(p, 25)
        p.incorporePiece()
        Assert.Equal(6, p.lireLignes())
        Assert.Equal(2, p.lireNiveau())
        Assert.Equal(700, p.lireTempsIntervalle())
    End Sub

    <Fact>
    Public Sub LIntervalleSuitLesNiveaux()
        Dim p = NouveauPuits()
        p.ajouteUnniveau()
        p.ajouteUnniveau()
        p.ajouteUnniveau()
        Assert.Equal(4, p.lireNiveau())
        ' Three levels give 1000 × 0.7³ = 343, and one step back divides by 0.7 to give 490.
        Assert.Equal(343, p.lireTempsIntervalle())
        Assert.Equal(490, p.augmenteTempsIntervalle())
        Fixe(p, "tempsIntervalle", 1)
        Assert.Equal(1, p.reduitTempsIntervalle())
        Assert.Equal(10, p.augmenteTempsIntervalle())
        Fixe(p, "niveau", CByte(254))
        p.ajouteUnniveau()
        Assert.Equal(254, p.lireNiveau())
        Assert.Equal(7, p.lireTempsIntervalle())
    End Sub

    <Fact>
    Public Sub LesFiguresComptentTrousPuitsEtBouchons()
        Dim p = NouveauPuits()
        Dim t = Grille(p)
        For j = 10 To 25 : t(3, j) = 1 : Next
        t(3, 11) = 0 : t(3, 12) = 0 ' deux trous sous la ligne 10
        t(8, 20) = 1 : t(8, 21) = 1 : t(8, 24) = 1 : t(8, 25) = 1 ' un trou de deux lignes sous deux blocs
        Assert.Equal(4, p.compteTrous())
        Assert.Equal(3, p.compteBouchons())
        ' Hauteurs 16 et 6 : 22 / 12 = 1,83 donne 2 ; écarts 14 + 4 + 10 x 2.
        Assert.Equal(2, p.hauteurMoyenne())
        Assert.Equal(38, p.ecartsHauteurMoyenne(2))
        Assert.Equal(0, p.compteCols())
        For j = 21 To 25 : t(11, j) = 1 : Next ' un puits de 5 contre le mur de droite
        Assert.Equal(3, p.compteCols())
        ' Deux blocs tout en haut, sur le vide, comptent ; la hauteur moyenne passe à 4 et la
        ' portée s'arrête à la ligne 20, au-dessus du trou de la colonne 8.
        t(6, 0) = 1 : t(6, 1) = 1
        Assert.Equal(1 + 2, p.compteBouchons())
    End Sub

    <Fact>
    Public Sub EvalueMouvementRendLePuitsCommeIlEtait()
        Dim p = NouveauPuits()
        Fixe(p, "nombreLignes", 5)
        For j = 22 To 25 : Remplit(p, j, 12) : Next
        For j = 1 To 21 : Grille(p)(7, j) = 1 : Next
        Dim avant = CType(Grille(p).Clone(), Byte(,))
        Dim m = PoseForme(p, 6, 6, 0)
        Assert.True(p.evalueMouvement(11, 0) > p.evalueMouvement(0, 1))
        p.evalueMouvement(3, 1) ' couché sur la ligne 0, contre la colonne 7
        Assert.Equal(avant, Grille(p))
        Assert.Equal(5, p.lireLignes())
        Assert.Equal(1, p.lireNiveau())
        Assert.Equal(1000, p.lireTempsIntervalle())
        Assert.Equal(6, m.lireX())
        Assert.Equal(0, m.lireRotation())
    End Sub

    <Fact>
    Public Sub LeJoueurAutomatiqueNeFinitPasLaPartieQuIlEssaie()
        Dim p = NouveauPuits()
        For j = 5 To 25 : Remplit(p, j, 1) : Next
        PoseForme(p, 6, 6, 1)
        p.ChoisitJeuProf1()
        Assert.False(p.estGameOver())
        p.chutePiece()
        p.incorporePiece()
        Assert.Equal(4, p.lireLignes())
        Assert.False(p.estGameOver())
    End Sub
End Class
