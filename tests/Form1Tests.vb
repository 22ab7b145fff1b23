''' <summary>
''' Tests of what a player does, run on Form1's default instance as the program shows it, with
''' HOME in a temporary folder (My.Settings) and the working folder of stubs/run (the sounds).
''' </summary>
Public Class Form1Tests

    ' Shows Form1 as the program does (its Load makes the board), runs the test, then disposes it.
    Private Sub Gioca(azione As Action(Of Form1))
        ' Reading the default instance builds a fresh form for each test, because the Finally
        ' block below set the previous one to Nothing.
        Dim f = Gioco.Forms.Form1
        f.Show()
        ' Lets the messages queued by Show run before the test touches the board.
        Application.DoEvents()
        Try
            azione(f)
        Finally
            ' Runs even when an assertion fails, so the next test never inherits a used board.
            Gioco.Forms.Form1 = Nothing
        End Try
    End Sub

    ' Cells 1 to 16 row by row; 1 is an empty cell.
    Private Sub Imposta(f As Form1, ParamArray celle() As Integer)
        ' Cell i goes to row i \ 4 + 1 and column i Mod 4 + 1, so i = 5 lands on (2,2); celle
        ' needs at least 16 values.
        For i = 0 To 15
            f.Matrice4x4(i \ 4 + 1, i Mod 4 + 1) = celle(i)
        Next
    End Sub

    ''' <summary>
    ''' Counts tiles: cells holding more than 1, since 1 marks an empty cell.
    ''' </summary>
    Private Function Tessere(f As Form1) As Integer
        Dim n = 0
        For Each v In f.Matrice4x4
            If v > 1 Then n += 1
        Next
        Return n
    End Function

    ' An arrow key as Windows hands it to the form.
    Private Sub Premi(f As Form1, tasto As Keys)
        ' ProcessCmdKey is protected, so it is reached by reflection; the Message is a default
        ' value and only the key carries information.
        GetType(Form1).GetMethod("ProcessCmdKey", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, New Object() {New Message(), tasto})
    End Sub

    Private Sub Clicca(c As Control)
        ' TextBox has no PerformClick, so the protected OnClick is invoked to raise Click.
        GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, New Object() {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' A Windows Forms timer ticks on this thread only when messages are pumped, so this loop pumps
    ''' for 1.3 seconds, sleeping 20 ms per turn to avoid spinning.
    ''' </summary>
    Private Sub AttendiTimer()
        Dim fine = DateTime.Now.AddMilliseconds(1300)
        While DateTime.Now < fine
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>
    ''' Saves the given record with everything else cleared, so the next Form1 Load reads these
    ''' values.
    ''' </summary>
    Private Sub AzzeraRecord(record As Integer)
        Gioco.Settings.Record = record
        Gioco.Settings.Mosse_Rec = 0
        Gioco.Settings.Nome = ""
        Gioco.Settings.Max_Valore = 0
        Gioco.Settings.Save()
    End Sub

    ''' <summary>
    ''' Compares pixels rather than references, so two separate Image objects with equal content
    ''' match; sizes are checked first so GetPixel stays in range.
    ''' </summary>
    Private Sub StessaImmagine(attesa As Image, vista As Image)
        Dim a = New Bitmap(attesa), b = New Bitmap(vista)
        Assert.Equal(a.Size, b.Size)
        For x = 0 To a.Width - 1
            For y = 0 To a.Height - 1
                Assert.Equal(a.GetPixel(x, y).ToArgb(), b.GetPixel(x, y).ToArgb())
            Next
        Next
    End Sub

    <Fact>
    Public Sub Avvio_DueTessereDa2ERecordDaMySettings()
        AzzeraRecord(77)
        Gioca(Sub(f)
                  Assert.Equal("2048 the Game v.3.0.1 ", f.Text)
                  Assert.Equal(2, Tessere(f))
                  For i = 1 To 16
                      Dim v = f.Matrice4x4((i - 1) \ 4 + 1, (i - 1) Mod 4 + 1)
                      ' In a single-line If, both statements after Else belong to Else, so every
                      ' non-2 cell must be empty and have no image.
                      If v = 2 Then StessaImmagine(f.ImageList1.Images(0), f.Mat4x4Pict_2048(i).Image) Else Assert.Equal(1, v) : Assert.Null(f.Mat4x4Pict_2048(i).Image)
                  Next
                  Assert.Equal("Punteggio Record: 77", f.Label1.Text)
              End Sub)
    End Sub

    ''' <summary>
    ''' Two 2s at (r1,c1) and (r2,c2) must merge into (r,c); for example, Left with (2,2) and (2,3)
    ''' gives 4 at (2,1), and only that direction's button is highlighted.
    ''' </summary>
    <Theory>
    <InlineData(Keys.Left, 2, 2, 2, 3, 2, 1, "But_L")>
    <InlineData(Keys.Right, 2, 2, 2, 3, 2, 4, "But_R")>
    <InlineData(Keys.Up, 2, 2, 3, 2, 1, 2, "But_UP")>
    <InlineData(Keys.Down, 2, 2, 3, 2, 4, 2, "But_Down")>
    Public Sub Mossa_UnisceContaEAggiungeUnaTessera(tasto As Keys, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer, r As Integer, c As Integer, pulsante As String)
        Gioca(Sub(f)
                  ' Starts from an all-empty board, so after the move the merged 4 and one new
                  ' tile make two tiles.
                  Imposta(f, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1)
                  f.Matrice4x4(r1, c1) = 2
                  f.Matrice4x4(r2, c2) = 2
                  Premi(f, tasto)
                  Assert.Equal(4, f.Matrice4x4(r, c))
                  Assert.Equal(4, f.Punteggio)
                  Assert.Equal(2, Tessere(f))
                  Assert.Equal(1, f.mosse)
                  Assert.StartsWith("Stato: Punteggio 4 ", f.TSLabel_Stato.Text)
                  For Each nome In {"But_L", "But_R", "But_UP", "But_Down"}
                      ' Only the pressed direction's button turns Aquamarine, and the other three
                      ' stay White.
                      Assert.Equal(If(nome = pulsante, Color.Aquamarine, Color.White), f.Controls(nome).BackColor)
                  Next
              End Sub)
    End Sub

    <Fact>
    Public Sub Mossa_UnTastoDuranteLUnioneNonEntraNellaMossa()
        Gioca(Sub(f)
                  Dim prima() = {2, 2, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1}
                  Imposta(f, prima)
                  ' Presses Right at the first DoEvents after the merge of the Left move.
                  Dim t As New Timer With {.Interval = 1}
                  ' Fires during a DoEvents inside the Left move and returns until the score shows
                  ' that the merge has happened.
                  AddHandler t.Tick, Sub()
                                         If f.Punteggio = 0 Then Return
                                         t.Stop()
                                         Premi(f, Keys.Right)
                                     End Sub
                  t.Start()
                  Premi(f, Keys.Left)
                  t.Dispose()
                  ' The Left result stands alone: one move, and Matrice_Back1 still holds the
                  ' board from before Left.
                  Assert.Equal(4, f.Matrice4x4(1, 1))
                  Assert.Equal(2, Tessere(f))
                  Assert.Equal(1, f.mosse)
                  For i = 0 To 15
                      Assert.Equal(prima(i), f.Matrice_Back1(i \ 4 + 1, i Mod 4 + 1))
                  Next
              End Sub)
    End Sub

    <Fact>
    Public Sub MossaSenzaCambi_NonAggiungeTessere()
        Gioca(Sub(f)
                  ' A lone 2 already in the left column cannot move, so no tile is added and the
                  ' score stays 0.
                  Imposta(f, 2, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1)
                  f.But_L.PerformClick()
                  Assert.Equal(1, Tessere(f))
                  Assert.Equal(0, f.Punteggio)
              End Sub)
    End Sub

    <Fact>
    Public Sub LivelloSweep_Da1Unione_Da4DueUnioni()
        Gioca(Sub(f)
                  ' At level 1 only one merge per row happens: 2,2,4 becomes 4,4 and scores 4.
                  f.NumericUpDown1.Value = 1
                  Imposta(f, 2, 2, 4, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1)
                  f.But_L.PerformClick()
                  Assert.Equal({4, 4}, {f.Matrice4x4(1, 1), f.Matrice4x4(1, 2)})
                  Assert.Equal(4, f.Punteggio)

                  ' At level 4 the row merges again: 2,2 becomes 4, then 4,4 becomes 8, adding 4 +
                  ' 8 to the 4 already scored, for 16.
                  f.NumericUpDown1.Value = 4
                  Imposta(f, 2, 2, 4, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1)
                  f.But_L.PerformClick()
                  Assert.Equal(8, f.Matrice4x4(1, 1))
                  Assert.Equal(4 + 4 + 8, f.Punteggio)
              End Sub)
    End Sub

    <Fact>
    Public Sub Indietro_RiportaLaMatricePrimaDellaMossa()
        Gioca(Sub(f)
                  Dim prima() = {2, 2, 1, 1, 1, 4, 1, 1, 1, 1, 1, 1, 8, 1, 1, 1}
                  Imposta(f, prima)
                  f.But_L.PerformClick()
                  ' Undo restores the board from before the move and resets moves and score to 0.
                  f.Back1PassoToolStrip.PerformClick()
                  For i = 0 To 15
                      Assert.Equal(prima(i), f.Matrice4x4(i \ 4 + 1, i Mod 4 + 1))
                  Next
                  Assert.Equal(0, f.mosse)
                  Assert.Equal(0, f.Punteggio)
              End Sub)
    End Sub

    <Fact>
    Public Sub Azzera_NuovaPartitaConDueTessere()
        Gioca(Sub(f)
                  Imposta(f, 2, 2, 4, 8, 16, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1)
                  f.But_L.PerformClick()
                  ' Reset starts a new game with two tiles, zero score and zero moves.
                  f.AzzeraToolStripMenuItem.PerformClick()
                  Assert.Equal(2, Tessere(f))
                  Assert.Equal(0, f.Punteggio)
                  Assert.Equal(0, f.mosse)
              End Sub)
    End Sub

    <Fact>
    Public Sub Record_SalvatoSoloQuandoSuperato()
        AzzeraRecord(5)
        Gioca(Sub(f)
                  ' Merging 2,2 scores 4, below the record of 5, so nothing is saved and the label
                  ' keeps its colour.
                  Imposta(f, 2, 2, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1)
                  f.But_L.PerformClick()
                  Assert.Equal(5, Gioco.Settings.Record)
                  Assert.NotEqual(Color.Red, f.Label1.ForeColor)

                  ' Merging 4,4 adds 8 for a total of 12, above 5, so the record is saved and
                  ' Label1 turns red.
                  Imposta(f, 4, 4, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1)
                  f.But_L.PerformClick()
                  Assert.Equal(Color.Red, f.Label1.ForeColor)
              End Sub)
        ' Reload rereads the saved settings, proving the record was written by Save and not only
        ' set in memory.
        Gioco.Settings.Reload()
        Assert.Equal({12, 1, 8}, {Gioco.Settings.Record, Gioco.Settings.Mosse_Rec, Gioco.Settings.Max_Valore})
        Assert.Equal("Nome_Giocatore_1", Gioco.Settings.Nome)
        Gioca(Sub(f)
                  ' A new form shows the saved record in its four labels.
                  Assert.Equal({"Punteggio Record: 12", "Mosse: 1", "Record di: Nome_Giocatore_1", "Max_Val: 8"},
                               {f.Label1.Text, f.Label2.Text, f.Label3.Text, f.Label4.Text})
              End Sub)
    End Sub

    <Fact>
    Public Sub Nome_DaLoginForm1AlRecord()
        AzzeraRecord(0)
        Gioca(Sub(f)
                  ' Clicking the name box hides Form1 and shows LoginForm1; Cancel leaves the name
                  ' unchanged.
                  Clicca(f.TextBox_Nome)
                  Assert.False(f.Visible)
                  Gioco.Forms.LoginForm1.UsernameTextBox.Text = "Bruno"
                  Gioco.Forms.LoginForm1.Cancel.PerformClick()
                  Assert.True(f.Visible)
                  Assert.Equal("Nome_Giocatore_1", f.TextBox_Nome.Text)

                  Clicca(f.TextBox_Nome)
                  Assert.True(Gioco.Forms.LoginForm1.Visible)
                  Gioco.Forms.LoginForm1.UsernameTextBox.Text = "Anna"
                  ' OK copies the typed name into TextBox_Nome, and closing LoginForm1 shows Form1
                  ' again.
                  Gioco.Forms.LoginForm1.OK.PerformClick()
                  Assert.True(f.Visible)
                  Assert.Equal("Anna", f.TextBox_Nome.Text)

                  ' With the record at 0, this move's score of 4 beats it, so the saved record
                  ' carries the new name.
                  Imposta(f, 2, 2, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1)
                  f.But_L.PerformClick()
                  Assert.Equal("Anna", Gioco.Settings.Nome)
              End Sub)
    End Sub

    <Fact>
    Public Sub TesseraMassima_InPictureBox1EObiettivo2048Segnato()
        Gioca(Sub(f)
                  ' 1024 + 1024 gives 2048, drawn with image 10 in the cell and in PictureBox1,
                  ' and its goal slot is set to 0 to mark it reached.
                  Imposta(f, 1024, 1024, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1)
                  f.But_L.PerformClick()
                  StessaImmagine(f.ImageList1.Images(10), f.Mat4x4Pict_2048(1).Image)
                  StessaImmagine(f.ImageList1.Images(10), f.PictureBox1.Image)
                  Assert.Equal({0, 4096, 8192}, f.Obiettivi_Punteggio)
              End Sub)
    End Sub

    <Fact>
    Public Sub Obiettivi_QuelloDelMaxValoreSalvatoGiaSegnato()
        AzzeraRecord(0)
        ' Set in memory after the Save, yet Load already reads it and marks the 4096 goal as
        ' reached.
        Gioco.Settings.Max_Valore = 4096
        Gioca(Sub(f) Assert.Equal({2048, 0, 8192}, f.Obiettivi_Punteggio))
    End Sub

    <Fact>
    Public Sub Computer_StopFermaIlGiocoDopoIlGiro()
        Gioca(Sub(f)
                  ' Queues the Stop click, which runs only when the computer's play pumps
                  ' messages; the play then ends after its current round.
                  f.BeginInvoke(New Action(AddressOf f.Button2.PerformClick))
                  f.Button1.PerformClick()
                  Assert.False(f.AutoOn)
                  Assert.Equal(14, f.mosse)
              End Sub)
    End Sub

    <Fact>
    Public Sub Orologio_PrimaLOraPoiIlTempoDallaPrimaMossa()
        Gioca(Sub(f)
                  AttendiTimer()
                  ' Before any move, lblInfo shows a time of day that parses as a date.
                  Assert.True(DateTime.TryParse(f.lblInfo.Text, Nothing))
                  Imposta(f, 2, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1)
                  ' Moving the lone 2 starts the game clock, so the label then shows elapsed time.
                  f.But_R.PerformClick()
                  AttendiTimer()
                  Assert.StartsWith("Tempo:", f.lblInfo.Text)
              End Sub)
    End Sub
End Class
