Option Strict On

''' <summary>
''' A 4x4 shape grid with its position in the well. The first index is the row. calePiece keeps the
''' shape in the top-left corner.
''' </summary>
Public Class piece
    Private tableau(,) As Byte = New Byte(4, 4) {}
    Private numero As Short
    Private rotation As Byte
    Private x As Short ' position par rapport au puits
    Private y As Short ' position par rapport au puits

    Public Function lireX() As Short
        Return x
    End Function

    Public Function lireRotation() As Byte
        Return rotation
    End Function

    Public Function lireY() As Short
        Return y
    End Function

    Public Function lireNumero() As Short
        Return numero
    End Function

    ''' <summary>
    ''' Cells outside 0..3 read as empty, so callers can probe past the grid.
    ''' </summary>
    Public Function lireXY(ByVal coordx As Short, ByVal coordy As Short) As Byte
        'lecture valeur case du tableau
        If coordx >= 0 And coordx < 4 And coordy >= 0 And coordy < 4 Then
            Return tableau(coordx, coordy)
        Else
            Return 0
        End If
    End Function

    Public Sub videPiece()
        Dim i, j As Byte
        'positionnement coordonnées en haut à gauche
        x = 0
        y = 0
        'remise à 0 tableau
        For i = 0 To 3
            For j = 0 To 3
                tableau(i, j) = 0
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Quarter turn: the source cell (r, c) lands at (c, 3 - r). So (0, 0) goes to (0, 3), and the
    ''' shape must be moved back to the corner.
    ''' </summary>
    Public Sub PivoterPiece()
        Dim i, j As Byte
        Dim tableau2(4, 4) As Byte
        'on copie le tableau
        For i = 0 To 3
            For j = 0 To 3
                tableau2(i, j) = tableau(3 - j, i)
            Next j
        Next i
        For i = 0 To 3
            For j = 0 To 3
                tableau(i, j) = tableau2(i, j)
            Next j
        Next i
        ' The rotation counter cycles 0..3.
        rotation += CByte(1)
        If rotation = 4 Then
            rotation = 0
        End If
        calePiece()
    End Sub

    ''' <summary>
    ''' This is the inverse of PivoterPiece: the source (r, c) lands at (3 - c, r), so (0, 0) goes
    ''' to (3, 0).
    ''' </summary>
    Public Sub AntiPivoterPiece()
        Dim i, j As Byte
        Dim tableau2(4, 4) As Byte
        'on copie le tableau
        For i = 0 To 3
            For j = 0 To 3
                tableau2(i, j) = tableau(j, 3 - i)
            Next j
        Next i
        For i = 0 To 3
            For j = 0 To 3
                tableau(i, j) = tableau2(i, j)
            Next j
        Next i
        calePiece()
        ' Going up to 4 first keeps the Byte from going below zero.
        If rotation = 0 Then
            rotation = 4
        End If
        rotation -= CByte(1)

    End Sub

    ''' <summary>
    ''' Rows move up until row 0 has a cell, then columns move left until column 0 has a cell.
    ''' </summary>
    Public Sub calePiece()
        ' cale la piece en haut a gauche du tableau
        ' autant de mouvement vers le haut que de lignes vides en haut du tableau
        ' autant de mouvement vers la gauche que de lignes vides à gauche du tableau
        Dim i As Byte

        While tableau(0, 3) + tableau(0, 2) + tableau(0, 1) + tableau(0, 0) = 0
            For i = 0 To 3
                tableau(i, 0) = tableau(i + 1, 0)
                tableau(i, 1) = tableau(i + 1, 1)
                tableau(i, 2) = tableau(i + 1, 2)
                tableau(i, 3) = tableau(i + 1, 3)
            Next i
            tableau(3, 0) = 0
            tableau(3, 1) = 0
            tableau(3, 2) = 0
            tableau(3, 3) = 0
        End While
        While tableau(3, 0) + tableau(2, 0) + tableau(1, 0) + tableau(0, 0) = 0
            For i = 0 To 3
                tableau(0, i) = tableau(0, i + 1)
                tableau(1, i) = tableau(1, i + 1)
                tableau(2, i) = tableau(2, i + 1)
                tableau(3, i) = tableau(3, i + 1)
            Next i
            tableau(0, 3) = 0
            tableau(1, 3) = 0
            tableau(2, 3) = 0
            tableau(3, 3) = 0
        End While
    End Sub

    Public Sub bouge(ByVal mvx As Short, ByVal mvy As Short)
        'deplace la piece du nombre de case indiquee dans mvx et mvy sur les axes x et y
        x += mvx
        y += mvy
    End Sub

    ''' <summary>
    ''' Only sets cells, so the grid must be cleared first. A numero outside 1..7 leaves it empty.
    ''' </summary>
    Public Sub formesTetris()
        'definit les differentes forme possibles pour une piece
        If numero = 1 Then '  _|_
            tableau(0, 0) = 1
            tableau(0, 1) = 1
            tableau(0, 2) = 1
            tableau(1, 1) = 1
        End If
        If numero = 2 Then '  Z forme
            tableau(0, 0) = 1
            tableau(0, 1) = 1
            tableau(1, 1) = 1
            tableau(1, 2) = 1
        End If
        If numero = 3 Then ' S forme
            tableau(0, 2) = 1
            tableau(0, 1) = 1
            tableau(1, 0) = 1
            tableau(1, 1) = 1
        End If

        If numero = 4 Then '  L forme
            tableau(0, 0) = 1
            tableau(0, 1) = 1
            tableau(0, 2) = 1
            tableau(1, 0) = 1
        End If
        If numero = 5 Then ' J forme
            tableau(1, 0) = 1
            tableau(1, 1) = 1
            tableau(1, 2) = 1
            tableau(0, 0) = 1
        End If
        If numero = 6 Then '  trait forme
            tableau(0, 0) = 1
            tableau(0, 1) = 1
            tableau(0, 2) = 1
            tableau(0, 3) = 1
        End If
        If numero = 7 Then '  O forme
            tableau(0, 0) = 1
            tableau(0, 1) = 1
            tableau(1, 0) = 1
            tableau(1, 1) = 1
        End If
    End Sub

    Public Sub copiePiece(ByVal autrePiece As piece)
        'copie autrePiece dans la piece courante
        Dim i, j As Byte
        x = autrePiece.lireX()
        y = autrePiece.lireY()
        rotation = autrePiece.lireRotation()
        For i = 0 To 3
            For j = 0 To 3
                tableau(i, j) = autrePiece.lireXY(i, j)
            Next j
        Next i
        numero = autrePiece.lireNumero()
    End Sub

    ''' <summary>
    ''' videPiece puts x and y at 0. They are set to 1 afterwards.
    ''' </summary>
    Public Sub initpiece()
        'initialisation routine d'une nouvelle piece
        videPiece()
        x = 1
        y = 1
        rotation = 0
        ' Rnd() is in [0, 1), so the result is 1..7. For example, 0.99 gives 7.93, truncated to 7.
        Randomize()
        numero = CShort(Int((7 * Rnd()) + 1))
        formesTetris()
        calePiece()
    End Sub

End Class
