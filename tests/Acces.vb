' Reads and sets the private state of the game's classes, and builds wells as Tetrisk does.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Acces
    Const Prive As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

    Function Champ(ByVal o As Object, ByVal nom As String) As Object
        Dim f = o.GetType().GetField(nom, Prive)
        If f IsNot Nothing Then Return f.GetValue(o)
        Return o.GetType().GetProperty(nom, Prive).GetValue(o, Nothing)
    End Function

    Sub Fixe(ByVal o As Object, ByVal nom As String, ByVal valeur As Object)
        o.GetType().GetField(nom, Prive).SetValue(o, valeur)
    End Sub

    Function Appel(ByVal o As Object, ByVal nom As String, ByVal ParamArray args() As Object) As Object
        Return o.GetType().GetMethod(nom, Prive).Invoke(o, args)
    End Function

    ' A well started with initPuits on a real form, with the images of the build folder.
    Function NouveauPuits() As puits
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        Dim p As New puits()
        p.initPuits(New Form())
        Return p
    End Function

    Function Grille(ByVal p As puits) As Byte(,)
        Return CType(Champ(p, "Tableau"), Byte(,))
    End Function

    ' Fills the cells of a row of the well, but for the columns named.
    Sub Remplit(ByVal p As puits, ByVal ligne As Integer, ByVal ParamArray sauf() As Integer)
        For i = 1 To 12
            If Array.IndexOf(sauf, i) < 0 Then Grille(p)(i, ligne) = 1
        Next
    End Sub

    ' Gives the falling piece the shape numero, unturned, at column x and row y.
    Function PoseForme(ByVal p As puits, ByVal numero As Short, ByVal x As Short, ByVal y As Short) As piece
        Dim m = CType(Champ(p, "maPiece"), piece)
        m.videPiece()
        Fixe(m, "numero", numero)
        Fixe(m, "rotation", CByte(0))
        m.formesTetris()
        m.bouge(x, y)
        CType(Champ(p, "maPieceTest"), piece).copiePiece(m)
        Return m
    End Function
End Module
