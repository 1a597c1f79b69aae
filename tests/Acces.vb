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
End Module
