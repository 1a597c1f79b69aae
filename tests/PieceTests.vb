''' <summary>
''' Checks the piece on its own, outside any well. Forme sets the shape number through reflection
''' and lets formesTetris build the cells, and Cases reads the 4×4 cells back as text, so each test
''' compares one string; turns, packing and a fresh start are all checked this way.
''' </summary>
Public Class PieceTests
    Private Shared Function Forme(ByVal numero As Short) As piece
        Dim p As New piece()
        Fixe(p, "numero", numero)
        p.formesTetris()
        Return p
    End Function

    ''' <summary>
    ''' Each group before a bar holds one first index i with j going 0 to 3, so the T with cells
    ''' (0,0), (0,1), (0,2) and (1,1) reads 1110|0100|0000|0000|.
    ''' </summary>
    Private Shared Function Cases(ByVal p As piece) As String
        Dim s = ""
        For i As Short = 0 To 3
            For j As Short = 0 To 3
                s &= p.lireXY(i, j)
            Next
            s &= "|"
        Next
        Return s
    End Function

    <Fact>
    Public Sub PivoterTourneDUnQuartEtCale()
        Dim p = Forme(1) ' T: (0,0) (0,1) (0,2) (1,1)
        p.PivoterPiece()
        Assert.Equal("0100|1100|0100|0000|", Cases(p))
        Assert.Equal(1, p.lireRotation())
        p.AntiPivoterPiece()
        Assert.Equal("1110|0100|0000|0000|", Cases(p))
        Assert.Equal(0, p.lireRotation())
    End Sub

    <Fact>
    Public Sub QuatreQuartsRamenentLaPiece()
        For numero As Short = 1 To 7
            Dim p = Forme(numero)
            Dim depart = Cases(p)
            For k = 1 To 4
                p.PivoterPiece()
            Next
            Assert.Equal(depart, Cases(p))
            Assert.Equal(0, p.lireRotation())
            p.AntiPivoterPiece()
            Assert.Equal(3, p.lireRotation())
        Next
    End Sub

    <Fact>
    Public Sub CalePieceRemonteEtPousseAGauche()
        Dim p As New piece()
        Dim t = CType(Champ(p, "tableau"), Byte(,))
        t(2, 3) = 1
        t(3, 2) = 1
        p.calePiece()
        ' Cells (2,3) and (3,2) have smallest indices 2 and 2, so packing takes 2 off both and
        ' leaves (0,1) and (1,0).
        Assert.Equal("0100|1000|0000|0000|", Cases(p))
    End Sub

    <Fact>
    Public Sub InitpieceDonneUneFormeDeQuatreCasesEnHautAGauche()
        Dim p As New piece()
        p.initpiece()
        Assert.InRange(p.lireNumero(), 1, 7)
        Assert.Equal(1, p.lireX())
        Assert.Equal(1, p.lireY())
        Dim n = Cases(p).Count(Function(c) c = "1"c)
        Assert.Equal(4, n)
        Assert.True(p.lireXY(0, 0) + p.lireXY(0, 1) + p.lireXY(0, 2) > 0)
        Assert.Equal(0, p.lireXY(4, 0))
    End Sub
End Class
