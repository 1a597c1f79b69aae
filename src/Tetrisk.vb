' Runs a falling-block game on a form. A Button1 click creates a puits, starts a one-second timer
' and redraws the well. While jeuDemarre is set, each tick reads the interval and statistics from
' the puits and tries to move the piece down one row. When the piece cannot move down, the tick
' incorporates it and checks for game over. Keys reach GestionClavier through Button1.KeyDown, so
' Button1 must keep the focus. The choisi flag makes the autopilot choose only once per piece.
Option Strict On

Public Class Tetrisk
    Private monPuits As puits
    Private jeuDemarre As Boolean
    Private jeuEnPause As Boolean
    Private nombreLignes As Byte ' nombre de lignes depuis le début de la partie
    Private score As Integer
    Private PiloteAutomatique As Boolean
    ''' <summary>
    ''' Set after ChoisitJeuProf1 runs. It is cleared when a piece is incorporated or the autopilot
    ''' is toggled, so a choice is made once per falling piece.
    ''' </summary>
    Private choisi As Boolean

    Private maProchainePIece As piece

    <STAThread()> Public Shared Sub Main()
        Application.Run(My.Forms.Tetrisk)
    End Sub


    Public Sub New()
        MyBase.New()

        'Cet appel est requis par le Concepteur Windows Form.
        InitializeComponent()

        'Ajoutez le code d'initialisation après l'appel à InitializeComponent

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' A click during a game does not restart it. After game over jeuDemarre is false, so the
        ' next click builds a fresh puits.
        If Not jeuDemarre Then
            DebutDeJeu()
            jeuDemarre = True
        End If

        ' Keeps the focus on Button1 so that its KeyDown keeps feeding GestionClavier.
        Button1.Focus()
        monPuits.afficher()
    End Sub

    Private Sub DebutDeJeu()
        monPuits = New puits()
        monPuits.initPuits(Me)
        jeuEnPause = False
        ' Only the first tick waits 1000 ms. Each tick then replaces the interval with the one
        ' held by monPuits.
        Timer1.Interval = 1000
        Timer1.Start()
        ToolStripStatusLabel1.Text = "Game On"
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If jeuDemarre Then
            ' The interval is reread on every tick, so changes made by the Add and Subtract keys
            ' apply from the next tick.
            Timer1.Interval = monPuits.lireTempsIntervalle
            ToolStripStatusLabel1.Text = CStr(monPuits.lireLignes()) + " lignes - niveau" + CStr(monPuits.lireNiveau()) + " - Temps = " + CStr(monPuits.lireTempsIntervalle())
            Label1.Text = "Trous : " + CStr(monPuits.compteTrous)
            Label2.Text = "HMoy : " + CStr(monPuits.hauteurMoyenne)
            Label3.Text = "EcMoy : " + CStr(monPuits.ecartsHauteurMoyenne(monPuits.hauteurMoyenne))
            Label4.Text = "eval : " + CStr(monPuits.evaluePosition)
            Label5.Text = "nombre Cols : " + CStr(monPuits.compteCols)
            If (PiloteAutomatique And Not choisi) Then
                monPuits.ChoisitJeuProf1()
                choisi = True
            End If

            ' A false result from bougepiece means the piece cannot go down. Only then is it
            ' incorporated and the next piece handled.
            If (Not monPuits.bougepiece(0, 1)) Then
                monPuits.incorporePiece()
                choisi = False
                If (monPuits.estGameOver()) Then
                    ' The timer is left running, but with jeuDemarre false every later tick and
                    ' key press does nothing until Button1 starts a new game.
                    jeuDemarre = False
                    ToolStripStatusLabel1.Text = "Game Over"
                    MsgBox(CStr(monPuits.lireLignes()) + " lignes - niveau" + CStr(monPuits.lireNiveau))
                End If
            End If
            monPuits.afficher()
        End If

    End Sub

    Private Sub button1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Button1.KeyDown
        GestionClavier(e)

    End Sub

    ' The arrow keys would otherwise move the focus away and never reach Button1.KeyDown.
    Private Sub Button1_PreviewKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles Button1.PreviewKeyDown
        e.IsInputKey = True
    End Sub

    Private Sub GestionClavier(ByVal e As System.Windows.Forms.KeyEventArgs)
        If (jeuDemarre) Then
            Select Case e.KeyCode
                Case (Windows.Forms.Keys.P)
                    ' Clearing choisi lets a freshly enabled autopilot choose a move on the next
                    ' tick.
                    PiloteAutomatique = Not PiloteAutomatique
                    choisi = False
                Case Windows.Forms.Keys.PageUp, Windows.Forms.Keys.Up, Windows.Forms.Keys.NumPad8, Windows.Forms.Keys.NumPad9
                    monPuits.antiPivoterPiece()
                    monPuits.afficher()
                Case Windows.Forms.Keys.Home, Windows.Forms.Keys.NumPad7
                    monPuits.pivoterPiece()
                    monPuits.afficher()
                Case Windows.Forms.Keys.Down, Windows.Forms.Keys.NumPad2
                    monPuits.bougepiece(0, 1)
                    ' Restarting the timer keeps a tick from following a manual drop right away. A
                    ' paused game stays paused.
                    Timer1.Stop()
                    If Not jeuEnPause Then Timer1.Start()
                    monPuits.afficher()
                Case Windows.Forms.Keys.Left, Windows.Forms.Keys.NumPad4
                    monPuits.bougepiece(-1, 0)
                    monPuits.afficher()
                Case Windows.Forms.Keys.Right, Windows.Forms.Keys.NumPad6
                    monPuits.bougepiece(1, 0)
                    monPuits.afficher()
                Case (Windows.Forms.Keys.Add)
                    ' Add, Subtract and Space do not redraw here. The change shows at the next
                    ' tick's call to afficher.
                    monPuits.ajouteUnniveau()
                Case (Windows.Forms.Keys.Subtract)
                    monPuits.augmenteTempsIntervalle()
                Case (Windows.Forms.Keys.Space)
                    monPuits.chutePiece()
                Case (Windows.Forms.Keys.Escape)
                    ' Pausing only stops the timer. Since GestionClavier checks jeuDemarre alone,
                    ' arrow keys still move and rotate the piece while paused.
                    jeuEnPause = Not (jeuEnPause)
                    If (jeuEnPause) Then
                        Timer1.Stop()
                    Else
                        Timer1.Start()
                    End If
            End Select
        End If
    End Sub

End Class
