' Runs a railway-alignment check on the current Civil alignment and produces both a text report in
' the temp folder and a result tree in the palette. verificaFerroviaria reads the alignment's
' attached XDATA limits, records a summary entry, then walks the alignment entities in order. Each
' line, arc, spiral or compound segment is sent to the matching verifica routine along with the
' same writer, tree collection and speed limits, so all output shares one report and one
' m_listaDati list. The IconaNodo and ScriviPuntoInizialeFinale helpers set node icons and write
' start and end coordinates for those routines.
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.Civil.DatabaseServices
Imports AcApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.Colors
Imports System.IO

Partial Public Class mirafen
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication

    '''
    ''' Analizza automaticamente il tracciato presente nel disegno
    '''
    Public Sub verificaFerroviaria()

        ' Without an alignment nothing else runs; all later steps read m_Alignment, m_Database and
        ' myPalette, so GetCivilObject must run before the transaction is started.
        If m_Alignment IsNot Nothing Then

            'inizializzo gli oggetti Civil
            GetCivilObject()

            'recupero una transazione sul database
            Using tr As Transaction = m_Database.TransactionManager.StartTransaction

                'ridefinisco l'Alignment
                m_Alignment = tr.GetObject(m_Alignment.ObjectId, OpenMode.ForRead)

                'GESTIONE OUTPUT

                'definizione nome file di output
                m_ReportFileName = System.IO.Path.GetTempPath() & "Verifica_Ferroviaria.txt"

                'writer sul file
                Dim writer As StreamWriter

                'tento accesso al file di output
                Try
                    ' The StreamWriter constructor overwrites any previous
                    ' Verifica_Ferroviaria.txt, so each run's report replaces the last one.
                    writer = New StreamWriter(m_ReportFileName)
                Catch ex As Exception
                    'errore apertura file
                    MsgBox("ERRORE: non riesco a creare il file di output '" & m_ReportFileName & "'", vbCritical, "ERRORE")
                    ' Leaving here is inside the Using block, so the transaction is still
                    ' disposed; the palette has not been prepared yet at this point.
                    Exit Sub
                End Try

                ' The palette is prepared only after the report file is open, so a failed file
                ' open leaves the previous results visible.
                FormRisultatiAnalisi_Prepara()

                'indice dell'entità corrente
                Dim i As Integer = 0

                ' The same Catch covers the header writes, the XDATA reads and the whole entity
                ' loop, so a failure anywhere ends the run after closing the writer.
                Try

                    'chiave del nodo corrente
                    Dim nodo As String

                    writer.WriteLine()
                    writer.WriteLine("=============================================")
                    writer.WriteLine("Analisi del tracciato")
                    writer.WriteLine("=============================================")
                    writer.WriteLine("Nome del tracciato: " & m_Alignment.Name)
                    writer.WriteLine("=============================================")


                    'conto le entità dell'allineamento
                    Dim conta_entita As Object = m_Alignment.Entities.Count - 1

                    'ottiene le velocità di progetto
                    Dim velocita = m_Alignment.DesignSpeeds

                    'inizilizza la lista dei dati dell'ultima analisi
                    m_listaDati = New List(Of datiEnt)

                    'carico le informazioni del tracciato
                    Dim circolazioneTracciato = ReadObjectXDATA("T")
                    ' The values read here travel as text in the summary and report; the four
                    ' limits below are converted to Double and passed unchanged to every verifica
                    ' call.
                    Dim trafficoTracciato = ReadObjectXDATA("Traffico")

                    ' Only the exact text "Traffico misto" sets the flag; any other value,
                    ' including an empty one, leaves it False.
                    Dim trafficoTracciatoMisto = False
                    If trafficoTracciato = "Traffico misto" Then
                        trafficoTracciatoMisto = True
                    ElseIf trafficoTracciato = "Traffico viaggiatori" Then
                        trafficoTracciatoMisto = False
                    End If

                    ' vmax and vmin are handed to every verifica routine in the loop as the
                    ' alignment-wide speed range.
                    Dim vminTracciato As Double = ReadObjectXDATA("Vmin")
                    Dim vmaxTracciato As Double = ReadObjectXDATA("Vmax")
                    Dim imaxTracciato As Double = ReadObjectXDATA("Imax")
                    Dim emaxTracciato As Double = ReadObjectXDATA("Emax")

                    'calcolo la lunghezza del tracciato
                    Dim LunghezzaTracciato As Double = m_Alignment.EndingStation - m_Alignment.StartingStation

                    'definisco il nodo che conterra i dati del tracciato
                    Dim nodoTracciato As System.Windows.Forms.TreeNode = myPalette.TreeViewRisultati.Nodes.Add("Dati Tracciato")

                    'creo l'entità dati
                    Dim dati As New datiEnt
                    'inizializzo
                    dati.progressive = New Dictionary(Of String, String)
                    ' Each datiEnt carries its own dictionaries; the summary entry never gets an
                    ' editabili collection from this method.
                    dati.verifiche = New Dictionary(Of String, List(Of String))

                    'chiave del nodo corrente
                    nodo = "-1"
                    'associo al nodo il Path univoco
                    nodoTracciato.Tag = nodo
                    'associo la progressiva
                    dati.pos = nodo
                    'tipo/titolo
                    dati.tipo = "Tracciato"
                    ' Dictionary.Add throws on a repeated key; the keys below are all distinct,
                    ' and "Vmax" and "VMin" differ in case.
                    dati.progressive.Add("Iniziale", ScriviProgressiva(m_Alignment.StartingStation))
                    dati.progressive.Add("Finale", ScriviProgressiva(m_Alignment.EndingStation))
                    ' Math.Round defaults to rounding half to even, so 2.5 mm rounds to 2 and 3.5
                    ' mm rounds to 4 in the IMax and Emax values.
                    dati.progressive.Add("Vmax", Math.Round(vmaxTracciato, 2) & "Km/h")
                    dati.progressive.Add("VMin", Math.Round(vminTracciato, 2) & "Km/h")
                    dati.progressive.Add("IMax", Math.Round(imaxTracciato, 0) & "mm")
                    dati.progressive.Add("Emax", Math.Round(emaxTracciato, 0) & "mm")
                    dati.progressive.Add("Lunghezza", Math.Round(LunghezzaTracciato, 4) & "m")
                    dati.progressive.Add("Circolazione", circolazioneTracciato)
                    dati.progressive.Add("Traffico", trafficoTracciato)
                    'aggiungo i dati alla lista dati
                    m_listaDati.Add(dati)

                    writer.WriteLine()
                    writer.WriteLine("Dati Tracciato: " & m_Alignment.Name & ", da progressiva " & m_Alignment.StartingStation & " a " & m_Alignment.EndingStation & " [Lunghezza=" & Math.Round(LunghezzaTracciato, 4) & "m]")
                    writer.WriteLine("       > Circolazione = " & circolazioneTracciato)
                    writer.WriteLine("       > Traffico = " & trafficoTracciato)
                    writer.WriteLine("       > VMin = " & Math.Round(vminTracciato, 2) & "Km/h")
                    writer.WriteLine("       > VMax = " & Math.Round(vmaxTracciato, 2) & "Km/h")
                    writer.WriteLine("       > IMax = " & Math.Round(imaxTracciato, 0) & "mm")
                    writer.WriteLine("       > Emax = " & Math.Round(emaxTracciato, 0) & "mm")


                    'ciclo sulle entita dell'allineamento nel disegno
                    For indice As Object = 0 To conta_entita Step 1

                        'definisco indice
                        i = indice

                        'recupero l'entita corrente
                        Dim entita As AlignmentEntity = m_Alignment.Entities.GetEntityByOrder(indice)

                        'tipo dell'entità corrente
                        Select Case (entita.EntityType)

                            'RETTIFILO
                            Case AlignmentEntityType.Line

                                ' The base entity is narrowed implicitly to the concrete Civil
                                ' type that matches its EntityType.
                                Dim rettilineo As AlignmentLine = entita

                                ' This short overload takes only the entity index and is used for
                                ' standalone tangents; the STS branch uses the overload with a
                                ' sub-element index.
                                verificaRettifilo(indice, rettilineo, myPalette.TreeViewRisultati.Nodes, writer, vmaxTracciato, vminTracciato)


                                'ARCO CIRCOLARE
                            Case AlignmentEntityType.Arc

                                ' The arc is passed on the same way as a tangent; sub-arcs inside
                                ' compound segments use the overload with a sub-element index.
                                Dim curva As AlignmentArc = entita

                                verificaCurva(indice, curva, myPalette.TreeViewRisultati.Nodes, writer, vmaxTracciato, vminTracciato)


                                ' CLOTOIDI E SEGMENTI SCS
                            Case AlignmentEntityType.Spiral

                                'definisco la clotoide
                                Dim clotoide As AlignmentSpiral = Nothing

                                'tento conversione in spirale
                                Try
                                    'tento conversione esplicita (la conversione implicita non funziona per AlignmentSpiral)
                                    clotoide = CType(entita, AlignmentSpiral)
                                Catch ex As Exception
                                    'conversione esplicita non riuscita
                                    'tento conversione in Segmento SCS
                                    Dim spiralscs2 As AlignmentSCS = CType(entita, AlignmentSCS)
                                End Try

                                'prova se è clotoide di flesso (tra due curve)
                                If (indice > 0) AndAlso (indice < conta_entita) AndAlso m_Alignment.Entities.GetEntityByOrder(indice - 1).EntityType = AlignmentEntityType.Arc AndAlso m_Alignment.Entities.GetEntityByOrder(indice + 1).EntityType = AlignmentEntityType.Arc Then
                                    'clotoide di flesso: non analizzata
                                Else
                                    'prova se è clotoide di uscita (preceduta da una curva)
                                    If (indice > 0) AndAlso (m_Alignment.Entities.GetEntityByOrder(indice - 1).EntityType = AlignmentEntityType.Arc) Then
                                        ' An exit spiral follows an arc. For the order Arc,
                                        ' Spiral, Line, indice is 1, the previous entity is an
                                        ' arc, and the spiral gets "f". The index checks stop
                                        ' GetEntityByOrder from reading before the first entity or
                                        ' past the last.
                                        verificaClotoide(indice, "f", clotoide, myPalette.TreeViewRisultati.Nodes, writer, vmaxTracciato, vminTracciato)
                                        'prova se è clotoide di entrata (seguita da una curva)
                                    ElseIf (indice < conta_entita) AndAlso (m_Alignment.Entities.GetEntityByOrder(indice + 1).EntityType = AlignmentEntityType.Arc) Then
                                        ' An entry spiral precedes an arc. For the order Line,
                                        ' Spiral, Arc it gets "i". A spiral with no arc on either
                                        ' side matches neither test and is not analysed.
                                        verificaClotoide(indice, "i", clotoide, myPalette.TreeViewRisultati.Nodes, writer, vmaxTracciato, vminTracciato)
                                    End If
                                End If


                                'SEGMENTO SCS
                            Case AlignmentEntityType.SpiralCurveSpiral,
                                 AlignmentEntityType.CurveSpiral,
                                 AlignmentEntityType.SpiralCurve

                                'tento conversione in Segmento SCS
                                Dim spiralscs As AlignmentSCS = CType(entita, AlignmentSCS)
                                'indice sotto elemento
                                Dim indice_sotto_elemento As Integer = 1

                                'Se la prima entita è una spirale
                                If (entita.EntityType = AlignmentEntityType.SpiralCurveSpiral) Or (entita.EntityType = AlignmentEntityType.SpiralCurve) Then
                                    'Analizza la spirale
                                    Dim spiralin As AlignmentSubEntitySpiral = spiralscs.SpiralIn
                                    ' Sub-elements are numbered from 1 inside one entity.
                                    ' SpiralCurveSpiral gives 1, 2 and 3, while CurveSpiral starts
                                    ' with the arc at 1.
                                    verificaClotoide(indice, indice_sotto_elemento, "i", spiralin, myPalette.TreeViewRisultati.Nodes, writer, vmaxTracciato, vminTracciato)
                                    indice_sotto_elemento += 1
                                End If

                                ' Every SCS variant contains the arc, so the arc is always
                                ' analysed, taking whatever sub-index the optional entry spiral
                                ' left.
                                verificaCurva(indice, indice_sotto_elemento, spiralscs.Arc, myPalette.TreeViewRisultati.Nodes, writer, vmaxTracciato, vminTracciato)
                                indice_sotto_elemento += 1

                                'Se la seconda entita è una spirale
                                If (entita.EntityType = AlignmentEntityType.SpiralCurveSpiral) Or (entita.EntityType = AlignmentEntityType.CurveSpiral) Then
                                    'Analizza la spirale
                                    Dim spiralout As AlignmentSubEntitySpiral = spiralscs.SpiralOut
                                    ' For SpiralCurve this branch is skipped, so only sub-elements
                                    ' 1 and 2 are reported.
                                    verificaClotoide(indice, indice_sotto_elemento, "f", spiralout, myPalette.TreeViewRisultati.Nodes, writer, vmaxTracciato, vminTracciato)
                                End If


                                'INVERSIONE SCS-SCS
                            Case AlignmentEntityType.SpiralCurveSpiralSpiralCurveSpiral
                                ' This reverse compound holds six sub-elements numbered 1 to 6,
                                ' and its spirals alternate entry ("i") and exit ("f") around each
                                ' of its two arcs.
                                Dim spiralscs2 As AlignmentSCSSCS = CType(entita, AlignmentSCSSCS)
                                'indice sotto elemento
                                Dim indice_sotto_elemento As Integer = 1
                                'Analizza la prima spirale
                                Dim spiralin As AlignmentSubEntitySpiral = spiralscs2.Spiral1
                                ' The index stays an integer sub-position; the caller passes the
                                ' parent entity index as well, so the pair identifies the piece.
                                verificaClotoide(indice, indice_sotto_elemento, "i", spiralin, myPalette.TreeViewRisultati.Nodes, writer, vmaxTracciato, vminTracciato)
                                indice_sotto_elemento += 1

                                'Analizza la curva
                                verificaCurva(indice, indice_sotto_elemento, spiralscs2.Arc1, myPalette.TreeViewRisultati.Nodes, writer, vmaxTracciato, vminTracciato)
                                indice_sotto_elemento += 1
                                'Analizza la seconda spirale
                                Dim spiralout As AlignmentSubEntitySpiral = spiralscs2.Spiral2
                                verificaClotoide(indice, indice_sotto_elemento, "f", spiralout, myPalette.TreeViewRisultati.Nodes, writer, vmaxTracciato, vminTracciato)
                                indice_sotto_elemento += 1
                                'Analizza la terza spirale
                                spiralin = spiralscs2.Spiral3
                                verificaClotoide(indice, indice_sotto_elemento, "i", spiralin, myPalette.TreeViewRisultati.Nodes, writer, vmaxTracciato, vminTracciato)
                                indice_sotto_elemento += 1
                                'Analizza la curva
                                verificaCurva(indice, indice_sotto_elemento, spiralscs2.Arc2, myPalette.TreeViewRisultati.Nodes, writer, vmaxTracciato, vminTracciato)
                                indice_sotto_elemento += 1
                                'Analizza la quarta spirale
                                spiralout = spiralscs2.Spiral4
                                verificaClotoide(indice, indice_sotto_elemento, "f", spiralout, myPalette.TreeViewRisultati.Nodes, writer, vmaxTracciato, vminTracciato)

                            ' This compound curve has five sub-elements: the outer spirals are
                            ' entry and exit, and the middle spiral between the two arcs goes to
                            ' verificaClotoideM, which takes no "i"/"f" role.
                            Case AlignmentEntityType.SpiralCurveSpiralCurveSpiral

                                ' Only the entity types listed in each Case reach these CType
                                ' calls, so the cast matches the declared EntityType.
                                Dim spiralscs2 As AlignmentSCSCS = CType(entita, AlignmentSCSCS)
                                'indice sotto elemento
                                Dim indice_sotto_elemento As Integer = 1
                                'Analizza la spirale
                                Dim spiralin As AlignmentSubEntitySpiral = spiralscs2.Spiral1
                                verificaClotoide(indice, indice_sotto_elemento, "i", spiralin, myPalette.TreeViewRisultati.Nodes, writer, vmaxTracciato, vminTracciato)
                                indice_sotto_elemento += 1

                                'Analizza la curva
                                verificaCurva(indice, indice_sotto_elemento, spiralscs2.Arc1, myPalette.TreeViewRisultati.Nodes, writer, vmaxTracciato, vminTracciato)
                                ' After the first arc the index is 3, the middle spiral's
                                ' position.
                                indice_sotto_elemento += 1
                                'Analizza la spirale
                                verificaClotoideM(indice, indice_sotto_elemento, spiralscs2.Spiral2, myPalette.TreeViewRisultati.Nodes, writer, vmaxTracciato, vminTracciato)
                                indice_sotto_elemento += 1
                                'Analizza la curva
                                verificaCurva(indice, indice_sotto_elemento, spiralscs2.Arc2, myPalette.TreeViewRisultati.Nodes, writer, vmaxTracciato, vminTracciato)
                                indice_sotto_elemento += 1
                                'Analizza la spirale
                                spiralin = spiralscs2.Spiral3
                                verificaClotoide(indice, indice_sotto_elemento, "f", spiralin, myPalette.TreeViewRisultati.Nodes, writer, vmaxTracciato, vminTracciato)
                                indice_sotto_elemento += 1

                                'CURVA STS
                            Case AlignmentEntityType.SpiralLineSpiral,
                                 AlignmentEntityType.SpiralLine,
                                 AlignmentEntityType.LineSpiral

                                ' SpiralLineSpiral, SpiralLine and LineSpiral share AlignmentSTS,
                                ' so the optional spirals are chosen by EntityType as in the SCS
                                ' case.
                                Dim alignsts As AlignmentSTS = Nothing

                                'conversione in segmento STS
                                alignsts = CType(entita, AlignmentSTS)
                                'indice sotto elemento
                                Dim indice_sotto_elemento As Integer = 1

                                'se inizia con una spirale
                                If (alignsts.EntityType = AlignmentEntityType.SpiralLineSpiral) Or
                                   (alignsts.EntityType = AlignmentEntityType.SpiralLine) Then

                                    'analisi della clotoide prima del rettilineo
                                    Dim clot_i As AlignmentSubEntitySpiral = alignsts.SpiralIn
                                    ' A leading spiral is numbered 1 and treated as entry ("i")
                                    ' even though a tangent, not an arc, follows it.
                                    verificaClotoide(indice, indice_sotto_elemento, "i", clot_i, myPalette.TreeViewRisultati.Nodes, writer, vmaxTracciato, vminTracciato)
                                    indice_sotto_elemento += 1
                                End If

                                'analisi del rettilineo centrale
                                verificaRettifilo(indice,
                                                  indice_sotto_elemento,
                                                  alignsts.Tangent,
                                                  myPalette.TreeViewRisultati.Nodes,
                                                  writer,
                                                  vmaxTracciato,
                                                  vminTracciato)
                                ' For LineSpiral the tangent is sub-element 1 and the trailing
                                ' spiral becomes 2.
                                indice_sotto_elemento += 1

                                'se termina con una spirale
                                If (alignsts.EntityType = AlignmentEntityType.SpiralLineSpiral) Or
                                    (alignsts.EntityType = AlignmentEntityType.LineSpiral) Then

                                    'analisi della clotoide dopo il rettilineo
                                    Dim clot_f As AlignmentSubEntitySpiral = alignsts.SpiralOut
                                    ' A trailing spiral is treated as exit ("f").
                                    verificaClotoide(indice,
                                                      indice_sotto_elemento,
                                                     "f",
                                                     clot_f,
                                                     myPalette.TreeViewRisultati.Nodes,
                                                     writer,
                                                     vmaxTracciato,
                                                     vminTracciato)

                                End If

                            ' Every entity type not listed above is reported through
                            ' elementoNonSupportato, so it still appears in the tree and report.
                            Case Else

                                ' The entity is passed as the base AlignmentEntity because no
                                ' concrete type is known here.
                                elementoNonSupportato(indice, entita, myPalette.TreeViewRisultati.Nodes, writer, vmaxTracciato, vminTracciato)

                        End Select 'fine Select del tipo di entità corrente

                    Next indice

                    ' The writer is closed before the GUI update, so the report file is complete
                    ' even if the palette code below fails.
                    writer.Close()

                    'aggiorno la palette coi dati
                    myPalette.listadati = m_listaDati
                    'tenta recupero dell'entita associata al TAG
                    Dim dati2 = m_listaDati.Find(Function(elemento) elemento.pos = nodo)
                    ' nodo is still "-1" here, and List.Find returns the first match, which is the
                    ' alignment summary added before the loop; the palette therefore opens on the
                    ' alignment data.
                    If dati2 IsNot Nothing Then
                        'GUI DATI
                        'tipo/titolo/trafficimisto
                        myPalette.lblTipoEnt.Text = dati2.tipo
                        'compila tabella progressive
                        myPalette.compilaTabella(myPalette.dgProgressive, dati2.progressive)
                        'compila tabella verifiche
                        myPalette.compilaTabellaVerifiche(myPalette.dgVerifiche, dati2.verifiche)
                        'compila tabella editabili
                        myPalette.compilaTabellaEdit(myPalette.dgEdit, dati2.editabili)
                    End If

                    ' The results form is shown only on success; the Catch path exits before this
                    ' call.
                    FormRisultatiAnalisi_Mostra()

                    'possibili errori 
                Catch ex As Exception
                    'errori generici
                    ' This reports which entity index failed. The report file keeps whatever was
                    ' written before the error.
                    MsgBox("Segmento[" & i & "] - Errore di sistema - " & ex.Message, vbCritical, "Verifica normativa")
                    ' The index i shown above is 0 if the failure happens before the loop starts.
                    writer.Close()
                    Exit Sub
                End Try
                ' Everything in this transaction was opened for reading, and aborting it discards
                ' it without committing anything.
                tr.Abort()
            End Using
        Else
            'Fine Lettura del modello
            MsgBox("Nessun Tracciato Selezionato", vbCritical, "Verifica normativa")
        End If 'se non trovo Tracciato esco automaticamente
    End Sub

    ' Definisce icona da impostare per nodo
    Private Sub IconaNodo(NodoCorrente As TreeNode, icona As String)

        'AZZURRO immagine di default
        NodoCorrente.ImageKey = icona
        ' Setting SelectedImageKey to the same key keeps the icon unchanged when the node is
        ' selected; both keys refer to the TreeView's ImageList.
        NodoCorrente.SelectedImageKey = icona

    End Sub

    ' Definisce icona da impostare per nodo
    Private Sub IconaNodoErrore(NodoCorrente As TreeNode, icona As String)

        ' The icon is applied to the node and then to every ancestor, so an error deep in the tree
        ' is visible from the collapsed root. A node at Level 2 updates three nodes.
        While True
            'AZZURRO immagine di default
            NodoCorrente.ImageKey = icona
            NodoCorrente.SelectedImageKey = icona
            'se arrivo al nodo root esco
            If NodoCorrente.Level > 0 Then
                ' Level 0 marks a root node, so the loop ends after the top-level node is updated.
                NodoCorrente = NodoCorrente.Parent
            Else

                ' A node with no parent also reports Level 0, so the loop stops there as well.
                Exit While
            End If
        End While

    End Sub

    ''' <summary>
    ''' This overload writes coordinates to both the report and two child tree nodes; it needs an
    ''' existing node to attach them to.
    ''' </summary>
    Private Sub ScriviPuntoInizialeFinale(StartPoint As Point2d, EndPoint As Point2d, NodoCorrente As TreeNode, writer As StreamWriter)

        'creo le stringhe
        Dim s1 As String = "Punto Iniziale = (" & Math.Round(StartPoint.X, 3) & "," & Math.Round(StartPoint.Y, 3) & ")"
        Dim s2 As String = "Punto Finale = (" & Math.Round(EndPoint.X, 3) & "," & Math.Round(EndPoint.Y, 3) & ")"

        writer.WriteLine("       > " & s1 & ", " & s2)

        'aggiungo punto iniziale
        Dim nodoP1 As TreeNode = NodoCorrente.Nodes.Add("P1", s1)
        ' The node Tag holds the Point2d itself rather than text, so code handling the node can
        ' read the coordinate back.
        nodoP1.Tag = StartPoint
        'aggiungo punto finale
        Dim nodoP2 As TreeNode = NodoCorrente.Nodes.Add("P2", s2)
        nodoP2.Tag = EndPoint

    End Sub

    ''' <summary>
    ''' This overload stores the same coordinates in a progressive dictionary instead of the tree,
    ''' for entries shown in the palette tables.
    ''' </summary>
    Private Sub ScriviPuntoInizialeFinale(StartPoint As Point2d, EndPoint As Point2d, ByRef datiProgressive As Dictionary(Of String, String), writer As StreamWriter)

        'creo le stringhe
        Dim s1 As String = "Punto Iniziale = (" & Math.Round(StartPoint.X, 3) & "," & Math.Round(StartPoint.Y, 3) & ")"
        Dim s2 As String = "Punto Finale = (" & Math.Round(EndPoint.X, 3) & "," & Math.Round(EndPoint.Y, 3) & ")"

        ' The numbers are joined with the current culture's decimal separator, so a comma-decimal
        ' culture can produce text such as "12,5,3,25".
        writer.WriteLine("       > " & s1 & ", " & s2)

        'aggiungo proprietà 
        datiProgressive.Add("Punto Iniziale", Math.Round(StartPoint.X, 3) & "," & Math.Round(StartPoint.Y, 3))
        'aggiungo punto finale
        datiProgressive.Add("Punto Finale", Math.Round(EndPoint.X, 3) & "," & Math.Round(EndPoint.Y, 3))

    End Sub
End Class
