' Checks one variable-radius (spiral) sub-entity of a Civil 3D alignment against a rail standard's
' limits for one selected rank. The method reads the spiral's length, its end radii and the
' applied cant at the cant critical stations at its two ends, and from these derives the cant
' change, the cant deficiency change and the kinematic quantities (jerk, roll rate, lift speed,
' ramp gradient). Each quantity is written to the report stream, compared with limits read through
' leggeXML for the current standard, and recorded in a datiEnt entry appended to m_listaDati. A
' tree node is added per sub-entity and switched to an error icon whenever a check fails or an
' exception is caught.
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports System.Math
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.Colors
Imports System.IO
Imports Autodesk.AutoCAD
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

Partial Public Class mirafen
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication


#Region "Variabili Globali e Funzioni CLASSE condivisa"

#End Region
    ''' <summary>
    ''' Writes the spiral's header and speeds to writer, adds its node to nodi, then runs the full
    ''' check only for the rank equal to rangosel. datiT must hold at least four comma-separated
    ''' speeds in km/h, one per rank and in the order of nomiRanghi. Any exception inside the Try is
    ''' reported as a line in the report instead of being propagated.
    ''' </summary>
    Private Sub verificaRanghiClotoideM(ByVal pos As Integer, ByVal subentity As Integer, ByVal oC As AlignmentSubEntitySpiral, ByVal nodi As TreeNodeCollection, ByVal writer As StreamWriter, ByVal datiT As String, ByVal rangosel As String)
        Dim nodoVERIFICA As TreeNode = Nothing
        Try
            ' Length is the station difference. With zero length, every rate below divides by zero
            ' and yields Infinity or NaN instead of throwing, since these are Double divisions.
            Dim lungh As Double = oC.EndStation - oC.StartStation

            Dim R1, R2 As Double
            R1 = oC.RadiusIn
            R2 = oC.RadiusOut

            ' Indices 0 to 3 are printed below as A, B, C and P. With fewer than four values, an
            ' exception is raised before the node exists, so the Catch only writes the message and
            ' sets no icon.
            Dim vel() As String = datiT.Split(",")

            'lettura Norma corrente
            Dim norma As String = ReadObjectXDATA("NE")

            Dim delta_D As Double = 0 'variazione sopraelevazione [mm]
            Dim delta_I As Double = 0 'variazione insufficienza sopraelevazione [mm]

            ' R, delta_D and delta_I stay 0 unless both cant critical stations are found.
            Dim R As Double = 0

            ' The radius and cant change of the header come from the cant critical stations at the
            ' spiral's ends; the rank's check below computes the same values again.
            Dim CriticalStation1 As CANTCriticalStation = m_Alignment.CANTCriticalStaitons.GetCriticalStationAt(oC.StartStation, 0.1)
            Dim CriticalStation2 As CANTCriticalStation = m_Alignment.CANTCriticalStaitons.GetCriticalStationAt(oC.EndStation, 0.1)
            ' Both stations must lie within 0.1 of the spiral's start and end stations.
            ' AppliedCANT is scaled by 1000 to millimetres: applied cants of 0.16 and 0.0 give
            ' delta_D = 160 mm.
            If CriticalStation1 IsNot Nothing And CriticalStation2 IsNot Nothing Then delta_D = Math.Abs(CriticalStation1.AppliedCANT - CriticalStation2.AppliedCANT) * 1000 : R = oC.RadiusOut

            writer.WriteLine()
            ' The ID is 1-based on pos: pos 0 and subentity 2 print as "1.2". Math.Round uses
            ' .NET's default round-half-to-even.
            writer.WriteLine("ID=" & pos + 1 & "." & subentity & " " & "Curva a raggio variabile, da progressiva " & ScriviProgressiva(oC.StartStation) & " a " & ScriviProgressiva(oC.EndStation) & " [Lunghezza=" & Math.Round(lungh, 4) & "m, Raggio=" & Math.Round(R, 4) & "m, Variazione sopraelevazione=" & Math.Round(delta_D, 0) & "mm]")

            writer.WriteLine("       > A = " & Math.Round(CDbl(vel(0)), 2) & "Km/h")
            writer.WriteLine("       > B = " & Math.Round(CDbl(vel(1)), 2) & "Km/h")
            writer.WriteLine("       > C = " & Math.Round(CDbl(vel(2)), 2) & "Km/h")
            writer.WriteLine("       > P = " & Math.Round(CDbl(vel(3)), 2) & "Km/h")

            ' The same "pos.subentity" string serves as key, tag and text prefix. The icon starts
            ' as OK, and any failing check below replaces it with STOP.
            nodoVERIFICA = nodi.Add(Convert.ToString(pos + 1) & "." & subentity, Convert.ToString(pos + 1) & "." & subentity & " " & "- Curva a raggio variabile")
            nodoVERIFICA.Tag = (pos + 1).ToString() & "." & subentity
            IconaNodo(nodoVERIFICA, "OK")

            'punto iniziale e finale
            Dim stPt, endPt As String
            stPt = "Punto Iniziale = (" & Math.Round(oC.StartPoint.X, 3) & "," & Math.Round(oC.StartPoint.Y, 3) & ")"
            endPt = "Punto Finale = (" & Math.Round(oC.EndPoint.X, 3) & "," & Math.Round(oC.EndPoint.Y, 3) & ")"
            writer.WriteLine("       > " & stPt & ", " & endPt)


            Dim index As Integer = 0

            ' index advances for every rank, not only the selected one (see the end of the loop).
            ' So vel(index) is the speed at the same index as the rank's position in
            ' nomiRanghi, and the order of nomiRanghi must match the order of speeds in datiT.
            For Each rango As String In nomiRanghi
                ' Only the selected rank builds a record and runs the checks. The other ranks only
                ' advance index.
                If rango = rangosel Then
                    Dim dati As New datiEnt 'crea nuovo ente per lista di verifica
                    dati.progressive = New Dictionary(Of String, String)
                    dati.verifiche = New Dictionary(Of String, List(Of String))
                    dati.editabili = New Dictionary(Of String, String)
                    ' The rank name is appended with no separator, e.g. "1.2" followed by the rank
                    ' name.
                    dati.pos = (pos + 1).ToString() & "." & subentity & rango
                    dati.tipo = "Curva a raggio variabile"
                    dati.progressive.Add("Iniziale", ScriviProgressiva(oC.StartStation))
                    dati.progressive.Add("Finale", ScriviProgressiva(oC.EndStation))
                    ' The rank name itself is used as a key. Dictionary.Add throws on a duplicate
                    ' key, so a rank named like one of the fixed keys would end in the Catch.
                    dati.progressive.Add(rango, Math.Round(CDbl(vel(index)), 2) & "Km/h")
                    dati.progressive.Add("Lunghezza", Math.Round(lungh, 4) & "m")
                    dati.progressive.Add("Raggio", Math.Round(R, 4) & "m")
                    dati.progressive.Add("Punto Iniziale", Math.Round(oC.StartPoint.X, 3) & "," & Math.Round(oC.StartPoint.Y, 3))
                    dati.progressive.Add("Punto Finale", Math.Round(oC.EndPoint.X, 3) & "," & Math.Round(oC.EndPoint.Y, 3))

                    '==========================================================================
                    '============NUOVA VERIFICA================================================
                    '==========================================================================
                    writer.WriteLine("Rango " & rango)

                    ' V stays in km/h. The formulas below divide by 3.6 where metres per second
                    ' are needed.
                    Dim V As Double = CDbl(vel(index))

                    If CriticalStation1 IsNot Nothing And CriticalStation2 IsNot Nothing Then
                        delta_D = Math.Abs(CriticalStation1.AppliedCANT - CriticalStation2.AppliedCANT) * 1000

                        R = oC.RadiusOut
                        Dim SopraelevazioneApplicata As Double = CriticalStation1.AppliedCANT

                        Dim R_start As Double = R1

                        'calcolo I
                        Dim I_start As Double = 0
                        Dim I As Double = 0
                        ' A tangent end has infinite radius, so its deficiency is left at 0
                        ' instead of being computed. For example, V=100 and R_start=1000 give
                        ' 11.8*10000/1000 = 118; with 100 mm of cant, I_start = 18 mm.
                        If Not Double.IsInfinity(R_start) Then
                            Dim AppliedCANT_start As Double = CriticalStation1.AppliedCANT * 1000
                            I_start = 11.8 * (Pow(V, 2) / R_start) - AppliedCANT_start
                        End If

                        Dim R_ As Double = R2
                        ' The same deficiency formula at the spiral's end, using RadiusOut and the
                        ' end station's cant.
                        If Not Double.IsInfinity(R_) Then
                            Dim AppliedCANT As Double = CriticalStation2.AppliedCANT * 1000
                            I = 11.8 * (Pow(V, 2) / R_) - AppliedCANT
                        End If

                        ' Only the magnitude counts: a spiral from a tangent (I = 0) into a curve
                        ' with I_start = 18 gives delta_I = 18 mm.
                        delta_I = Math.Abs(I_start - I)
                    End If

                    writer.WriteLine("Parametri Cinematici")

                    dati.progressive.Add("Variazione sopraelevazione ΔD", Math.Round(delta_D, 0) & "mm")
                    writer.WriteLine("       > Variazione sopraelevazione ΔD = " & Math.Round(delta_D, 0) & "mm")

                    dati.progressive.Add("Variazione dell'insufficienza di sopraelevazione ΔI", Math.Round(delta_I, 0) & "mm")
                    writer.WriteLine("       > Variazione dell'insufficienza di sopraelevazione ΔI = " & Math.Round(delta_I, 0) & "mm")

                    '=====CONTRACCOLPO
                    Dim contraccolpo As Double = delta_I / 153 * V / (3.6 * lungh)
                    dati.progressive.Add("Contraccolpo Ψ", Math.Round(contraccolpo, 4) & "m/s2")
                    writer.WriteLine("       > Contraccolpo Ψ = " & Math.Round(contraccolpo, 4) & "m/s2")

                    '=====ROLLIO
                    Dim omega As Double = delta_D * V / (5400 * lungh)
                    dati.progressive.Add("Rollio ω", Math.Round(omega, 4) & "rad/s")
                    writer.WriteLine("       > Rollio ω = " & Math.Round(omega, 4) & "rad/s")

                    '=====VELOCITA_SOLLEVAMENTO
                    Dim delta_D_t As Double = delta_D * V / (3.6 * lungh)
                    dati.progressive.Add("Velocità sollevamento", Math.Round(delta_D_t, 0) & "mm/s")
                    writer.WriteLine("       > Velocità sollevamento = " & Math.Round(delta_D_t, 0) & "mm/s")

                    '=====PENDENZA_RACCORDO
                    Dim pendenza_raccordo As Double = delta_D / lungh
                    dati.progressive.Add("Pendenza del raccordo dD/dL", Math.Round(pendenza_raccordo, 0) & "mm/m")
                    writer.WriteLine("       > Pendenza del raccordo dD/dL = " & Math.Round(pendenza_raccordo, 0) & "mm/m")

                    '=====RAPPORTO_VARIAZIONE_SOPRAELEVAZIONE
                    Dim rapporto_variazione_sopraelevazione As Double = delta_D * V / (3.6 * lungh)
                    dati.progressive.Add("Rapporto di variazione di sopraelevazione dD/dt", Math.Round(rapporto_variazione_sopraelevazione, 0) & "mm/s")
                    writer.WriteLine("       > Rapporto di variazione di sopraelevazione dD/dt = " & Math.Round(rapporto_variazione_sopraelevazione, 0) & "mm/s")

                    '=====RAPPORTO_VARIAZIONE_INSUFFICIENZA_SOPRAELEVAZIONE
                    Dim rapporto_variazione_insufficienza_sopraelevazione As Double = delta_I * V / (3.6 * lungh)
                    dati.progressive.Add("Rapporto di variazione dell'insufficienza di sopraelevazione dI/dt", Math.Round(rapporto_variazione_insufficienza_sopraelevazione, 0) & "mm/s")
                    writer.WriteLine("       > Rapporto di variazione dell'insufficienza di sopraelevazione dI/dt = " & Math.Round(rapporto_variazione_insufficienza_sopraelevazione, 0) & "mm/s")

                    writer.WriteLine("Verifica Normativa")

                    ' ANALISI NORMATIVE

                    ' Valori da normativa
                    Dim rapportovar_sopr_limite As Double = CDbl(leggeXML(norma, "VERIFICARANGHI", "Rapporto_variazione_sopraelevazione_ranghi", rango)) 'rapporto variazione della sopraelevazione [mm/s]
                    Dim pendenza_max_raccordo_sopr As Double = CDbl(leggeXML(norma, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione", ""))
                    Dim pendenza_max_raccordo_sopr2 As Double = 0

                    ' The recommended gradient depends on the speed band: V = 75 gives "v75", V =
                    ' 90 gives "v100", V = 120 gives "v500".
                    Select Case V
                        Case Is <= 75
                            pendenza_max_raccordo_sopr2 = CDbl(leggeXML(norma, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v75"))
                        Case Is <= 100
                            pendenza_max_raccordo_sopr2 = CDbl(leggeXML(norma, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v100"))
                        Case Else
                            pendenza_max_raccordo_sopr2 = CDbl(leggeXML(norma, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v500"))
                    End Select

                    Dim rapportoinsuff_sopr_limite As Double = CDbl(leggeXML(norma, "VERIFICARANGHI", "Rapporto_variazione_insufficienza_sopraelevazione_ranghi", rango)) 'rapporto variazione della insufficienza di sopraelevazione [mm/s]

                    ' Stored with one decimal, unlike the four decimals used for the length in the
                    ' report.
                    dati.editabili.Add("Lunghezza", lungh.ToString("0.0"))

                    '------------- Verifica lunghezza in funzione del rapporto di variazione della sopraelevazione
                    Dim length_rap_var_limit As Double = V * delta_D / 3.6 * Pow(rapportovar_sopr_limite, -1)
                    ' A NaN bound (e.g. 0 times the Infinity from a zero limit) makes every
                    ' comparison false, which lands in the KO branch. Length checks store three
                    ' items: status, actual, bound.
                    If lungh >= length_rap_var_limit Then
                        writer.WriteLine("       > Lunghezza in funzione del rapporto di variazione della sopraelevazione OK (lunghezza maggiore di " & Math.Round(length_rap_var_limit, 4) & "m)")
                        dati.verifiche.Add("Rapporto di variazione della sopraelevazione (lunghezza)", New List(Of String) From {"OK", Math.Round(lungh, 4) & "m", Math.Round(length_rap_var_limit, 4) & "m"})
                    Else
                        writer.WriteLine("       > Lunghezza in funzione del rapporto di variazione della sopraelevazione NON verificato (lunghezza minore di " & Math.Round(length_rap_var_limit, 4) & "m)")
                        dati.verifiche.Add("Rapporto di variazione della sopraelevazione (lunghezza)", New List(Of String) From {"KO", Math.Round(lungh, 4) & "m", Math.Round(length_rap_var_limit, 4) & "m"})
                        IconaNodoErrore(nodoVERIFICA, "STOP")
                    End If

                    '------------- Verifica lunghezza in funzione della pendenza del raccordo (valore limite)
                    Dim length_pend_rac_limit As Double = delta_D * Pow(pendenza_max_raccordo_sopr, -1)
                    If lungh >= length_pend_rac_limit Then
                        writer.WriteLine("       > Lunghezza in funzione della pendenza del raccordo (valore limite) OK (lunghezza maggiore di " & Math.Round(length_pend_rac_limit, 4) & "m)")
                        dati.verifiche.Add("Pendenza del raccordo - valore limite (lunghezza)", New List(Of String) From {"OK", Math.Round(lungh, 4) & "m", Math.Round(length_pend_rac_limit, 4) & "m"})
                    Else
                        writer.WriteLine("       > Lunghezza in funzione della pendenza del raccordo (valore limite) NON verificato (lunghezza minore di " & Math.Round(length_pend_rac_limit, 4) & "m)")
                        dati.verifiche.Add("Pendenza del raccordo - valore limite (lunghezza)", New List(Of String) From {"KO", Math.Round(lungh, 4) & "m", Math.Round(length_pend_rac_limit, 4) & "m"})
                        IconaNodoErrore(nodoVERIFICA, "STOP")
                    End If

                    '------------- Verifica lunghezza in funzione della pendenza del raccordo (valore raccomandato)
                    Dim length_pend_rac_raccomand As Double = delta_D * Pow(pendenza_max_raccordo_sopr2, -1)
                    If lungh >= length_pend_rac_raccomand Then
                        writer.WriteLine("       > Lunghezza in funzione della pendenza del raccordo (valore raccomandato) OK (lunghezza maggiore di " & Math.Round(length_pend_rac_raccomand, 4) & "m)")
                        dati.verifiche.Add("Pendenza del raccordo - valore raccomandato (lunghezza)", New List(Of String) From {"OK", Math.Round(lungh, 4) & "m", Math.Round(length_pend_rac_raccomand, 4) & "m"})
                    Else
                        writer.WriteLine("       > Lunghezza in funzione della pendenza del raccordo (valore raccomandato) NON verificato (lunghezza minore di " & Math.Round(length_pend_rac_raccomand, 4) & "m)")
                        dati.verifiche.Add("Pendenza del raccordo - valore raccomandato (lunghezza)", New List(Of String) From {"KO", Math.Round(lungh, 4) & "m", Math.Round(length_pend_rac_raccomand, 4) & "m"})
                        IconaNodoErrore(nodoVERIFICA, "STOP")
                    End If

                    '------------- Verifica lunghezza in funzione del rapporto di variazione della insufficienza della sopraelevazione
                    Dim length_rap_var_insuff_sopr As Double = V * delta_I / 3.6 * Pow(rapportoinsuff_sopr_limite, -1)
                    If lungh >= length_rap_var_insuff_sopr Then
                        writer.WriteLine("       > Lunghezza in funzione del rapporto di variazione dell'insufficienza di sopraelevazione OK (lunghezza maggiore di " & Math.Round(length_rap_var_insuff_sopr, 4) & "m)")
                        dati.verifiche.Add("Rapporto di variazione dell'insufficienza di sopraelevazione (lunghezza)", New List(Of String) From {"OK", Math.Round(lungh, 4) & "m", Math.Round(length_rap_var_insuff_sopr, 4) & "m"})
                    Else
                        writer.WriteLine("       > Lunghezza in funzione del rapporto di variazione dell'insufficienza di sopraelevazione NON verificato (lunghezza minore di " & Math.Round(length_rap_var_insuff_sopr, 4) & "m)")
                        dati.verifiche.Add("Rapporto di variazione dell'insufficienza di sopraelevazione (lunghezza)", New List(Of String) From {"KO", Math.Round(lungh, 4) & "m", Math.Round(length_rap_var_insuff_sopr, 4) & "m"})
                        IconaNodoErrore(nodoVERIFICA, "STOP")
                    End If

                    '=====VERIFICA ROLLIO
                    Dim omega_lim As Double = CDbl(leggeXML(norma, "VERIFICARANGHI", "Rollio_ranghi", rango)) 'omega limite in [rad/s]

                    ' Limit checks store four items, with an empty third slot between the actual
                    ' value and the limit, unlike the three-item length checks.
                    If omega <= omega_lim Then
                        writer.WriteLine("       > Rollio OK (minore di " & Math.Round(omega_lim, 4) & "rad/s)")
                        dati.verifiche.Add("Rollio", New List(Of String) From {"OK", Math.Round(omega, 4) & "rad/s", "", Math.Round(omega_lim, 4) & "rad/s"})
                    Else
                        writer.WriteLine("       > Rollio NON verificato (maggiore di " & Math.Round(omega_lim, 4) & "rad/s)")
                        dati.verifiche.Add("Rollio", New List(Of String) From {"KO", Math.Round(omega, 4) & "rad/s", "", Math.Round(omega_lim, 4) & "rad/s"})
                        IconaNodoErrore(nodoVERIFICA, "STOP")
                    End If

                    '=====VERIFICA PENDENZA RACCORDO
                    Dim pendenza_raccordo_max As Double = pendenza_max_raccordo_sopr 'pendenza del raccordo di sopraelevazione (valore limite) in [mm/m]

                    If pendenza_raccordo <= pendenza_raccordo_max Then
                        writer.WriteLine("       > Pendenza del raccordo di sopraelevazione - valore limite OK (minore di " & Math.Round(pendenza_raccordo_max, 0) & "mm/m)")
                        dati.verifiche.Add("Pendenza del raccordo di sopraelevazione - valore limite", New List(Of String) From {"OK", Math.Round(pendenza_raccordo, 0) & "mm/m", "", Math.Round(pendenza_raccordo_max, 0) & "mm/m"})
                    Else
                        writer.WriteLine("       > Pendenza del raccordo di sopraelevazione - valore limite NON verificato (maggiore di " & Math.Round(pendenza_raccordo_max, 0) & "mm/m)")
                        dati.verifiche.Add("Pendenza del raccordo di sopraelevazione - valore limite", New List(Of String) From {"KO", Math.Round(pendenza_raccordo, 0) & "mm/m", "", Math.Round(pendenza_raccordo_max, 0) & "mm/m"})
                        IconaNodoErrore(nodoVERIFICA, "STOP")
                    End If

                    '=====VERIFICA PENDENZA RACCORDO raccomandato
                    Dim pendenza_raccordo_max2 As Double = 0 'pendenza del raccordo di sopraelevazione (valore raccomandato) in [mm/m]
                    ' Re-reads the same speed band as the earlier Select, so this limit equals
                    ' pendenza_max_raccordo_sopr2.
                    Select Case V
                        Case Is <= 75
                            pendenza_raccordo_max2 = CDbl(leggeXML(norma, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v75"))
                        Case Is <= 100
                            pendenza_raccordo_max2 = CDbl(leggeXML(norma, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v100"))
                        Case Else
                            pendenza_raccordo_max2 = CDbl(leggeXML(norma, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v500"))
                    End Select

                    If pendenza_raccordo <= pendenza_raccordo_max2 Then
                        writer.WriteLine("       > Pendenza del raccordo di sopraelevazione - valore raccomandato OK (minore di " & Math.Round(pendenza_raccordo_max2, 0) & "mm/m)")
                        dati.verifiche.Add("Pendenza del raccordo di sopraelevazione - valore raccomandato", New List(Of String) From {"OK", Math.Round(pendenza_raccordo, 0) & "mm/m", "", Math.Round(pendenza_raccordo_max2, 0) & "mm/m"})
                    Else
                        writer.WriteLine("       > Pendenza del raccordo di sopraelevazione - valore raccomandato NON verificato (maggiore di " & Math.Round(pendenza_raccordo_max2, 0) & "mm/m)")
                        dati.verifiche.Add("Pendenza del raccordo di sopraelevazione - valore raccomandato", New List(Of String) From {"KO", Math.Round(pendenza_raccordo, 0) & "mm/m", "", Math.Round(pendenza_raccordo_max2, 0) & "mm/m"})
                        IconaNodoErrore(nodoVERIFICA, "STOP")
                    End If


                    '=====VERIFICA CONTRACCOLPO
                    Dim contraccolpo_lim As Double = CDbl(leggeXML(norma, "VERIFICARANGHI", "Contraccolpo_ranghi", rango)) 'contraccolpo limite in [m/s2]

                    ' Compares the jerk from delta_I against the rank's limit. Rounding is for
                    ' display only; the test uses the unrounded values.
                    If contraccolpo <= contraccolpo_lim Then
                        writer.WriteLine("       > Contraccolpo Ψ OK (minore di " & Math.Round(contraccolpo_lim, 4) & "m/s2)")
                        dati.verifiche.Add("Contraccolpo", New List(Of String) From {"OK", Math.Round(contraccolpo, 4) & "m/s2", "", Math.Round(contraccolpo_lim, 4) & "m/s2"})
                    Else
                        writer.WriteLine("       > Contraccolpo Ψ NON verificato (maggiore di " & Math.Round(contraccolpo_lim, 4) & "m/s2)")
                        dati.verifiche.Add("Contraccolpo", New List(Of String) From {"KO", Math.Round(contraccolpo, 4) & "m/s2", "", Math.Round(contraccolpo_lim, 4) & "m/s2"})
                        IconaNodoErrore(nodoVERIFICA, "STOP")
                    End If

                    'fine verifica

                    'INSERISCI IN LISTA PER SCRITTURA VERIFICA_RANGHI.TXT
                    m_listaDati.Add(dati)

                End If

                ' Advanced outside the If so vel(index) stays aligned with the rank's position in
                ' nomiRanghi.
                index += 1
            Next

        Catch ex As System.Exception
            ' Report output already written stays in the stream. The node, if it was created, is
            ' switched to the error icon so the failure shows in the tree.
            writer.WriteLine("       > Errore di sistema - " & ex.Message)
            If nodoVERIFICA IsNot Nothing Then IconaNodoErrore(nodoVERIFICA, "STOP")
        End Try

    End Sub

End Class
