''' <summary>
''' Runs a 2048-style sliding-tile game on a 4×4 Integer grid, where the value 1 marks an empty cell
''' and any other value is a tile. Each arrow key or direction button follows the same path. It
''' snapshots the board, score and Scambio_ok for a one-step undo, then runs a direction sweep that
''' shifts and merges tiles and adds each merge to the score. If the sweep set Scambio_ok, it places
''' a new 2 and redraws the board. Visualizza_Immagine_Celle2048 maps each cell to an ImageList
''' picture, stores a beaten record in My.Settings and clears Scambio_ok, so the next move must set
''' it again. CreaSchema4X4Classic2048 must build the PictureBox array before any redraw, and a
''' timer plus two buttons add a move clock and a scripted auto-play.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Stato_eventi is compared against these values; while it is Azzerato, Random_Matrice4x4_2048
    ''' places two starting tiles and then switches it to Avviato.
    ''' </summary>
    Enum Stato
        Azzerato = 0
        Avviato = 1
        Completato = 2
        Errato = 3
    End Enum

    ''' <summary>
    ''' Timer1_Tick keeps resetting Partenza while mosse is 0, so the shown time counts from the
    ''' first move.
    ''' </summary>
    Public Tempo As DateTime
    Public Partenza As DateTime = DateTime.Now
    ''' <summary>
    ''' Button1_Click checks this after each auto-play round, and Button2_Click clears it to stop
    ''' the run.
    ''' </summary>
    Public AutoOn As Boolean = False
    ''' <summary>
    ''' After the ReDim in CreaSchema4X4Classic2048, entry 0 stays Nothing and entries 1 to 16 hold
    ''' the cells row by row.
    ''' </summary>
    Public Mat4x4Pict_2048(-1) As PictureBox  ' indici da 0 a 16 '  Matrice 4x4
    ''' <summary>
    ''' Bounds are 0 to 4, but every loop uses only 1 to 4; Matrice_Back1 has the same layout and
    ''' holds the board from before the last move.
    ''' </summary>
    Public Matrice4x4(4, 4) As Integer
    Public Matrice_Back1(4, 4) As Integer
    Public Potenze_del_2() As Integer = {2, 4, 8, 16, 32, 64, 128, 256, 512, 1024, 2048, 4096, 8192}
    ''' <summary>
    ''' Holds a Stato value as an Integer; Load and AzzeraToolStripMenuItem_Click set it to Azzerato
    ''' so a new board starts with two tiles.
    ''' </summary>
    Public Stato_eventi As Integer
    Public Punteggio As Integer
    Public mosse As Integer
    Public Record As Integer
    Public Giocatore As String
    Public Max_Potenza_Raggiunta As Integer
    Public Ultima_Potenza As Integer
    Public Nuovo_Record As Boolean
    ''' <summary>
    ''' Set True by a sweep when a tile shifts or merges during the counted passes, and set False at
    ''' the end of every redraw; the move handlers only spawn a tile and redraw while it is True.
    ''' </summary>
    Public Scambio_ok As Boolean
    Public Scambio_ok_Back As Boolean
    ''' <summary>
    ''' Score before the last move, put back by undo together with the board.
    ''' </summary>
    Public Punteggio_Back As Integer
    ''' <summary>
    ''' Guards the move handlers against re-entry while their Application.DoEvents calls let other
    ''' clicks and keys run.
    ''' </summary>
    Public Mossa_In_Corso As Boolean

    ''' <summary>
    ''' An entry is zeroed when its goal sound has played, or at start when the saved Max_Valore
    ''' equals it. No code in this form restores an entry, so each goal sound plays at most once per
    ''' run.
    ''' </summary>
    Public Obiettivi_Punteggio() As Integer = New Integer(2) {2048, 4096, 8192}  '- Target  al raggiungimento dei quali di solito il gioco termina -'
    ''' <summary>
    ''' Fixed Windows media files play for a full grid, a new record and a notification; the goal
    ''' and merge sounds come from project resources.
    ''' </summary>
    Dim Suono_Griglia_Piena As New System.Media.SoundPlayer("C:\Windows\Media\chord.wav")
    Dim Suono_Record As New System.Media.SoundPlayer("C:\Windows\Media\tada.wav")
    Dim Suono_Notifica As New System.Media.SoundPlayer("C:\Windows\Media\notify.wav")
    Dim Suono_Obiettivo As New System.Media.SoundPlayer(My.Resources.win)
    Dim Suono_Somma As New System.Media.SoundPlayer(My.Resources.VGOMyMove)

    ''' <summary>
    ''' Order matters here: the grid controls must exist before the first redraw, and the undo copy
    ''' is seeded after the starting tiles, so an undo before the first move keeps the starting
    ''' board.
    ''' </summary>
    Private Sub Form1_2048_Game_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Nuovo_Record = False
        Scambio_ok = True
        Scambio_ok_Back = True

        Inizializza_Matrice2048(Matrice4x4)
        Stato_eventi = Stato.Azzerato

        Application.DoEvents()
        CreaSchema4X4Classic2048()
        Application.DoEvents()
        Random_Matrice4x4_2048(Matrice4x4)
        Application.DoEvents()
        Visualizza_Immagine_Celle2048(Matrice4x4)
        Application.DoEvents()
        Copia_Matrice2048(Matrice4x4, Matrice_Back1)
        Application.DoEvents()

        Me.Text = Me.Text + " v.3.0.1 "

        Me.TextBox_Nome.BackColor = Color.Yellow
    End Sub

    ''' <summary>
    ''' Lays out 16 square boxes of 84 pixels with 2-pixel gaps, from left 13 and top 12. Cell
    ''' number = (row-1)*4 + column. For example, row 2, column 3 is cell 7, at left 13+2*86 = 185
    ''' and top 12+86 = 98.
    ''' </summary>
    Sub CreaSchema4X4Classic2048()

        Dim n_riga As Integer
        Dim Left_colonna As Integer
        Dim Lato_cella As Integer
        Dim Top_riga As Integer
        Dim n_cella As Integer
        ' Clearing first keeps a repeated call from stacking a second grid on top of the first.
        Panel1.Controls.Clear()
        ReDim Mat4x4Pict_2048(16)

        n_cella = 0
        Top_riga = 12

        Lato_cella = 84
        For n_riga = 1 To 4  ''-
            Left_colonna = 13
            For n_Colonna = 1 To 4  'Colonne
                n_cella = n_cella + 1
                Mat4x4Pict_2048(n_cella) = New PictureBox
                Mat4x4Pict_2048(n_cella).AutoSize = False
                Mat4x4Pict_2048(n_cella).Font = New System.Drawing.Font("Arial", 12, FontStyle.Bold)
                Mat4x4Pict_2048(n_cella).Size = New Size(Lato_cella, Lato_cella)
                Mat4x4Pict_2048(n_cella).Location = New Point(Left_colonna, Top_riga)
                Mat4x4Pict_2048(n_cella).BackColor = System.Drawing.Color.Bisque
                Mat4x4Pict_2048(n_cella).ForeColor = System.Drawing.Color.Maroon
                Mat4x4Pict_2048(n_cella).Name = "Cella_" & n_riga.ToString & "-" & n_Colonna.ToString
                Mat4x4Pict_2048(n_cella).Text = n_Colonna.ToString
                ' The "row-column" Tag is the only link that Visualizza_Immagine_Celle2048 uses to
                ' find the matrix cell for each box.
                Mat4x4Pict_2048(n_cella).Tag = n_riga.ToString & "-" & n_Colonna.ToString
                Mat4x4Pict_2048(n_cella).BackgroundImageLayout = ImageLayout.Center
                Panel1.Controls.Add(Mat4x4Pict_2048(n_cella))
                ' Each step moves 86 pixels: the cell side plus the gap.
                Left_colonna = Left_colonna + Lato_cella + 2
            Next
            Top_riga = Top_riga + Lato_cella + 2
        Next

    End Sub

    ''' <summary>
    ''' cambia_colore_P runs whether or not anything moved, so every accepted press adds one to
    ''' mosse.
    ''' </summary>
    Private Sub But_UP_Click(sender As Object, e As EventArgs) Handles But_UP.Click
        ' A key or click that comes through Application.DoEvents while a move runs is dropped, so
        ' it cannot move the tiles in the middle of a sweep.
        If Mossa_In_Corso Then Exit Sub
        Mossa_In_Corso = True
        ' Keeps the board, the score and the Scambio_ok flag from before the move, giving a single
        ' level of undo.
        Copia_Matrice2048(Matrice4x4, Matrice_Back1)  '''' salva la matrice prima della mossa
        Scambio_ok_Back = Scambio_ok
        Punteggio_Back = Punteggio
        Application.DoEvents()

        Elabora_Matrice4x4_UP(Matrice4x4)

        Application.DoEvents()
        ' AzzeraToolStripMenuItem_Click leaves this True after its redraw, so the first press
        ' after a new game spawns a tile even when the sweep changed nothing.
        If Scambio_ok Then
            Random_Matrice4x4_2048(Matrice4x4)
            Application.DoEvents()
            Visualizza_Immagine_Celle2048(Matrice4x4)
            Application.DoEvents()
        End If

        cambia_colore_P(sender)
        Mossa_In_Corso = False

    End Sub

    ''' <summary>
    ''' Same guarded sequence as But_UP_Click, using the Down sweep.
    ''' </summary>
    Private Sub But_Down_Click(sender As Object, e As EventArgs) Handles But_Down.Click

        If Mossa_In_Corso Then Exit Sub
        Mossa_In_Corso = True
        Copia_Matrice2048(Matrice4x4, Matrice_Back1)
        Scambio_ok_Back = Scambio_ok
        Punteggio_Back = Punteggio
        Application.DoEvents()

        Elabora_Matrice4x4_Down(Matrice4x4)

        Application.DoEvents()
        If Scambio_ok Then
            Random_Matrice4x4_2048(Matrice4x4)
            Application.DoEvents()
            Visualizza_Immagine_Celle2048(Matrice4x4)
            Application.DoEvents()
        End If

        cambia_colore_P(sender)
        Mossa_In_Corso = False

    End Sub

    ''' <summary>
    ''' Same guarded sequence as But_UP_Click, using the Right sweep.
    ''' </summary>
    Private Sub But_R_Click(sender As Object, e As EventArgs) Handles But_R.Click
        If Mossa_In_Corso Then Exit Sub
        Mossa_In_Corso = True
        Copia_Matrice2048(Matrice4x4, Matrice_Back1)   '' salva la matrice prima della mossa
        Scambio_ok_Back = Scambio_ok
        Punteggio_Back = Punteggio
        Application.DoEvents()

        Elabora_Matrice4x4_Right(Matrice4x4)  '' chiamata a subroutine principale

        Application.DoEvents()
        If Scambio_ok Then
            Random_Matrice4x4_2048(Matrice4x4)
            Application.DoEvents()
            Visualizza_Immagine_Celle2048(Matrice4x4)
            Application.DoEvents()
        End If

        cambia_colore_P(sender)
        Mossa_In_Corso = False
    End Sub

    ''' <summary>
    ''' Same guarded sequence as But_UP_Click, using the Left sweep.
    ''' </summary>
    Private Sub But_L_Click(sender As Object, e As EventArgs) Handles But_L.Click
        If Mossa_In_Corso Then Exit Sub
        Mossa_In_Corso = True
        Copia_Matrice2048(Matrice4x4, Matrice_Back1)   '' salva la matrice prima della mossa
        Scambio_ok_Back = Scambio_ok
        Punteggio_Back = Punteggio
        Application.DoEvents()

        Elabora_Matrice4x4_Left(Matrice4x4)

        Application.DoEvents()
        If Scambio_ok Then
            Random_Matrice4x4_2048(Matrice4x4)
            Application.DoEvents()
            Visualizza_Immagine_Celle2048(Matrice4x4)

            Application.DoEvents()

        End If

        cambia_colore_P(sender)
        Mossa_In_Corso = False

    End Sub

    Private Sub Back1PassoToolStrip_Click(sender As Object, e As EventArgs) Handles Back1PassoToolStrip.Click
        ' Only the board, Punteggio and Scambio_ok are restored. Max_Potenza_Raggiunta keeps its
        ' value, and a second undo restores the same saved board again.
        Copia_Matrice2048(Matrice_Back1, Matrice4x4)   '' ripristina la matrice prima della mossa
        Punteggio = Punteggio_Back
        Application.DoEvents()
        Visualizza_Immagine_Celle2048(Matrice4x4)
        Scambio_ok = Scambio_ok_Back
        ' If undo brings mosse back to 0, Timer1_Tick starts resetting Partenza again, which
        ' restarts the clock.
        mosse = mosse - 1

    End Sub

    ''' <summary>
    ''' Each arrow key focuses its button and calls the handler with that button as sender, so
    ''' cambia_colore_P can highlight it. The function returns True for every key, reporting each
    ''' one as handled at form level.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        Application.DoEvents()
        Select Case keyData
            Case Keys.Down
                But_Down.Focus()
                But_Down_Click(Me.But_Down, New EventArgs)

            Case Keys.Up
                But_UP.Focus()
                But_UP_Click(Me.But_UP, New EventArgs)

            Case Keys.Left
                But_L.Focus()
                But_L_Click(Me.But_L, New EventArgs)

            Case Keys.Right
                But_R.Focus()
                But_R_Click(Me.But_R, New EventArgs)
        End Select

        Return True
    End Function

    ''' <summary>
    ''' Mid from character 5 strips the four-character prefix of the button name; for example,
    ''' "But_Down" gives "Down". sender.Name is resolved late-bound, so sender must have a Name
    ''' member. A name that matches no case leaves all four buttons white.
    ''' </summary>
    Sub cambia_colore_P(ByVal sender As Object)
        Dim selezionato As String
        selezionato = Mid(sender.Name, 5)
        But_L.BackColor = Color.White
        But_R.BackColor = Color.White
        But_UP.BackColor = Color.White
        But_Down.BackColor = Color.White

        Select Case selezionato

            Case "L"
                But_L.BackColor = Color.Aquamarine
            Case "R"
                But_R.BackColor = Color.Aquamarine
            Case "UP"
                But_UP.BackColor = Color.Aquamarine
            Case "Down"
                But_Down.BackColor = Color.Aquamarine
        End Select

        ' The move counter is kept here, so it counts presses rather than board changes.
        mosse = mosse + 1

    End Sub

    ''' <summary>
    ''' Called once per merge with the new tile value. The 200 ms Sleep blocks the UI thread, so a
    ''' move with three merges stalls for about 600 ms. The checks use exact equality on the running
    ''' maximum, and zeroing the goal entry makes each sound fire once.
    ''' </summary>
    Sub Verifica_Ultima_Potenza(ByVal P As Integer)
        Application.DoEvents()
        Threading.Thread.Sleep(200)
        Ultima_Potenza = P
        If Ultima_Potenza > Max_Potenza_Raggiunta Then
            Max_Potenza_Raggiunta = Ultima_Potenza
        End If

        If Max_Potenza_Raggiunta = 2048 And Obiettivi_Punteggio(0) = 2048 Then
            Suono_Obiettivo.Play()
            Obiettivi_Punteggio(0) = 0
        End If

        If Max_Potenza_Raggiunta = 4096 And Obiettivi_Punteggio(1) = 4096 Then
            Suono_Obiettivo.Play()
            Obiettivi_Punteggio(1) = 0
        End If

        If Max_Potenza_Raggiunta = 8192 And Obiettivi_Punteggio(2) = 8192 Then
            Suono_Obiettivo.Play()
            Obiettivi_Punteggio(2) = 0
        End If
        Application.DoEvents()

    End Sub


    ''' <summary>
    ''' Runs NumericUpDown1.Value passes from the bottom row upward. Each pass shifts a tile down
    ''' into an empty cell below it, merges in passes 0 and 2 only, then shifts again. A final loop
    ''' compacts the columns until nothing moves. Example for one column, top to bottom [1,4,2,2]:
    ''' pass 0 merges the bottom pair into 4 (+4 points), then slides the 4 down to give [1,1,4,4].
    ''' If there are at least three passes, pass 2 merges those into 8 (+8 points).
    ''' </summary>
    Sub Elabora_Matrice4x4_Down(ByRef Matr2048(,) As Integer)
        Dim riga, Colonna As Integer  '' indici
        Dim i As Integer

        i = 0
        ' With a value of 0 no pass runs and only the compaction loop acts. With 1 or 2 there is a
        ' single merging pass.
        While i < NumericUpDown1.Value
            For riga = 4 To 2 Step -1
                For Colonna = 1 To 4

                    ' Shifting before comparing closes a gap, so two equal tiles separated by an
                    ' empty cell can meet in this same step.
                    If Matr2048(riga, Colonna) = 1 And Matr2048(riga - 1, Colonna) > 1 Then 'sposta Up
                        Matr2048(riga, Colonna) = Matr2048(riga - 1, Colonna)
                        Matr2048(riga - 1, Colonna) = 1
                        Scambio_ok = True
                    End If

                    ' The lower cell doubles and the upper becomes empty. The merged value is
                    ' added to Punteggio and passed on for the goal checks.
                    If i = 0 Or i = 2 Then  'somma 
                        If Matr2048(riga, Colonna) = Matr2048(riga - 1, Colonna) And Matr2048(riga, Colonna) > 1 Then
                            Matr2048(riga, Colonna) *= 2
                            Matr2048(riga - 1, Colonna) = 1
                            Punteggio = Punteggio + Matr2048(riga, Colonna)
                            Scambio_ok = True
                            Suono_Somma.Play()
                            Application.DoEvents()
                            Verifica_Ultima_Potenza(Matr2048(riga, Colonna))
                        End If

                    End If

                    ' Fills the cell vacated by a merge, or a gap left earlier in the pass, with
                    ' the tile above it.
                    If Matr2048(riga, Colonna) = 1 And Matr2048(riga - 1, Colonna) > 1 Then  'sposta Up
                        Matr2048(riga, Colonna) = Matr2048(riga - 1, Colonna)
                        Matr2048(riga - 1, Colonna) = 1
                        Scambio_ok = True
                    End If

                Next

            Next

            i = i + 1
        End While

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        i = 1
        ' The flag i repeats whole sweeps until one moves nothing; this loop changes neither
        ' Scambio_ok nor the score.
        While i = 1
            i = 0
            For riga = 4 To 2 Step -1   ''4--2 -1
                For Colonna = 1 To 4    ''1--4

                    If Matr2048(riga, Colonna) = 1 And Matr2048(riga - 1, Colonna) > 1 Then 'Down
                        Matr2048(riga, Colonna) = Matr2048(riga - 1, Colonna)
                        Matr2048(riga - 1, Colonna) = 1
                        i = 1
                    End If

                Next

            Next

        End While

    End Sub


    ''' <summary>
    ''' Mirror of the Down sweep: rows run top to bottom and each cell pulls from the row below
    ''' (riga + 1). Columns are independent, so their right-to-left order does not change the
    ''' result.
    ''' </summary>
    Sub Elabora_Matrice4x4_UP(ByRef Matr2048(,) As Integer)

        Dim riga, Colonna As Integer  '' indici
        Dim i As Integer

        i = 0
        While i < NumericUpDown1.Value
            For riga = 1 To 3 Step +1
                For Colonna = 4 To 1 Step -1

                    If Matr2048(riga, Colonna) = 1 And Matr2048(riga + 1, Colonna) > 1 Then 'sposta Down
                        Matr2048(riga, Colonna) = Matr2048(riga + 1, Colonna)
                        Matr2048(riga + 1, Colonna) = 1
                        Scambio_ok = True
                    End If

                    If i = 0 Or i = 2 Then  'somma 
                        If Matr2048(riga, Colonna) = Matr2048(riga + 1, Colonna) And Matr2048(riga, Colonna) > 1 Then
                            Matr2048(riga, Colonna) *= 2
                            Matr2048(riga + 1, Colonna) = 1
                            Punteggio = Punteggio + Matr2048(riga, Colonna)
                            Scambio_ok = True
                            Suono_Somma.Play()
                            Application.DoEvents()
                            Verifica_Ultima_Potenza(Matr2048(riga, Colonna))
                        End If

                    End If

                    If Matr2048(riga, Colonna) = 1 And Matr2048(riga + 1, Colonna) > 1 Then 'sposta Down
                        Matr2048(riga, Colonna) = Matr2048(riga + 1, Colonna)
                        Matr2048(riga + 1, Colonna) = 1
                        Scambio_ok = True
                    End If

                Next

            Next

            i = i + 1
        End While

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        i = 1
        While i = 1
            i = 0
            For riga = 1 To 3
                For Colonna = 4 To 1 Step -1    ''1--4

                    If Matr2048(riga, Colonna) = 1 And Matr2048(riga + 1, Colonna) > 1 Then 'Down
                        Matr2048(riga, Colonna) = Matr2048(riga + 1, Colonna)
                        Matr2048(riga + 1, Colonna) = 1
                        i = 1
                    End If

                Next

            Next

        End While

    End Sub

    ''''''''''''''''''''''''''''''''''''''''''LEFT''''''''''''''''''''''''''''''''''''''''''''''''
    Sub Elabora_Matrice4x4_Left(ByRef Matr2048(,) As Integer)

        ' Mirror of the Down sweep along rows: each cell pulls from its right neighbour (Colonna +
        ' 1), scanning columns 1 to 3 so tiles gather at the left edge.
        Dim riga, Colonna As Integer  '' indici
        Dim i As Integer

        i = 0
        While i < NumericUpDown1.Value
            For riga = 1 To 4   'riga
                For Colonna = 1 To 3  'Colonna

                    If Matr2048(riga, Colonna) = 1 And Matr2048(riga, Colonna + 1) > 1 Then 'Left    ''(1, 2)
                        Matr2048(riga, Colonna) = Matr2048(riga, Colonna + 1)
                        Matr2048(riga, Colonna + 1) = 1
                        Scambio_ok = True
                    End If

                    If i = 0 Or i = 2 Then  'somma  ''2
                        If Matr2048(riga, Colonna) = Matr2048(riga, Colonna + 1) And Matr2048(riga, Colonna) > 1 Then
                            Matr2048(riga, Colonna) *= 2
                            Matr2048(riga, Colonna + 1) = 1
                            Punteggio = Punteggio + Matr2048(riga, Colonna)
                            Scambio_ok = True
                            Suono_Somma.Play()
                            Application.DoEvents()
                            Verifica_Ultima_Potenza(Matr2048(riga, Colonna))
                        End If

                    End If

                    If Matr2048(riga, Colonna) = 1 And Matr2048(riga, Colonna + 1) > 1 Then 'Left    ''(1, 2)
                        Matr2048(riga, Colonna) = Matr2048(riga, Colonna + 1)
                        Matr2048(riga, Colonna + 1) = 1
                        Scambio_ok = True
                    End If

                Next

            Next

            i = i + 1
        End While

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        i = 1
        While i = 1
            i = 0
            For riga = 1 To 4
                For Colonna = 1 To 3

                    If Matr2048(riga, Colonna) = 1 And Matr2048(riga, Colonna + 1) > 1 Then 'Left
                        Matr2048(riga, Colonna) = Matr2048(riga, Colonna + 1)
                        Matr2048(riga, Colonna + 1) = 1
                        i = 1
                    End If

                Next  ''  colonna

            Next  '' riga

        End While

    End Sub

    ''' <summary>
    ''' Mirror of the Left sweep: columns run 4 down to 2 and each cell pulls from its left
    ''' neighbour, so tiles gather at the right edge.
    ''' </summary>
    Sub Elabora_Matrice4x4_Right(ByRef Matr2048(,) As Integer)

        Dim riga, Colonna As Integer  '' indici
        Dim i As Integer

        i = 0
        While i < NumericUpDown1.Value
            For riga = 1 To 4   'riga
                For Colonna = 4 To 2 Step -1  'Colonna

                    If Matr2048(riga, Colonna) = 1 And Matr2048(riga, Colonna - 1) > 1 Then 'right
                        Matr2048(riga, Colonna) = Matr2048(riga, Colonna - 1)
                        Matr2048(riga, Colonna - 1) = 1
                        Scambio_ok = True
                    End If

                    If i = 0 Or i = 2 Then  'somma 
                        If Matr2048(riga, Colonna) = Matr2048(riga, Colonna - 1) And Matr2048(riga, Colonna) > 1 Then
                            Matr2048(riga, Colonna) *= 2
                            Matr2048(riga, Colonna - 1) = 1
                            Punteggio = Punteggio + Matr2048(riga, Colonna)
                            Scambio_ok = True
                            Suono_Somma.Play()
                            Application.DoEvents()
                            Verifica_Ultima_Potenza(Matr2048(riga, Colonna))
                        End If

                    End If

                    If Matr2048(riga, Colonna) = 1 And Matr2048(riga, Colonna - 1) > 1 Then 'right
                        Matr2048(riga, Colonna) = Matr2048(riga, Colonna - 1)
                        Matr2048(riga, Colonna - 1) = 1
                        Scambio_ok = True
                    End If

                Next  ''  colonna

            Next  '' riga

            i = i + 1
        End While

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        i = 1
        While i = 1
            i = 0
            For riga = 1 To 4
                For Colonna = 4 To 2 Step -1

                    If Matr2048(riga, Colonna) = 1 And Matr2048(riga, Colonna - 1) > 1 Then 'right
                        Matr2048(riga, Colonna) = Matr2048(riga, Colonna - 1)
                        Matr2048(riga, Colonna - 1) = 1
                        i = 1
                    End If

                Next  ''  colonna

            Next  '' riga

        End While

    End Sub

    ''' <summary>
    ''' Empties every playable cell by setting it to 1. It then zeroes the goal matching the saved
    ''' record's highest tile, so reaching that tile again plays no goal sound.
    ''' </summary>
    Sub Inizializza_Matrice2048(ByRef Matr2048(,) As Integer)
        Dim Riga, colonna As Integer
        For Riga = 1 To 4
            For colonna = 1 To 4
                Matr2048(Riga, colonna) = 1
            Next
        Next

        Select Case My.Settings.Max_Valore

            Case 2048
                Obiettivi_Punteggio(0) = 0
            Case 4096
                Obiettivi_Punteggio(1) = 0
            Case 8192
                Obiettivi_Punteggio(2) = 0
            Case Else

        End Select

    End Sub

    ''' <summary>
    ''' Copies from the first argument into the second; only indices 1 to 4 are copied.
    ''' </summary>
    Sub Copia_Matrice2048(ByRef Matr2048(,) As Integer, ByRef CopiaMatrice(,) As Integer)
        Dim Riga, colonna As Integer
        For Riga = 1 To 4
            For colonna = 1 To 4
                CopiaMatrice(Riga, colonna) = Matr2048(Riga, colonna)
            Next
        Next
    End Sub

    '''''''''''''''''''''''--------   RANDOM MATRICE    -------------''''''''''''''''''''''''''''''
    Sub Random_Matrice4x4_2048(ByRef Matr2048(,) As Integer)
        ' Picks random cells until it finds an empty one and sets it to 2. In the Azzerato state
        ' it switches to Avviato and loops once more, so a new board gets two tiles and every
        ' later call adds one.
        Dim Generatore_random_x_y As New Random()
        Dim x, y As Integer
        Dim Vet_Random_x() As Integer = {1, 2, 3, 4}
        Dim Vet_Random_y() As Integer = {1, 2, 3, 4}
        Dim casella_libera As Boolean
        Dim i, k As Integer
        Application.DoEvents()
        ' The scan for an empty cell comes first, because the retry loop below would never end on
        ' a full board.
        casella_libera = False
        For i = 1 To 4
            For k = 1 To 4
                If Matr2048(i, k) = 1 Then casella_libera = True
            Next
        Next

        ' With no empty cell it plays the full-grid sound, shows a message and returns without
        ' placing a tile.
        If casella_libera = False Then
            Threading.Thread.Sleep(100)
            Suono_Griglia_Piena.Play()
            Application.DoEvents()
            MsgBox(" Non ci sono coppie possibili, Cambia pulsante o Ritenta ")
            Return
        End If

        Do

            ' Next(0, 4) returns 0 to 3, which indexes the arrays and gives coordinates 1 to 4.
            x = Vet_Random_x(Generatore_random_x_y.Next(0, 4))
            y = Vet_Random_y(Generatore_random_x_y.Next(0, 4))


            If Matr2048(x, y) = 1 Then
                Matr2048(x, y) = 2
            Else
                Continue Do
            End If

            If Stato_eventi <> Stato.Azzerato Then Exit Do
            Stato_eventi = Stato.Avviato

            Application.DoEvents()

        Loop

    End Sub

    '''''''''''''''''''''''--------            ''''''''''''''''''''''''''''''
    Sub Visualizza_Immagine_Celle2048(ByRef Matr2048(,) As Integer)
        ' For each of the 16 boxes, it searches all 16 "i-k" keys for the one equal to the box's
        ' Tag, then shows the picture for that cell's value.
        Dim valore_cella As Integer
        Dim n_cella As Integer = 1
        Dim cella_corr, cella_2048 As String


        Do
            cella_corr = Mat4x4Pict_2048(n_cella).Tag
            For i = 1 To 4
                For k = 1 To 4
                    cella_2048 = i & "-" & k
                    If cella_2048 = cella_corr Then
                        valore_cella = Matr2048(i, k)

                        ' A tile value of 2^(n+1) uses image n; for example, 64 = 2^6 uses image
                        ' 5. A value of 1 clears the picture, and any value not listed leaves the
                        ' previous image in place.
                        Select Case valore_cella
                            Case Is = 1

                                Mat4x4Pict_2048(n_cella).Image = Nothing
                            Case Is = 2
                                Mat4x4Pict_2048(n_cella).Image = ImageList1.Images.Item(0)
                            Case Is = 4
                                Mat4x4Pict_2048(n_cella).Image = ImageList1.Images.Item(1)
                            Case Is = 8
                                Mat4x4Pict_2048(n_cella).Image = ImageList1.Images.Item(2)
                            Case Is = 16
                                Mat4x4Pict_2048(n_cella).Image = ImageList1.Images.Item(3)
                            Case Is = 32
                                Mat4x4Pict_2048(n_cella).Image = ImageList1.Images.Item(4)
                            Case Is = 64
                                Mat4x4Pict_2048(n_cella).Image = ImageList1.Images.Item(5)
                            Case Is = 128
                                Mat4x4Pict_2048(n_cella).Image = ImageList1.Images.Item(6)
                            Case Is = 256
                                Mat4x4Pict_2048(n_cella).Image = ImageList1.Images.Item(7)
                            Case Is = 512
                                Mat4x4Pict_2048(n_cella).Image = ImageList1.Images.Item(8)
                            Case Is = 1024
                                Mat4x4Pict_2048(n_cella).Image = ImageList1.Images.Item(9)
                            Case Is = 2048
                                Mat4x4Pict_2048(n_cella).Image = ImageList1.Images.Item(10)
                            Case Is = 4096
                                Mat4x4Pict_2048(n_cella).Image = ImageList1.Images.Item(11)
                            Case Is = 8192
                                Mat4x4Pict_2048(n_cella).Image = ImageList1.Images.Item(12)
                        End Select
                    End If
                Next
            Next

            n_cella = n_cella + 1

        Loop Until n_cella > 16

        ' Max_Potenza_Raggiunta is 0 after load and matches no case here, so PictureBox1 keeps its
        ' image until the first merge.
        Select Case Max_Potenza_Raggiunta

            Case Is = 2
                PictureBox1.Image = ImageList1.Images.Item(0)
            Case Is = 4
                PictureBox1.Image = ImageList1.Images.Item(1)
            Case Is = 8
                PictureBox1.Image = ImageList1.Images.Item(2)
            Case Is = 16
                PictureBox1.Image = ImageList1.Images.Item(3)
            Case Is = 32
                PictureBox1.Image = ImageList1.Images.Item(4)
            Case Is = 64
                PictureBox1.Image = ImageList1.Images.Item(5)
            Case Is = 128
                PictureBox1.Image = ImageList1.Images.Item(6)
            Case Is = 256
                PictureBox1.Image = ImageList1.Images.Item(7)
            Case Is = 512
                PictureBox1.Image = ImageList1.Images.Item(8)
            Case Is = 1024
                PictureBox1.Image = ImageList1.Images.Item(9)
            Case Is = 2048
                PictureBox1.Image = ImageList1.Images.Item(10)
            Case Is = 4096
                PictureBox1.Image = ImageList1.Images.Item(11)
            Case Is = 8192
                PictureBox1.Image = ImageList1.Images.Item(12)

        End Select
        ' Every redraw that finds the score above the saved record stores the score, moves, name
        ' and highest tile, then saves the settings at once.
        If Punteggio > My.Settings.Record Then
            Giocatore = TextBox_Nome.Text
            My.Settings.Record = Punteggio
            My.Settings.Mosse_Rec = mosse
            My.Settings.Nome = Giocatore
            My.Settings.Max_Valore = Max_Potenza_Raggiunta
            ''''''''''''''
            My.Settings.Save()
            Application.DoEvents()
            Threading.Thread.Sleep(200)

            ' Nuovo_Record is never cleared in this form, so the record sound and red label happen
            ' only once per run.
            If Not Nuovo_Record Then
                Nuovo_Record = True

                Suono_Record.Play()

                Label1.ForeColor = Color.Red
                Application.DoEvents()
            End If
        End If

        Label1.Text = "Punteggio Record: " & My.Settings.Record
        Label2.Text = "Mosse: " & My.Settings.Mosse_Rec
        Label3.Text = "Record di: " & My.Settings.Nome
        Label4.Text = "Max_Val: " & My.Settings.Max_Valore

        TSLabel_Stato.Text = "Stato: Punteggio " & Punteggio & "   Mosse " & mosse

        Me.Refresh()

        ' Clearing the flag after drawing means the next move must shift or merge something before
        ' a new tile appears.
        Scambio_ok = False
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Starts a new game: score and moves go to zero, the highest tile restarts at 2, and the
    ''' Azzerato state makes the next spawn place two tiles. The Obiettivi_Punteggio entries are not
    ''' restored.
    ''' </summary>
    Private Sub AzzeraToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AzzeraToolStripMenuItem.Click

        Stato_eventi = Stato.Azzerato
        Punteggio = 0
        mosse = 0
        Max_Potenza_Raggiunta = 2
        Inizializza_Matrice2048(Matrice4x4)
        Random_Matrice4x4_2048(Matrice4x4)
        Visualizza_Immagine_Celle2048(Matrice4x4)
        ' Seeds the undo copy, as at load, so undo before the first move keeps the new game.
        Copia_Matrice2048(Matrice4x4, Matrice_Back1)
        Punteggio_Back = Punteggio
        Scambio_ok = True
    End Sub

    Private Sub EsciToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EsciToolStripMenuItem.Click
        ' The settings are saved first because End stops the program immediately.
        My.Settings.Save()
        End
    End Sub

    ''' <summary>
    ''' Hides this form and shows LoginForm1 in its place.
    ''' </summary>
    Private Sub TextBox_Nome_Click(sender As Object, e As EventArgs) Handles TextBox_Nome.Click
        Me.Visible = False
        LoginForm1.Show()  '  Aggiorna nuovo record
    End Sub

    Private Sub Timer1_Tick(eventSender As Object, eventArgs As EventArgs) Handles Timer1.Tick
        If mosse = 0 Then
            lblInfo.Text = DateTime.Now.ToString
            Partenza = DateTime.Now
        Else
            ' The difference in days since Partenza becomes a DateTime whose time part is the
            ' elapsed time; for example, 90 seconds is 90/86400 of a day, which shows as 00:01:30.
            Tempo = DateTime.FromOADate(DateTime.Now.ToOADate - Partenza.ToOADate)
            lblInfo.Text = "Tempo:        " & Tempo
        End If
    End Sub

    ''' <summary>
    ''' Plays a fixed script of 14 moves per round for up to 250 rounds, and adds an Up move on
    ''' rounds 100 and 200. Button2 can stop it only because the handlers' DoEvents calls process
    ''' its click; AutoOn is checked once per round, so a stop takes effect at the end of the
    ''' current round.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        AutoOn = True

        For k = 1 To 250
            But_Down_Click(But_Down, New EventArgs)
            But_Down_Click(But_Down, New EventArgs)
            But_Down_Click(But_Down, New EventArgs)
            But_Down_Click(But_Down, New EventArgs)
            But_L_Click(But_L, New EventArgs)
            But_L_Click(But_L, New EventArgs)
            But_L_Click(But_L, New EventArgs)
            But_Down_Click(But_Down, New EventArgs)
            But_Down_Click(But_Down, New EventArgs)
            But_Down_Click(But_Down, New EventArgs)
            But_Down_Click(But_Down, New EventArgs)
            But_R_Click(But_R, New EventArgs)
            But_R_Click(But_R, New EventArgs)
            But_R_Click(But_R, New EventArgs)
            If Not AutoOn Then Exit For
            If k Mod 100 = 0 Then But_UP_Click(But_UP, New EventArgs)

        Next
    End Sub

    ''' <summary>
    ''' Clearing AutoOn stops Button1_Click's loop after its current round.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        AutoOn = False
    End Sub
End Class
