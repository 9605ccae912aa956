' Works out and edits the design-speed segments of a Civil 3D alignment for a railway check, and
' provides the command that picks which alignment is checked. VerificaNormativa sets the shared
' field m_Alignment, and each of the other three methods works on whatever m_Alignment holds when
' it runs. leggeTratte and scriveTratte move segments between the alignment's DesignSpeeds and a
' DataGridView. Alongside each segment they keep four extra values in XDATA under the key "Tratta"
' plus the segment's SpeedNumber, stored as one comma-separated string. verificaEntitaTratte only
' reads the alignment and reports the segments that geometry entities run across.
Imports System.Collections.Generic
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Colors
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.EditorInput
Imports System.Security.AccessControl
Imports Microsoft.VisualBasic.FileIO
Imports System.Runtime.InteropServices
Imports System.Guid

Partial Public Class mirafen
    Implements IExtensionApplication
    ''' <summary>
    ''' Returns the SpeedNumbers of the segments that some entity spans. For each entity of
    ''' m_Alignment it finds the segment holding the entity's start station and the segment holding
    ''' its end station, and adds both numbers when they differ. A failure inside the scan shows a
    ''' message and still returns the numbers found up to that point.
    ''' </summary>
    Public Function verificaEntitaTratte() As List(Of Integer)
        ' Each number is added only after a Contains check, so the list keeps first-seen order and
        ' has no duplicates.
        Dim tratte As New List(Of Integer)
        GetCivilObject()
        ' punta al tracciato selezionato dal disegno usando code da AutoCAD 2025
        With m_Database.TransactionManager
            Using myT As Transaction = .StartTransaction

                ' m_Alignment must already refer to an alignment, because only its ObjectId is
                ' reused here. This reopen sits outside the Try, so a failure here reaches the
                ' caller instead of the message box.
                m_Alignment = myT.GetObject(m_Alignment.ObjectId, OpenMode.ForRead)
                Dim velocitaProgetto As Double = 0
                Try
                    Dim DesignSpeedSDC As Autodesk.Civil.DatabaseServices.DesignSpeedCollection = m_Alignment.DesignSpeeds
                    ' Indices 0 to Count-1 go through GetEntityByOrder, so the entities are taken
                    ' in their order along the alignment.
                    For i As Object = 0 To m_Alignment.Entities.Count - 1
                        Dim entita As Autodesk.Civil.DatabaseServices.AlignmentEntity = m_Alignment.Entities.GetEntityByOrder(CInt(i))
                        ' Start station of the entity's first sub-entity, used only to look up the
                        ' speed value below.
                        Dim inizioAllineamento As Double = entita.Item(0).StartStation

                        Try
                            ' A station with no readable design speed is ignored here, so the scan
                            ' goes on.
                            velocitaProgetto = DesignSpeedSDC.GetDesignSpeed(inizioAllineamento).Value
                        Catch
                        End Try

                        ' Every case casts the entity to the type that matches its kind, only to
                        ' read StartStation and EndStation. Each case then runs the same segment
                        ' lookup and the same rule for adding numbers.
                        Select Case entita.EntityType
                            Case AlignmentEntityType.Line
                                Dim retta As Autodesk.Civil.DatabaseServices.AlignmentLine = CType(entita, Autodesk.Civil.DatabaseServices.AlignmentLine)

                                ' cerca la velocita
                                Dim trattaIniziale As Integer = 0
                                Dim trattaFinale As Integer = 0

                                ' Each pair (ix, ix+1) is taken as the closed range from one
                                ' segment's station to the next. Example with segments at 0, 1000
                                ' and 2500 numbered 1, 2, 3: an entity from 800 to 1200 gets start
                                ' 1 at ix=0 and end 2 at ix=1, so 1 and 2 are added. An entity
                                ' from 1000 to 2500 gets start 1, then start 2 and end 2 at ix=1,
                                ' so nothing is added. Because the end check exits on its first
                                ' match, a start on a boundary takes the later segment and an end
                                ' on a boundary takes the earlier one.
                                For ix As Integer = 0 To DesignSpeedSDC.Count - 2
                                    If retta.StartStation >= DesignSpeedSDC(ix).Station And retta.StartStation <= DesignSpeedSDC(ix + 1).Station Then
                                        trattaIniziale = DesignSpeedSDC(ix).SpeedNumber
                                    End If
                                    If retta.EndStation >= DesignSpeedSDC(ix).Station And retta.EndStation <= DesignSpeedSDC(ix + 1).Station Then
                                        trattaFinale = DesignSpeedSDC(ix).SpeedNumber
                                        Exit For
                                    End If
                                Next
                                ' Zero means not found. This happens when a station lies before
                                ' the first segment or after the last segment's station, or when
                                ' there are fewer than two segments so the loop never ran. Both
                                ' ends then fall back to the last segment. With the example
                                ' segments, an entity from 2000 to 3000 gets start 2 and end 3, so
                                ' both are added.
                                If trattaIniziale = 0 Then
                                    trattaIniziale = DesignSpeedSDC.Last.SpeedNumber
                                End If
                                If trattaFinale = 0 Then
                                    trattaFinale = DesignSpeedSDC.Last.SpeedNumber
                                End If
                                ' Only an entity whose two ends fall in different segments
                                ' contributes. An entity lying wholly inside one segment adds
                                ' nothing.
                                If trattaIniziale <> trattaFinale Then
                                    If Not tratte.Contains(trattaIniziale) Then
                                        tratte.Add(trattaIniziale)
                                    End If
                                    If Not tratte.Contains(trattaFinale) Then
                                        tratte.Add(trattaFinale)
                                    End If

                                End If

                            ' Circular arcs use the same lookup as lines, reading their own start
                            ' and end stations.
                            Case AlignmentEntityType.Arc
                                Dim arc As Autodesk.Civil.DatabaseServices.AlignmentArc = CType(entita, Autodesk.Civil.DatabaseServices.AlignmentArc)

                                ' cerca la velocita
                                Dim trattaIniziale As Integer = 0
                                Dim trattaFinale As Integer = 0

                                For ix As Integer = 0 To DesignSpeedSDC.Count - 2
                                    If arc.StartStation >= DesignSpeedSDC(ix).Station And arc.StartStation <= DesignSpeedSDC(ix + 1).Station Then
                                        trattaIniziale = DesignSpeedSDC(ix).SpeedNumber
                                    End If
                                    If arc.EndStation >= DesignSpeedSDC(ix).Station And arc.EndStation <= DesignSpeedSDC(ix + 1).Station Then
                                        trattaFinale = DesignSpeedSDC(ix).SpeedNumber
                                        Exit For
                                    End If
                                Next
                                If trattaIniziale = 0 Then
                                    trattaIniziale = DesignSpeedSDC.Last.SpeedNumber
                                End If
                                If trattaFinale = 0 Then
                                    trattaFinale = DesignSpeedSDC.Last.SpeedNumber
                                End If
                                If trattaIniziale <> trattaFinale Then
                                    If Not tratte.Contains(trattaIniziale) Then
                                        tratte.Add(trattaIniziale)
                                    End If
                                    If Not tratte.Contains(trattaFinale) Then
                                        tratte.Add(trattaFinale)
                                    End If
                                End If


                            ' A lone spiral is first read as AlignmentSpiral. If that cast or its
                            ' lookup throws, the Catch redoes the lookup through AlignmentSCS. Any
                            ' value the first attempt already set stays unless the second attempt
                            ' overwrites it.
                            Case AlignmentEntityType.Spiral
                                Dim sc As Autodesk.Civil.DatabaseServices.AlignmentSCS = Nothing
                                Dim cv As Autodesk.Civil.DatabaseServices.AlignmentSpiral = Nothing

                                ' identifica gli estremi della progressiva
                                Dim trattaIniziale As Integer = 0
                                Dim trattaFinale As Integer = 0
                                Try
                                    cv = CType(entita, Autodesk.Civil.DatabaseServices.AlignmentSpiral)
                                    For ix As Integer = 0 To DesignSpeedSDC.Count - 2
                                        If cv.StartStation >= DesignSpeedSDC(ix).Station And cv.StartStation <= DesignSpeedSDC(ix + 1).Station Then
                                            trattaIniziale = DesignSpeedSDC(ix).SpeedNumber
                                        End If
                                        If cv.EndStation >= DesignSpeedSDC(ix).Station And cv.EndStation <= DesignSpeedSDC(ix + 1).Station Then
                                            trattaFinale = DesignSpeedSDC(ix).SpeedNumber
                                            Exit For
                                        End If
                                    Next
                                Catch
                                    ' If this cast also fails, the exception leaves the Select and
                                    ' reaches the outer Catch, which ends the whole scan.
                                    sc = CType(entita, Autodesk.Civil.DatabaseServices.AlignmentSCS)
                                    ' cerca la velocita
                                    For ix As Integer = 0 To DesignSpeedSDC.Count - 2
                                        If sc.StartStation >= DesignSpeedSDC(ix).Station And sc.StartStation <= DesignSpeedSDC(ix + 1).Station Then
                                            trattaIniziale = DesignSpeedSDC(ix).SpeedNumber

                                        End If
                                        If sc.EndStation >= DesignSpeedSDC(ix).Station And sc.EndStation <= DesignSpeedSDC(ix + 1).Station Then
                                            trattaFinale = DesignSpeedSDC(ix).SpeedNumber
                                            Exit For
                                        End If
                                    Next
                                End Try
                                If trattaIniziale = 0 Then
                                    trattaIniziale = DesignSpeedSDC.Last.SpeedNumber
                                End If
                                If trattaFinale = 0 Then
                                    trattaFinale = DesignSpeedSDC.Last.SpeedNumber
                                End If
                                If trattaIniziale <> trattaFinale Then
                                    If Not tratte.Contains(trattaIniziale) Then
                                        tratte.Add(trattaIniziale)
                                    End If
                                    If Not tratte.Contains(trattaFinale) Then
                                        tratte.Add(trattaFinale)
                                    End If
                                End If

                            ' Three composite kinds share one branch because their stations are
                            ' read through the common AlignmentCurve type.
                            Case AlignmentEntityType.SpiralCurveSpiral, AlignmentEntityType.SpiralCurve, AlignmentEntityType.CurveSpiral
                                ' identifica gli estremi della progressiva
                                Dim sc As Autodesk.Civil.DatabaseServices.AlignmentCurve = CType(entita, Autodesk.Civil.DatabaseServices.AlignmentCurve)

                                ' cerca la velocita
                                Dim trattaIniziale As Integer = 0
                                Dim trattaFinale As Integer = 0

                                For ix As Integer = 0 To DesignSpeedSDC.Count - 2

                                    If sc.StartStation >= DesignSpeedSDC(ix).Station And sc.StartStation <= DesignSpeedSDC(ix + 1).Station Then
                                        trattaIniziale = DesignSpeedSDC(ix).SpeedNumber

                                    End If
                                    If sc.EndStation >= DesignSpeedSDC(ix).Station And sc.EndStation <= DesignSpeedSDC(ix + 1).Station Then
                                        trattaFinale = DesignSpeedSDC(ix).SpeedNumber
                                        Exit For
                                    End If
                                Next
                                If trattaIniziale = 0 Then
                                    trattaIniziale = DesignSpeedSDC.Last.SpeedNumber
                                End If
                                If trattaFinale = 0 Then
                                    trattaFinale = DesignSpeedSDC.Last.SpeedNumber
                                End If
                                If trattaIniziale <> trattaFinale Then
                                    If Not tratte.Contains(trattaIniziale) Then
                                        tratte.Add(trattaIniziale)
                                    End If
                                    If Not tratte.Contains(trattaFinale) Then
                                        tratte.Add(trattaFinale)
                                    End If
                                End If


                            ' Two spiral-curve-spiral groups in a row, read as AlignmentSCSSCS,
                            ' with the same lookup.
                            Case AlignmentEntityType.SpiralCurveSpiralSpiralCurveSpiral
                                ' identifica gli estremi della progressiva
                                Dim sc As Autodesk.Civil.DatabaseServices.AlignmentSCSSCS = CType(entita, Autodesk.Civil.DatabaseServices.AlignmentSCSSCS)
                                ' cerca la velocita
                                Dim trattaIniziale As Integer = 0
                                Dim trattaFinale As Integer = 0

                                For ix As Integer = 0 To DesignSpeedSDC.Count - 2
                                    If sc.StartStation >= DesignSpeedSDC(ix).Station And sc.StartStation <= DesignSpeedSDC(ix + 1).Station Then
                                        trattaIniziale = DesignSpeedSDC(ix).SpeedNumber

                                    End If
                                    If sc.EndStation >= DesignSpeedSDC(ix).Station And sc.EndStation <= DesignSpeedSDC(ix + 1).Station Then
                                        trattaFinale = DesignSpeedSDC(ix).SpeedNumber
                                        Exit For
                                    End If
                                Next
                                If trattaIniziale = 0 Then
                                    trattaIniziale = DesignSpeedSDC.Last.SpeedNumber
                                End If
                                If trattaFinale = 0 Then
                                    trattaFinale = DesignSpeedSDC.Last.SpeedNumber
                                End If
                                If trattaIniziale <> trattaFinale Then
                                    If Not tratte.Contains(trattaIniziale) Then
                                        tratte.Add(trattaIniziale)
                                    End If
                                    If Not tratte.Contains(trattaFinale) Then
                                        tratte.Add(trattaFinale)
                                    End If
                                End If

                            ' Two curves joined by spirals, read as AlignmentSCSCS, with the same
                            ' lookup.
                            Case AlignmentEntityType.SpiralCurveSpiralCurveSpiral
                                ' identifica gli estremi della progressiva
                                Dim sc As Autodesk.Civil.DatabaseServices.AlignmentSCSCS = CType(entita, Autodesk.Civil.DatabaseServices.AlignmentSCSCS)
                                ' cerca la velocita
                                Dim trattaIniziale As Integer = 0
                                Dim trattaFinale As Integer = 0

                                For ix As Integer = 0 To DesignSpeedSDC.Count - 2
                                    If sc.StartStation >= DesignSpeedSDC(ix).Station And sc.StartStation <= DesignSpeedSDC(ix + 1).Station Then
                                        trattaIniziale = DesignSpeedSDC(ix).SpeedNumber

                                    End If
                                    If sc.EndStation >= DesignSpeedSDC(ix).Station And sc.EndStation <= DesignSpeedSDC(ix + 1).Station Then
                                        trattaFinale = DesignSpeedSDC(ix).SpeedNumber
                                        Exit For
                                    End If
                                Next
                                If trattaIniziale = 0 Then
                                    trattaIniziale = DesignSpeedSDC.Last.SpeedNumber
                                End If
                                If trattaFinale = 0 Then
                                    trattaFinale = DesignSpeedSDC.Last.SpeedNumber
                                End If
                                If trattaIniziale <> trattaFinale Then
                                    If Not tratte.Contains(trattaIniziale) Then
                                        tratte.Add(trattaIniziale)
                                    End If
                                    If Not tratte.Contains(trattaFinale) Then
                                        tratte.Add(trattaFinale)
                                    End If
                                End If

                            ' Spiral and line combinations, again read through AlignmentCurve so
                            ' one branch serves all three kinds.
                            Case AlignmentEntityType.SpiralLineSpiral, AlignmentEntityType.SpiralLine, AlignmentEntityType.LineSpiral
                                Dim sts As Autodesk.Civil.DatabaseServices.AlignmentCurve = Nothing
                                ' identifica gli estremi della progressiva
                                sts = CType(entita, Autodesk.Civil.DatabaseServices.AlignmentCurve)
                                ' cerca la velocita
                                Dim trattaIniziale As Integer = 0
                                Dim trattaFinale As Integer = 0

                                For ix As Integer = 0 To DesignSpeedSDC.Count - 2
                                    If sts.StartStation >= DesignSpeedSDC(ix).Station And sts.StartStation <= DesignSpeedSDC(ix + 1).Station Then
                                        trattaIniziale = DesignSpeedSDC(ix).SpeedNumber

                                    End If
                                    If sts.EndStation >= DesignSpeedSDC(ix).Station And sts.EndStation <= DesignSpeedSDC(ix + 1).Station Then
                                        trattaFinale = DesignSpeedSDC(ix).SpeedNumber
                                        Exit For
                                    End If
                                Next
                                If trattaIniziale = 0 Then
                                    trattaIniziale = DesignSpeedSDC.Last.SpeedNumber
                                End If
                                If trattaFinale = 0 Then
                                    trattaFinale = DesignSpeedSDC.Last.SpeedNumber
                                End If
                                If trattaIniziale <> trattaFinale Then
                                    If Not tratte.Contains(trattaIniziale) Then
                                        tratte.Add(trattaIniziale)
                                    End If
                                    If Not tratte.Contains(trattaFinale) Then
                                        tratte.Add(trattaFinale)
                                    End If
                                End If


                        End Select


                    Next
                Catch ex As Exception
                    ' Numbers collected before the error are kept and returned after the message.
                    MsgBox("Errore di sistema - " & ex.Message, MsgBoxStyle.Critical, "Definizione velocità")
                End Try
                ' Nothing is changed during the scan, so the transaction is aborted instead of
                ' committed.
                myT.Abort()
            End Using

        End With
        Return tratte
    End Function
    ''' <summary>
    ''' Clears the grid and adds one row per segment. Each row holds the station, the speed value
    ''' and the four values read from that segment's XDATA string, split at commas in the format
    ''' scriveTratte writes. No transaction is opened here, so the method reads m_Alignment as it
    ''' stands. All errors are swallowed: the outer Try covers a missing alignment and the inner Try
    ''' covers a single segment.
    ''' </summary>
    Sub leggeTratte(lstDati As DataGridView)

        Try
            ' punta al tracciato selezionato dal disegno usando code  AutoCAD 2025
            Dim DesignSpeedSDC As Autodesk.Civil.DatabaseServices.DesignSpeedCollection = m_Alignment.DesignSpeeds

            ' Pulizia grid
            lstDati.Rows.Clear()
            'Riempie la griglia con le informazioni codificate nello XDATA
            For i As Integer = 0 To DesignSpeedSDC.Count - 1
                ' A failure on one segment ends only that segment's row, and later segments still
                ' load.
                Try
                    Dim designSpeedSelected As Autodesk.Civil.DatabaseServices.DesignSpeed = DesignSpeedSDC(i)
                    Dim progressiva As Double = designSpeedSelected.Station
                    Dim velocità As Double = DesignSpeedSDC(i).Value
                    'Recupera da Xdata i valori aggiuntivi
                    Dim divValori() As String = ReadObjectXDATA("Tratta" & designSpeedSelected.SpeedNumber.ToString).Split({","c}, StringSplitOptions.None)
                    ' The row is added before cells 2 to 5 are filled. If the XDATA string has
                    ' fewer than four parts, the row stays with its station, its speed and only
                    ' the parts that exist.
                    Dim idx As Integer = lstDati.Rows.Add()
                    lstDati.Rows(idx).Cells(0).Value = progressiva
                    lstDati.Rows(idx).Cells(1).Value = velocità
                    ' StringSplitOptions.None keeps empty fields. A string such as "a,,b,c" still
                    ' yields four parts, the second of them empty.
                    lstDati.Rows(idx).Cells(2).Value = divValori(0)
                    lstDati.Rows(idx).Cells(3).Value = divValori(1)
                    lstDati.Rows(idx).Cells(4).Value = divValori(2)
                    lstDati.Rows(idx).Cells(5).Value = divValori(3)

                Catch ex As Exception
                End Try

            Next


        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Replaces every design-speed segment with the grid rows and rewrites their XDATA. A failure
    ''' is shown in a message, and the speeds are then not committed.
    ''' </summary>
    Sub scriveTratte(lstDati As DataGridView)
        Dim ed As Editor = acApp.DocumentManager.MdiActiveDocument.Editor
        ' Uses the active document's database, not m_Database, to open the alignment for writing.
        Dim db As Database = acApp.DocumentManager.MdiActiveDocument.Database
        Dim DesignSpeedSDC As Autodesk.Civil.DatabaseServices.DesignSpeedCollection

        Try
            ' punta al tracciato selezionato dal disegno usando code  AutoCAD 2025
            Using Tr As Transaction = db.TransactionManager.StartTransaction()
                ' m_Alignment is replaced by the write-open instance, so later uses of the field
                ' see the object opened in this transaction.
                m_Alignment = Tr.GetObject(m_Alignment.ObjectId, OpenMode.ForWrite)
                ' controlla i dati immessi vs tratte velocità
                DesignSpeedSDC = m_Alignment.DesignSpeeds
                Dim addedSpeed As Autodesk.Civil.DatabaseServices.DesignSpeed
                'cancella tutte le tratte codificate da verifica
                For j As Integer = DesignSpeedSDC.Count - 1 To 0 Step -1
                    ' Segments are removed from the last index down. Removing one then never
                    ' shifts an index still to be visited, whereas going upward from 0 would skip
                    ' every other segment.
                    DesignSpeedSDC.Remove(j)
                Next

                'scrive i nuovi dati
                For Each riga As DataGridViewRow In lstDati.Rows
                    ' Rows whose station cell is empty are skipped, such as the blank new-row line
                    ' the grid shows when users may add rows.
                    If riga.Cells(0).Value IsNot Nothing Then
                        ' An empty speed cell converts to 0. Non-numeric text throws, which ends
                        ' the method in the Catch before Commit.
                        Dim velDsc As Double = riga.Cells(1).Value
                        ' The station is passed as the cell's object value and converted to Double
                        ' on the call.
                        addedSpeed = DesignSpeedSDC.Add(riga.Cells(0).Value, velDsc)
                        ' The & operator turns empty cells into empty strings. The stored string
                        ' therefore always has four comma-separated parts, which matches the
                        ' indices 0 to 3 that leggeTratte reads.
                        Dim xdataString As String = riga.Cells(2).Value & "," & riga.Cells(3).Value & "," & riga.Cells(4).Value & "," & riga.Cells(5).Value
                        ' The key uses the SpeedNumber the collection gave the new segment, not
                        ' the row's position in the grid.
                        WriteObjectXDATA("Tratta" & addedSpeed.SpeedNumber.ToString, xdataString)
                    End If
                Next
                'toglie le eventuali tratte ulteriori, non codificate
                Dim i As Integer = DesignSpeedSDC.Last.SpeedNumber + 1
                ' Deletes "Tratta" keys numbered above the last new segment until the first key
                ' that DeleteObjectXDATA reports as absent. For example, if the last new segment
                ' is 3 and 5 existed before, keys 4 and 5 are deleted and the loop stops at 6. A
                ' gap in the numbering stops the cleanup there.
                While DeleteObjectXDATA("Tratta" & i.ToString) = True
                    i += 1
                End While
                i = DesignSpeedSDC.Last.SpeedNumber + 1
                ' Keys named "Dati" are cleaned the same way, from the same starting number.
                While DeleteObjectXDATA("Dati" & i.ToString) = True
                    i += 1
                End While
                ' Commit runs only after the removal, the adds and the XDATA cleanup have all
                ' completed, so an exception at any step skips it.
                Tr.Commit()

            End Using

        Catch ex As Exception
            MsgBox("Errore di sistema - " & ex.Message, MsgBoxStyle.Critical, "Verifica ranghi")
        End Try


    End Sub
    ' Verifica Normativa
    <CommandMethod("VerificaFerroviaria")>
    Sub VerificaNormativa()
        ' sviluppo parte che analizza i tracciati di ferrovia
        ' questo tipo di analisi si occuperà anche di dove sono presenti  deviatoi, intersezioni con corsie ecc.
        m_LargCorsia = 0
        Dim oggi As Date = Date.Today
        Dim datalimite As New Date(2014, 3, 1)

        ' Prints the running assembly's version on the command line before any selection takes
        ' place.
        ScriviMsgRigaComando("Verifica Normativa CK IT v." & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString())
        ' punta al tracciato selezionato dal disegno usando code  AutoCAD 2025
        GetCivilObject()
        ' Cleared so that the check after the selection passes only when this run has actually
        ' picked an alignment.
        m_Alignment = Nothing
        Try
            ' punta al tracciato selezionato dal disegno usando code da AutoCAD 2025
            Using trans As Transaction = m_Database.TransactionManager.StartTransaction()
                ' Alignment ids come from the Civil document held in m_doc. Their count decides
                ' whether the user is asked to choose.
                Dim iTracciati As ObjectIdCollection = m_doc.GetAlignmentIds
                ' With no alignment the command stops. Returning from inside the Using block still
                ' disposes the transaction.
                If iTracciati.Count = 0 Then
                    MsgBox("Non è presente nessun tracciato da analizzare!", MsgBoxStyle.Exclamation, "SELEZIONE TRACCIATO")
                    Return
                ElseIf iTracciati.Count > 1 Then
                    ' apri la finestra  per scegliere il tracciato
                    Dim form1 As New FormSelezioneTracciato
                    ' Each alignment is opened only to fill the combo. This loop leaves
                    ' m_Alignment on the last alignment, which is why the second loop below looks
                    ' up the chosen one.
                    For Each tracID In iTracciati
                        m_Alignment = trans.GetObject(tracID, OpenMode.ForRead)
                        form1.FormPopulateCombo(m_Alignment)
                    Next
                    ' The first entry is preselected so the dialog opens with a valid choice.
                    form1.ComboTracciato.SelectedIndex = 0
                    form1.tema = m_tema
                    Try
                        ' The form is shown modally inside AutoCAD. Any result other than OK
                        ' cancels the command.
                        acApp.ShowModalDialog(form1)
                        If form1.DialogResult <> DialogResult.OK Then
                            MsgBox("Selezione del tracciato annullata", MsgBoxStyle.Exclamation, "SELEZIONE TRACCIATO")
                            Return
                        End If
                    Catch ex As Exception
                        MsgBox("Selezione tracciato - " & ex.Message, MsgBoxStyle.Critical, "ERRORE")
                        Return
                    End Try
                    ' The chosen alignment is found by comparing names with the combo text. The
                    ' first alignment with a matching name is kept and the loop stops there.
                    For Each tracID In iTracciati
                        m_Alignment = trans.GetObject(tracID, OpenMode.ForRead)
                        If m_Alignment.Name = form1.ComboTracciato.Text Then Exit For
                    Next
                Else
                    ' A single alignment is used without asking the user.
                    m_Alignment = trans.GetObject(iTracciati(0), OpenMode.ForRead)
                End If
                ' The selection only reads objects, so the transaction is aborted. m_Alignment is
                ' still used after this point.
                trans.Abort()
            End Using
            ' Sets the report type to "F" and hides the road-only controls on the palette before
            ' the railway check runs on the chosen alignment.
            If m_Alignment IsNot Nothing Then
                ' solo per ferrovie:
                myPalette.tipoReport = "F"
                ' nasconde i control per selezionare la tipologia dell'analisi strade/ferrovie e ranghi per le verifiche strade
                myPalette.lblTratte.Visible = False 'NO Strade/Ferrovie
                myPalette.ComboTratte.Visible = False
                myPalette.lblRanghi.Visible = False
                myPalette.ComboRanghi.Visible = False
                verificaFerroviaria()
            End If

        Catch ex As Exception
            ' Exceptions from the selection and from verificaFerroviaria both end up in this
            ' message.
            MsgBox("ERRORE nella procedura di verifica della normativa - " & ex.Message, MsgBoxStyle.Critical, "Verifica normativa")
        End Try

    End Sub
End Class
