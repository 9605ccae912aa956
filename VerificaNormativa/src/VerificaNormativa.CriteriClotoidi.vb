' Runs geometric checks on the clothoids and straights of the alignment held in m_Alignment, and
' records each result in three places: a line in the log StreamWriter, an entry in dati.verifiche,
' and an icon on a TreeView node. Each Check_ method works out a limit from A, the design speed,
' the entry and exit radii and, for some of them, the cross slopes read at the element's start and
' end stations. On a failed check, IconaNodoErrore sets "STOP" on the node and on every ancestor
' up to the root. calcolaLunMin and calcolaVelMax supply the speed-dependent inputs: one reads the
' l_min_vel/l_min tables, the other reads the alignment's design speeds or the separate speed
' profile m_ProfiloVel.
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports Civil = Autodesk.Civil


Partial Public Class VerificaNormativa
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication

    ''' <summary>
    ''' Looks up the minimum straight length for a speed. An exact match in l_min_vel returns the
    ''' l_min entry at the same index. Otherwise the first entry above the speed is found and the
    ''' value is blended from the two neighbouring entries.
    ''' </summary>
    Public Function calcolaLunMin(ByVal speed As Double) As Double
        ' Calcola la lunghezza minima dei rettifili in funzione
        ' della velocita' di progetto del tronco precedente
        calcolaLunMin = 0.0

        ' l_min_vel must be ascending and match l_min entry for entry. A speed above the last
        ' entry, or below the first, leaves the result at 0.
        For i As Integer = 0 To l_min_vel.Count - 1
            If speed = l_min_vel(i) Then
                calcolaLunMin = l_min(i)
                Exit For
            ElseIf speed < l_min_vel(i) Then
                If i = 0 Then Exit For
                ' Example with l_min_vel entries 40 and 50 and a speed of 45: dv = 10/100 = 0.1
                ' and perc = 0.1 × 5 = 0.5, so the result lies halfway between l_min(i-1) and
                ' l_min(i).
                Dim dv As Double = (l_min_vel(i) - l_min_vel(i - 1)) / 100
                Dim perc As Double = dv * (speed - l_min_vel(i - 1))
                calcolaLunMin = l_min(i - 1) + (l_min(i) - l_min(i - 1)) * perc
                Exit For
            End If
        Next i
    End Function

    ''' <summary>
    ''' Returns the highest design speed along the stretch, starting from 0. When m_ProfiloVel is
    ''' set, the profile's elevation is read as the speed instead of the alignment's DesignSpeeds
    ''' collection.
    ''' </summary>
    Public Function calcolaVelMax(ByVal startStation As Double, ByVal endStation As Double) As Double
        ' Calcola la prima velocita' di progetto massima che incontro per percorrere
        ' il tratto compreso tra startStation e endStation

        calcolaVelMax = 0

        If m_ProfiloVel Is Nothing Then
            ' The speed in force at startStation counts, and so does every speed whose station lies
            ' within [startStation, endStation]. With no speed in force at startStation this throws.
            calcolaVelMax = m_Alignment.DesignSpeeds.GetDesignSpeed(startStation).Value
            For i As Integer = 0 To m_Alignment.DesignSpeeds.Count - 1
                If m_Alignment.DesignSpeeds(i).Station >= startStation And m_Alignment.DesignSpeeds(i).Station <= endStation Then
                    If m_Alignment.DesignSpeeds(i).Value > calcolaVelMax Then
                        calcolaVelMax = m_Alignment.DesignSpeeds(i).Value
                    End If
                End If
            Next i
        Else
            ' Il profilo esiste (l'asse per qualche motivo non contiene
            ' dati sulla velocita' ma sono definiti su un profilo apposito)
            For i As Integer = CInt(startStation) To CInt(endStation)
                ' The profile is sampled once per whole station from CInt(startStation) to
                ' CInt(endStation), so a stretch shorter than one unit may be read at a single
                ' station. Example: start 10.2 and end 10.4 both round to 10.
                Dim veloc As Double = m_ProfiloVel.ElevationAt(i)
                If veloc > calcolaVelMax Then
                    calcolaVelMax = m_ProfiloVel.ElevationAt(i)
                End If
            Next i
        End If

    End Function

    ''' <summary>
    ''' Interpolates the design speed linearly at startStation and at endStation between consecutive
    ''' DesignSpeeds entries. As soon as both are known, it returns the larger one. If either is
    ''' never found, the result stays at the Double default of 0.
    ''' </summary>
    Public Function calcolaVelMax_OLD(ByVal startStation As Double, ByVal endStation As Double) As Double
        ' Calcola la prima velocita' di progetto massima che incontro per percorrere
        ' il tratto compreso tra startStation e endStation
        Dim speedStart As Double = -1
        Dim speedEnd As Double = -1
        Dim index As Integer = 0

        For i As Integer = 0 To m_Alignment.DesignSpeeds.Count - 1
            If startStation = m_Alignment.DesignSpeeds(i).Station Then
                speedStart = m_Alignment.DesignSpeeds(i).Value
                index = i
            ElseIf startStation > m_Alignment.DesignSpeeds(i).Station And startStation < m_Alignment.DesignSpeeds(i + 1).Station Then
                ' Example: entries of 60 at station 0 and 80 at station 100 give a start speed of
                ' 60 + 20 × 50/100 = 70 for startStation = 50. index remembers the interval that
                ' holds the start.
                speedStart = m_Alignment.DesignSpeeds(i).Value + (m_Alignment.DesignSpeeds(i + 1).Value - m_Alignment.DesignSpeeds(i).Value) * (startStation - m_Alignment.DesignSpeeds(i).Station) / (m_Alignment.DesignSpeeds(i + 1).Station - m_Alignment.DesignSpeeds(i).Station)
                index = i
            End If

            If endStation = m_Alignment.DesignSpeeds(i).Station Then
                speedEnd = m_Alignment.DesignSpeeds(i).Value
            ElseIf endStation > m_Alignment.DesignSpeeds(i).Station And endStation < m_Alignment.DesignSpeeds(i + 1).Station Then
                speedEnd = m_Alignment.DesignSpeeds(i).Value + (m_Alignment.DesignSpeeds(i + 1).Value - m_Alignment.DesignSpeeds(i).Value) * (endStation - m_Alignment.DesignSpeeds(i).Station) / (m_Alignment.DesignSpeeds(i + 1).Station - m_Alignment.DesignSpeeds(i).Station)
                ' When the end lies in a later interval than the start, the speed at the start of
                ' that interval is also considered, and the larger of it and the interpolated end
                ' speed is kept.
                If index <> i Then
                    If m_Alignment.DesignSpeeds(i).Value > speedEnd Then
                        speedEnd = m_Alignment.DesignSpeeds(i).Value
                    End If
                End If
            End If

            ' -1 marks a speed not found yet. The loop can only stop early once both ends have
            ' been located.
            If speedStart <> -1 And speedEnd <> -1 Then
                If speedStart > speedEnd Then
                    calcolaVelMax_OLD = speedStart
                Else
                    calcolaVelMax_OLD = speedEnd
                End If
                Exit For
            End If
        Next i
    End Function

    ' Questo metodo si prende in carico l'aggiornamento dell'albero con tutte le verifiche. A chi lo passo dipende
    ' da come e' stato creato prima l'albero (vedi i commenti che precedono la creazione)
    Private Sub AggiungiNodoErrore(ByVal tiponodo As Integer, ByVal NodoCorrente As TreeNode)
        ' Se la verifica va a NO la icono come un warning
        IconaNodo(NodoCorrente, "WARNING")

        ' Marks NodoCorrente as a warning, hangs a STOP child under it with the message for
        ' tiponodo, and sets WARNING on the two levels above it.
        Dim nodoErrore As TreeNode
        Select Case tiponodo
            ' These three codes have fixed texts; any other value gets the generic message.
            Case N_Rettilineo_Connesso_direttamente_a_Curva
                nodoErrore = NodoCorrente.Nodes.Add("Rettilineo connesso direttamente ad una curva circolare senza raccordo a raggio variabile")
            Case N_Rettilineo_No_Curva_Prec
                nodoErrore = NodoCorrente.Nodes.Add("Non riesco a ricavare il raggio della curva precedente")
            Case N_Rettilineo_No_Curva_Succ
                nodoErrore = NodoCorrente.Nodes.Add("Non riesco a ricavare il raggio della curva successiva")
            Case Else
                nodoErrore = NodoCorrente.Nodes.Add("Errore non specificato (AggiungiNodoErrore)")
        End Select

        ' Il messaggio di errore icona con uno STOP
        IconaNodo(nodoErrore, "STOP")

        ' Propago l'icona di WARNING sui padri
        IconaNodo(nodoErrore.Parent, "WARNING")
        ' nodoErrore.Parent is NodoCorrente, so the line above marks it again. These two calls need a
        ' parent and a grandparent, or they throw.
        IconaNodo(NodoCorrente.Parent, "WARNING")
        IconaNodo(NodoCorrente.Parent.Parent, "WARNING")
    End Sub
    ''' <summary>
    ''' ImageKey and SelectedImageKey are set together so the node shows the same icon whether or
    ''' not it is selected.
    ''' </summary>
    Private Sub IconaNodo(ByVal NodoCorrente As TreeNode, ByVal icona As String)
        ' Setta l'icona al nodo
        NodoCorrente.ImageKey = icona
        NodoCorrente.SelectedImageKey = icona
    End Sub
    ''' <summary>
    ''' Walks from the given node up through Parent to the root and sets the icon on each node it
    ''' passes. The loop ends through Exit Do once a node of Level 0 has been marked.
    ''' </summary>
    Private Sub IconaNodoErrore(ByVal NodoCorrente As TreeNode, ByVal icona As String)
        ' Setta l'icona al nodo e propagala ai suoi padri
        Do
            NodoCorrente.ImageKey = icona
            NodoCorrente.SelectedImageKey = icona
            If NodoCorrente.Level > 0 Then
                NodoCorrente = NodoCorrente.Parent
            Else
                Exit Do
            End If
        Loop While NodoCorrente.Level >= 0

    End Sub

    ''' <summary>
    ''' Checks A1 against the jerk formula Amin = √(V³/J − g·V·Rmin·|Δq|/J), with V in m/s from the
    ''' speed in km/h, J = 50.4/speed, Rmin the smaller of Rin and Rout, and Δq the change in
    ''' right-lane cross slope between the two stations. Any exception in this path falls back to
    ''' the simplified test A1 ≥ 0.021·speed².
    ''' </summary>
    Private Sub Check_Limitazione_Contraccolpo(ByVal StartStation As Double, ByVal EndStation As Double,
                                            ByVal pos As String, ByVal NodoCorrente As TreeNode,
                                            ByVal A1 As Double, ByVal speed As Double,
                                            ByVal Rin As Double, ByVal Rout As Double,
                                            ByVal writer As System.IO.StreamWriter, ByVal dati As datiEnt)

        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor
        Dim db As Database = HostApplicationServices.WorkingDatabase

            Try

                Dim Rmin As Double

                ' Esistono rettilinei con curve a raggio variabile nulle
                ' (la strada li considera rettifili invece il documento no)
                Dim cnt_start As Double = System.Math.Abs(m_Alignment.GetCrossSlopeAtStation(StartStation, Civil.SuperelevationCrossSegmentType.RightInLaneCrossSlope, False))
                ' Both slopes are taken as absolute values, so their difference measures the
                ' change in size regardless of sign.
                Dim cnt_end As Double = System.Math.Abs(m_Alignment.GetCrossSlopeAtStation(EndStation, Civil.SuperelevationCrossSegmentType.RightInLaneCrossSlope, False))

                Dim J As Double = 50.4 / speed

                ' Prendo il raggio minimo
                Rmin = Rin
                If (Rout < Rin) Then Rmin = Rout


                Dim V As Double = speed / 3.6
                ' Example: speed 72 km/h gives V = 20 and J = 0.7. With equal slopes at both ends,
                ' Amin = √(8000/0.7) ≈ 106.9. A negative radicand makes Sqrt return NaN rather
                ' than throw.
                Dim Amin As Double = System.Math.Sqrt(V ^ 3 / J - 9.81 * V * Rmin * System.Math.Abs(cnt_end - cnt_start) / J)

                ' Non riesce a risolvere
                If Double.IsNaN(Amin) = True Then

                    ' A NaN Amin is recorded as KO with "ERR" in place of the limit, and does not
                    ' go to the simplified formula.
                    Dim msg As String = "Impossibile utilizzare la formula completa per la verifica del contraccolpo"
                    writer.WriteLine("**NO** > " & msg)
                    dati.verifiche.Add("Limitazione contraccolpo", New List(Of String) From {"KO", CStr(Math.Round(A1, 3)), "ERR"})
                    IconaNodoErrore(NodoCorrente, "STOP")

                ElseIf A1 >= Amin Then
                    writer.WriteLine("       > Limitazione contraccolpo verificata: A = " & CStr(Math.Round(A1, 3)) & " >= " & CStr(Amin))
                    dati.verifiche.Add("Limitazione contraccolpo", New List(Of String) From {"OK", CStr(Math.Round(A1, 3)), CStr(Math.Round(Amin, 3))})
                Else
                    Dim msg As String = "Limitazione contraccolpo *NON* verificata: A = " & CStr(Math.Round(A1, 3)) & " < " & CStr(Amin)
                    writer.WriteLine("**NO** > " + msg)
                    dati.verifiche.Add("Limitazione contraccolpo", New List(Of String) From {"KO", CStr(Math.Round(A1, 3)), CStr(Math.Round(Amin, 3))})
                    IconaNodoErrore(NodoCorrente, "STOP")
                End If
            Catch ex As System.Exception
                ' Calcolo semplificato potrebbe fallire
                Try

                    ' Fallback limit: for example, speed 80 gives 0.021 × 6400 = 134.4. If this
                    ' step throws as well, the inner Catch records the check as KO with "ERR".
                    If A1 >= 0.021 * speed * speed Then
                        writer.WriteLine("       > Limitazione contraccolpo verificata: A = " & CStr(Math.Round(A1, 3)) & " >= 0,021 x V^2 = " & CStr(Math.Round(0.021 * speed * speed, 3)))
                        dati.verifiche.Add("Limitazione contraccolpo", New List(Of String) From {"OK", CStr(Math.Round(A1, 3)), CStr(Math.Round(0.021 * speed * speed, 3))})
                    Else
                        Dim msg As String = "Limitazione contraccolpo *NON* verificata: A = " & CStr(Math.Round(A1, 3)) & " < 0,021 x V^2 = " & CStr(Math.Round(0.021 * speed * speed, 3))
                        writer.WriteLine("**NO** > " & msg)
                        dati.verifiche.Add("Limitazione contraccolpo", New List(Of String) From {"KO", CStr(Math.Round(A1, 3)), CStr(Math.Round(0.021 * speed * speed, 3))})
                        IconaNodoErrore(NodoCorrente, "STOP")
                    End If
                Catch e As System.Exception
                    Dim msg As String = "Limitazione contraccolpo *NON* verificabile senza Calcolo sopraelevazione in curva"
                    writer.WriteLine("**NO** > " & msg)
                    dati.verifiche.Add("Limitazione contraccolpo", New List(Of String) From {"KO", CStr(Math.Round(A1, 3)), "ERR"})
                    IconaNodoErrore(NodoCorrente, "STOP")
                End Try

            End Try
    End Sub

    ''' <summary>
    ''' Applies only the simplified test A1 ≥ 0.021·speed², under its own key "Limitazione
    ''' contraccolpo semplificata". The stations and radii passed in do not enter the result.
    ''' </summary>
    Private Sub Check_Limitazione_Contraccolpo_semplificata(ByVal StartStation As Double, ByVal EndStation As Double,
                                                            ByVal pos As String, ByVal NodoCorrente As TreeNode,
                                                            ByVal A1 As Double, ByVal speed As Double,
                                                            ByVal Rin As Double, ByVal Rout As Double,
                                                            ByVal writer As System.IO.StreamWriter, ByVal dati As datiEnt)

        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor
        Dim db As Database = HostApplicationServices.WorkingDatabase

        ' Calcolo semplificato potrebbe fallire
        Try
            ' Calcolo semplificato
            If A1 >= 0.021 * speed * speed Then
                ' Example: with speed 60 the limit is 0.021 × 3600 = 75.6, so any A1 of 75.6 or
                ' more passes.
                writer.WriteLine("       > Limitazione contraccolpo semplificata verificata: A = " & CStr(Math.Round(A1, 3)) & " >= 0,021 x V^2 = " & CStr(Math.Round(0.021 * speed * speed, 3)))
                dati.verifiche.Add("Limitazione contraccolpo semplificata", New List(Of String) From {"OK", CStr(Math.Round(A1, 3)), CStr(Math.Round(0.021 * speed * speed, 3))})
            Else
                Dim msg As String = "Limitazione contraccolpo semplificata *NON* verificata: A = " & CStr(Math.Round(A1, 3)) & " < 0,021 x V^2 = " & CStr(Math.Round(0.021 * speed * speed, 3))
                writer.WriteLine("**NO** > " & msg)
                dati.verifiche.Add("Limitazione contraccolpo semplificata", New List(Of String) From {"KO", CStr(Math.Round(A1, 3)), CStr(Math.Round(0.021 * speed * speed, 3))})
                IconaNodoErrore(NodoCorrente, "STOP")
            End If
        Catch e As System.Exception
            Dim msg As String = "Limitazione contraccolpo semplificata *NON* verificabile senza Calcolo sopraelevazione in curva"
            writer.WriteLine("**NO** > " & msg)
            dati.verifiche.Add("Limitazione contraccolpo semplificata", New List(Of String) From {"KO", CStr(Math.Round(A1, 3)), "ERR"})
            IconaNodoErrore(NodoCorrente, "STOP")
        End Try
    End Sub

    ''' <summary>
    ''' Checks A1 against a limit from the roll criterion, built from the lane width W, J =
    ''' 18·W/speed, the radii and the right-lane cross slopes at the two stations. A NaN limit is
    ''' treated as passed and shown as "-". An exception records KO/ERR in dati but writes nothing
    ''' to the log.
    ''' </summary>
    Private Sub Check_Criterio_Rollio(ByVal StartStation As Double, ByVal EndStation As Double,
                                    ByVal pos As String, ByVal NodoCorrente As TreeNode,
                                    ByVal A1 As Double, ByVal speed As Double,
                                    ByVal Rin As Double, ByVal Rout As Double,
                                    ByVal writer As System.IO.StreamWriter, ByVal dati As datiEnt)

        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim db As Database = HostApplicationServices.WorkingDatabase

        Try
            ' Grandezze geometriche

            ' Esistono rettilinei con curve a raggio variabile nulle
            ' (la strada li considera rettifili invece il documento no)
            Dim cnt_start As Double = System.Math.Abs(m_Alignment.GetCrossSlopeAtStation(StartStation, Civil.SuperelevationCrossSegmentType.RightInLaneCrossSlope, False))
            Dim cnt_end As Double = System.Math.Abs(m_Alignment.GetCrossSlopeAtStation(EndStation, Civil.SuperelevationCrossSegmentType.RightInLaneCrossSlope, False))

            Dim W As Double = 0.0

            ' A zero m_LargCorsia is filled once by parsing m_DistAsseCiglio, and the parsed value
            ' is kept for later calls. If the parse fails, the width is reset to 0.
            If m_LargCorsia = 0 Then
                If Double.TryParse(CStr(m_DistAsseCiglio), m_LargCorsia) Then
                    W = m_LargCorsia
                Else
                    m_LargCorsia = 0.0
                End If
            Else
                W = m_LargCorsia
            End If

            ' With no width, the method returns without a log line, an entry in dati or an icon.
            If W = 0.0 Then
                ' Mancano dati di ingresso
            Else
                Dim J As Double = 18 * W / speed

                Dim Rmin As Double = 0.0
                ' With two finite radii, the limit uses the change in curvature (1/Rin − 1/Rout)
                ' and the signed change in cross slope. If that change is zero, the division
                ' yields Infinity.
                If Double.IsInfinity(Rin) = False And Double.IsInfinity(Rout) = False Then
                    Rmin = System.Math.Sqrt(W * (cnt_end - cnt_start) / ((1 / Rin - 1 / Rout) * J / 100))
                Else
                    If Double.IsInfinity(Rin) = False Then
                        Rmin = Rin
                    Else
                        Rmin = Rout
                    End If
                    ' With one infinite radius, the finite one is used. Example: W = 3.75, speed
                    ' 90 gives J = 0.75. With Rout = 300 and slopes 0.025 and 0.07, the limit is
                    ' √(300/0.75 × 100 × 3.75 × 0.095) = √14250 ≈ 119.4.
                    Rmin = System.Math.Sqrt(Rmin / J * 100 * W * (cnt_start + cnt_end))
                End If

                ' "Or" evaluates both sides, and a NaN limit passes even though A1 ≥ NaN is false.
                If A1 >= Rmin Or Double.IsNaN(Rmin) Then
                    writer.WriteLine("       > Limitazione rollio verificata: A = " & CStr(Math.Round(A1, 3)) & " >= " & (If(Double.IsNaN(Rmin), "-", Math.Round(Rmin, 3))))
                    dati.verifiche.Add("Limitazione rollio", New List(Of String) From {"OK", CStr(Math.Round(A1, 3)), (If(Double.IsNaN(Rmin), "-", Math.Round(Rmin, 3)))})
                Else
                    writer.WriteLine("**NO** > Limitazione rollio NON verificata: A = " & CStr(Math.Round(A1, 3)) & " < " & (If(Double.IsNaN(Rmin), "-", Math.Round(Rmin, 3))))
                    dati.verifiche.Add("Limitazione rollio", New List(Of String) From {"KO", CStr(Math.Round(A1, 3)), (If(Double.IsNaN(Rmin), "-", Math.Round(Rmin, 3)))})
                    IconaNodoErrore(NodoCorrente, "STOP")
                End If
            End If
        Catch ex As System.Exception
            dati.verifiche.Add("Limitazione rollio", New List(Of String) From {"KO", CStr(Math.Round(A1, 3)), "ERR"})
            IconaNodoErrore(NodoCorrente, "STOP")
        End Try


    End Sub

    ''' <summary>
    ''' Checks Rp/3 ≤ A ≤ R, where any radius of 1,000,000 or more counts as infinite. With two
    ''' finite radii, R is Rout and Rp is Rin. With only one finite radius, both take that value.
    ''' </summary>
    Private Sub Check_Criterio_Ottico(ByVal pos As String, ByVal NodoCorrente As TreeNode,
                                      ByVal A As Double, ByVal Rin As Double, ByVal Rout As Double,
                                      ByVal writer As System.IO.StreamWriter, ByVal dati As datiEnt)
        'A >= Rp / 3
        'A <= R

        ' Per il momento la verifica e' simile in tutte le situazioni (cambiano solo i valori di R da testare)
        Dim R As Double = 1000000.0 ' In pratica infinito
        Dim Rp As Double = 0

        If Rin < 1000000.0 Then
            If Rout < 1000000.0 Then
                R = Rout : Rp = Rin
            Else
                R = Rin : Rp = Rin
            End If
        Else
            If Rout < 1000000.0 Then
                R = Rout : Rp = Rout
            Else
                ' Non dovrebbe esistere
                Dim msg As String = "Criterio ottico *NON* verificato: i valori dei raggi in ingresso/uscita non sono validi"
                writer.WriteLine("**NO** > " & msg)
                ' When both radii are infinite, the entry holds only the status and "ERR", and the
                ' range test is skipped.
                dati.verifiche.Add("Criterio ottico", New List(Of String) From {"KO", "ERR"})
                IconaNodoErrore(NodoCorrente, "STOP")
                Exit Sub
            End If
        End If

        ' Example: Rin infinite and Rout = 300 give the bounds 100 and 300, so A = 120 passes and
        ' A = 90 fails.
        If A >= Rp / 3 And A <= R Then
            writer.WriteLine("       > Criterio ottico verificato: A = " & CStr(Math.Round(A, 3)) & " compreso in tra " & CStr(Math.Round((Rp / 3), 3)) & " e " & CStr(Math.Round(R, 3)))
            dati.verifiche.Add("Criterio ottico", New List(Of String) From {"OK", CStr(Math.Round(A, 3)), CStr(Math.Round((Rp / 3), 3)), CStr(Math.Round(R, 3))})
        Else
            Dim msg As String = "Criterio ottico *NON* verificato: A = " & CStr(Math.Round(A, 3)) & ", Rin = " & CStr(Math.Round(Rin, 3)) & ", Rout = " & CStr(Math.Round(Rout, 3))
            writer.WriteLine("**NO** > " + msg)
            dati.verifiche.Add("Criterio ottico", New List(Of String) From {"KO", CStr(Math.Round(A, 3)), CStr(Math.Round((Rp / 3), 3)), CStr(Math.Round(R, 3))})
            IconaNodoErrore(NodoCorrente, "STOP")
        End If

    End Sub

    ''' <summary>
    ''' Passes when A1/A2 lies between 2/3 and 3/2, inclusive. Example: A1 = 150 and A2 = 120 give
    ''' 1.25, which passes.
    ''' </summary>
    Private Sub Check_Uso_Clotoidi(ByVal NodoCorrente As TreeNode,
                                      ByVal A1 As Double, ByVal A2 As Double,
                                      ByVal writer As System.IO.StreamWriter, ByVal dati As datiEnt)

        Dim rapporto_min As Double = 2.0 / 3.0
        Dim rapporto_max As Double = 3.0 / 2.0


        ' A2 = 0 makes the ratio Infinity, or NaN when A1 is also 0. Both fail the comparison and
        ' are recorded as KO rather than throwing.
        If (rapporto_min <= (A1 / A2) And (A1 / A2) <= rapporto_max) Then
            writer.WriteLine("       > Campo di utilizzo clotoidi verificato: A1/A2 = " & CStr(Math.Round(A1, 3)) & "/" & CStr(Math.Round(A2, 3)) & " = " & CStr(Math.Round(A1 / A2, 3)) & " compreso tra 2/3 e 3/2")
            dati.verifiche.Add("Campo utilizzo clotoidi", New List(Of String) From {"OK", CStr(Math.Round(A1 / A2, 3)), CStr(Math.Round(rapporto_min, 3)), CStr(Math.Round(rapporto_max, 3))})
        Else
            Dim msg As String = "Campo di utilizzo clotoidi *NON* verificato: A1/A2 = " & CStr(Math.Round(A1, 3)) & "/" & CStr(Math.Round(A2, 3)) & " = " & CStr(Math.Round(A1 / A2, 3)) & " *NON* compreso tra 2/3 e 3/2"
            writer.WriteLine("**NO** > " + msg)
            dati.verifiche.Add("Campo utilizzo clotoidi", New List(Of String) From {"KO", CStr(Math.Round(A1 / A2, 3)), CStr(Math.Round(rapporto_min, 3)), CStr(Math.Round(rapporto_max, 3))})
            IconaNodoErrore(NodoCorrente, "STOP")
        End If
    End Sub

    ' Scrive il punto iniziale e finale dell'elemento geometrico
    Private Sub ScriviPuntoInizialeFinale(ByVal StartPoint As Point2d, ByVal EndPoint As Point2d,
                                      ByVal NodoCorrente As TreeNode, ByVal writer As System.IO.StreamWriter)

        Dim msg1 As String = "Punto Iniziale = (" & CStr(Math.Round(StartPoint.X, 3)) & "," & CStr(Math.Round(StartPoint.Y, 3)) & ")"
        Dim msg2 As String = "Punto Finale = (" & CStr(Math.Round(EndPoint.X, 3)) & "," & CStr(Math.Round(EndPoint.Y, 3)) & ")"
        writer.WriteLine("       > " & msg1 & ", " & msg2)
        ' Each point is added as a child keyed "P1" or "P2", and its Point2d is kept in Tag so the
        ' coordinates are available from the node.
        Dim child As TreeNode = NodoCorrente.Nodes.Add("P1", msg1)
        child.Tag = StartPoint
        child = NodoCorrente.Nodes.Add("P2", msg2)
        child.Tag = EndPoint
    End Sub
    ''' <summary>
    ''' Same log line as the tree overload, but it stores the coordinates as "x,y" text in the
    ''' dictionary instead of adding child nodes.
    ''' </summary>
    Private Sub ScriviPuntoInizialeFinale(ByVal StartPoint As Point2d, ByVal EndPoint As Point2d,
                                      ByRef datiProgressive As Dictionary(Of String, String), ByVal writer As System.IO.StreamWriter)

        Dim msg1 As String = "Punto Iniziale = (" & CStr(Math.Round(StartPoint.X, 3)) & "," & CStr(Math.Round(StartPoint.Y, 3)) & ")"
        Dim msg2 As String = "Punto Finale = (" & CStr(Math.Round(EndPoint.X, 3)) & "," & CStr(Math.Round(EndPoint.Y, 3)) & ")"
        writer.WriteLine("       > " & msg1 & ", " & msg2)
        ' Dictionary.Add throws on a key that is already present, so this overload can run only
        ' once for a given dictionary.
        datiProgressive.Add("Punto Iniziale", CStr(Math.Round(StartPoint.X, 3)) & "," & CStr(Math.Round(StartPoint.Y, 3)))
        datiProgressive.Add("Punto Finale", CStr(Math.Round(EndPoint.X, 3)) & "," & CStr(Math.Round(EndPoint.Y, 3)))
    End Sub

End Class
