' Checks one circular arc of a Civil 3D alignment against the limits for a selected speed rank. It
' records the result in three places: a text report through the StreamWriter, a node added to the
' given tree, and a datiEnt entry appended to m_listaDati. The arc's length, its radius and the
' cant at its start station feed the kinematic formulas. The limits come from the object's XDATA
' (Emax, Dmax, Vmin, Vmax, NE) and from leggeXML lookups keyed by NE and the rank. The node starts
' with the "OK" icon and any failed check switches it to "STOP"; an exception stops the work, is
' written to the report and marks the node if it already exists.
Imports System.IO
Imports System.Runtime.InteropServices.JavaScript.JSType
Imports System.Windows.Forms.VisualStyles
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.ApplicationServices

Imports acadApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil
Imports System.Xml.Serialization
Imports System.Collections.Generic
Imports Autodesk.AutoCAD.Colors
Imports System.Diagnostics.Eventing
Imports System.Drawing.Printing
Imports Autodesk.AutoCAD.Windows

Partial Public Class mirafen
    Implements IExtensionApplication


    ''' <summary>
    ''' Called for one arc, where pos is the zero-based element index shown as pos+1 and datiT holds
    ''' comma-separated speeds in the order of nomiRanghi. Only the rank equal to rangoSel is
    ''' checked. The report header and the node are written even when no rank matches, and in that
    ''' case nothing is added to m_listaDati.
    ''' </summary>
    Private Sub verificaRanghiCurva(ByVal pos As Integer, ByVal oC As AlignmentArc, ByVal nodi As TreeNodeCollection, ByVal writer As StreamWriter, datiT As String, rangoSel As String)
        ' Declared outside the Try so the Catch can mark the node; it stays Nothing if the failure
        ' happens before the node is added.
        Dim nodoalignment As TreeNode = Nothing
        Try
            Dim Arc_Lunghezza, Arc_Raggio, A, B, C, P, sopraelevazione As Double
            Dim NE As String

            ' Length along the alignment is the station difference, e.g. stations 1250.0 to 1480.5
            ' give 230.5 m.
            Arc_Lunghezza = oC.EndStation - oC.StartStation
            Arc_Raggio = oC.Radius
            ' At least four pieces are needed, since vel(0) to vel(3) are printed below; fewer
            ' makes the indexing throw and the Catch takes over.
            Dim vel As String() = datiT.Split(",")

            ' NE selects the section that the leggeXML lookups below read from.
            NE = ReadObjectXDATA("NE")

            Dim Emax, Dmax, Vmin, Vmax As Double

            Emax = ReadObjectXDATA("Emax")
            Dmax = ReadObjectXDATA("Dmax")
            Vmin = ReadObjectXDATA("Vmin")
            Vmax = ReadObjectXDATA("Vmax")
            sopraelevazione = 0

            ' Looks for a cant critical station at the arc's start within a tolerance of 0.1; if
            ' none is found the cant stays 0 and every check below uses zero cant.
            Dim cs As CANTCriticalStation = m_Alignment.CANTCriticalStaitons.GetCriticalStationAt(oC.StartStation, 0.1)
            If (cs IsNot Nothing) Then
                ' Scaled by 1000 so the value is in the mm used by the report and by all the cant
                ' formulas below.
                sopraelevazione = cs.AppliedCANT * 1000
            End If

            writer.WriteLine()

            'Scrive i dati nella relazione
            writer.WriteLine("ID=" & pos + 1 & " Curva circolare, da progressiva " & ScriviProgressiva(oC.StartStation) & " a " & ScriviProgressiva(oC.EndStation) & " [Lunghezza=" & Math.Round(Arc_Lunghezza, 4) & "m, Raggio=" & Math.Round(oC.Radius, 4) & "m, Sopraelevazione=" & Math.Round(sopraelevazione, 0) & "mm]")
            ' The four speeds are printed in fixed positions labelled A, B, C and P, whatever the
            ' rank names in nomiRanghi are.
            writer.WriteLine("       > A = " & Math.Round(CDbl(vel(0)), 2) & "Km/h")
            writer.WriteLine("       > B = " & Math.Round(CDbl(vel(1)), 2) & "Km/h")
            writer.WriteLine("       > C = " & Math.Round(CDbl(vel(2)), 2) & "Km/h")
            writer.WriteLine("       > P = " & Math.Round(CDbl(vel(3)), 2) & "Km/h")

            ' The node is created only after the report header, so a failure while writing the
            ' header leaves no node for the Catch to mark.
            nodoalignment = nodi.Add(Convert.ToString(pos + 1), Convert.ToString(pos + 1) & " - Curva circolare")
            nodoalignment.Tag = (pos + 1).ToString 'Aggiunge il tag con la posizione
            'Aggiunge Icona nodo
            IconaNodo(nodoalignment, "OK")

            Dim Str_Punto_Iniziale, Str_Punto_finale As String

            'Presenta i dati nel formato richiesto e li scrive
            Str_Punto_Iniziale = "Punto Iniziale = (" & Math.Round(oC.StartPoint.X, 3) & "," & Math.Round(oC.StartPoint.Y, 3) & ")"
            Str_Punto_finale = "Punto Finale = (" & Math.Round(oC.EndPoint.X, 3) & "," & Math.Round(oC.EndPoint.Y, 3) & ")"
            writer.WriteLine("       > " & Str_Punto_Iniziale & ", " & Str_Punto_finale)
            Dim cont As Integer = 0
            For Each rango As String In nomiRanghi
                If rango = rangoSel Then
                    Dim oTemp As New datiEnt
                    oTemp.progressive = New Dictionary(Of String, String)
                    oTemp.verifiche = New Dictionary(Of String, List(Of String))
                    oTemp.editabili = New Dictionary(Of String, String)
                    ' Identifier joins the one-based position and the rank name, e.g. pos 2 with
                    ' rank "A" gives "3A".
                    oTemp.pos = (pos + 1).ToString & rango
                    oTemp.tipo = "Curva circolare"
                    oTemp.progressive.Add("Iniziale", ScriviProgressiva(oC.StartStation))
                    oTemp.progressive.Add("Finale", ScriviProgressiva(oC.EndStation))

                    ' The rank's own speed is stored with the rank name as its key.
                    oTemp.progressive.Add(rango, Math.Round(CDbl(vel(cont)), 2) & "Km/h")
                    oTemp.progressive.Add("Lunghezza", Math.Round(Arc_Lunghezza, 4) & "m")
                    oTemp.progressive.Add("Raggio", Math.Round(oC.Radius, 4) & "m")
                    oTemp.progressive.Add("Punto Iniziale", Math.Round(oC.StartPoint.X, 3) & "," & Math.Round(oC.StartPoint.Y, 3))
                    oTemp.progressive.Add("Punto Finale", Math.Round(oC.EndPoint.X, 3) & "," & Math.Round(oC.EndPoint.Y, 3))


                    writer.WriteLine("Rango " & rango)

                    'Velocità imposta
                    Dim vi, vf, Vd As Double

                    vi = CDbl(vel(cont))
                    ' The cant excess is that of the slowest trains, at the minimum speed.
                    vf = Vmin
                    Vd = vi
                    'Legge i dati di verifica
                    Dim Gamma_max As Double 'Insufficienza di sopraelevazione massima
                    ' Gamma_max is the rank-specific cant deficiency limit read from the NE
                    ' section; CDbl throws if the lookup returns text that is not a number.
                    Gamma_max = CDbl(leggeXML(NE, "VERIFICARANGHI", "Insufficienza_sopraelevazione_ranghi", rango))
                    writer.WriteLine("Parametri Cinematici")
                    oTemp.progressive.Add("Sopraelevazione", Math.Round(sopraelevazione, 0) & "mm")
                    writer.WriteLine("       > Sopraelevazione = " & Math.Round(sopraelevazione, 0) & "mm")
                    Dim Insufficienza_sopraelevazione As Double
                    ' Worked example: vi 100 km/h, radius 1000 m and cant 80 mm give
                    ' 11.8*10000/1000 - 80 = 38 mm; a negative result means the cant exceeds what
                    ' the speed needs.
                    Insufficienza_sopraelevazione = 11.8 * vi ^ 2 / Arc_Raggio - sopraelevazione
                    oTemp.progressive.Add("Insufficienza di sopraelevazione", Math.Round(Insufficienza_sopraelevazione, 0) & "mm")
                    writer.WriteLine("       > Insufficienza di sopraelevazione = " & Math.Round(Insufficienza_sopraelevazione, 0) & "mm")
                    Dim Accelerazione_non_compesata As Double
                    ' With the 38 mm above this gives 38/153 ≈ 0.2484 m/s2, which is later
                    ' compared with the rank's limit from the XML.
                    Accelerazione_non_compesata = Insufficienza_sopraelevazione / 153
                    oTemp.progressive.Add("Accelerazione non compensata", Math.Round(Accelerazione_non_compesata, 4) & "m/s2")
                    writer.WriteLine("       > Accelerazione non compensata = " & Math.Round(Accelerazione_non_compesata, 4) & "m/s2")
                    Dim Eccesso_sopraelevazione As Double
                    ' Uses vf (Vmin) instead of vi; with cant 80 mm, Vmin 60 km/h and radius 1000
                    ' m it gives 80 - 11.8*3600/1000 = 37.52 mm.
                    Eccesso_sopraelevazione = sopraelevazione - 11.8 * vf ^ 2 / Arc_Raggio
                    oTemp.progressive.Add("Eccesso di sopraelevazione", Math.Round(Eccesso_sopraelevazione, 0) & "mm")
                    writer.WriteLine("       > Eccesso di sopraelevazione = " & Math.Round(Eccesso_sopraelevazione, 0) & "mm")
                    Dim Accelerazione_ipercompensata As Double
                    ' 12.96 is 3.6 squared and turns km/h into m/s inside v²/R, while 9.81 is
                    ' gravity; with the same data this gives 80*9.81/1500 - 3600/12960 ≈ 0.5232 -
                    ' 0.2778 = 0.2454 m/s2.
                    Accelerazione_ipercompensata = (sopraelevazione * 9.81) / 1500 - ((vf ^ 2) / (12.96 * Arc_Raggio))
                    oTemp.progressive.Add("Accelerazione ipercompensata", Math.Round(Accelerazione_ipercompensata, 4) & "m/s2")
                    writer.WriteLine("       > Accelerazione ipercompensata= " & Math.Round(Accelerazione_ipercompensata, 4) & "m/s2")
                    'Verifica ranghi
                    writer.WriteLine("Verifica Normativa")
                    ' The radius goes into editabili with one decimal, apart from the four-decimal
                    ' text stored in progressive.
                    oTemp.editabili.Add("Raggio", Arc_Raggio.ToString("0.0"))

                    Dim vettura_es_sop_effettiva = (vi ^ 2) / Arc_Raggio
                    Dim vettura_in_sop_effettiva = (vf ^ 2) / Arc_Raggio
                    ' The three bounds all come from the 11.8·v²/R relation solved for R:
                    ' R_min_ottimale uses the rank speed with Dmax+Gamma_max, R_min_impossibile
                    ' uses Vmin with Dmax-Emax, and R_min_assoluto_1 uses the gap between vi² and
                    ' Vmin².
                    Dim R_min_ottimale = (11.8 / (Dmax + Gamma_max)) * (vi ^ 2) ' PAG 5,6 - App-2
                    Dim R_min_impossibile = (11.8 / (Dmax - Emax)) * (Vmin ^ 2)
                    Dim R_min_assoluto_1 = (11.8 * (vi ^ 2 - Vmin ^ 2)) / (Emax + Gamma_max)

                    ' This ratio picks the form of the radius check: above 160 the radius must lie
                    ' between R_min_ottimale and R_min_impossibile, otherwise it only needs to
                    ' reach R_min_assoluto_1. The verifiche key differs too ("Raggio" against
                    ' "Raggio minimo"), so code reading m_listaDati finds the radius result under
                    ' one key or the other.
                    If ((Gamma_max * Vmin ^ 2 + Emax * Vmax ^ 2) / (Vmax ^ 2 - Vmin ^ 2)) > 160 Then
                        If Arc_Raggio >= R_min_ottimale And Arc_Raggio <= R_min_impossibile Then
                            writer.WriteLine("       > Raggio della curva OK (compreso tra " & Math.Round(R_min_ottimale, 4) & "m e " & Math.Round(R_min_impossibile, 4) & "m)")
                            ' Each verifiche list starts with OK or KO, then the measured value,
                            ' then the bounds; the interval form carries both bounds and the
                            ' minimum form only one.
                            oTemp.verifiche.Add("Raggio", New List(Of String) From {"OK", Math.Round(Arc_Raggio, 4) & "m", Math.Round(R_min_ottimale, 4) & "m", Math.Round(R_min_impossibile, 4) & "m"})
                        Else
                            writer.WriteLine("       > Raggio della curva NON verificato (non compreso tra " & Math.Round(R_min_ottimale, 4) & "m e " & Math.Round(R_min_impossibile, 4) & "m)")
                            oTemp.verifiche.Add("Raggio", New List(Of String) From {"KO", Math.Round(Arc_Raggio, 4) & "m", Math.Round(R_min_ottimale, 4) & "m", Math.Round(R_min_impossibile, 4) & "m"})
                            IconaNodoErrore(nodoalignment, "STOP")
                        End If
                    Else
                        If Arc_Raggio >= R_min_assoluto_1 Then
                            writer.WriteLine("       > Raggio della curva OK (maggiore di " & Math.Round(R_min_assoluto_1, 4) & "m)")
                            oTemp.verifiche.Add("Raggio minimo", New List(Of String) From {"OK", Math.Round(Arc_Raggio, 4) & "m", Math.Round(R_min_assoluto_1, 4) & "m"})
                        Else
                            writer.WriteLine("       > Raggio della curva NON verificato (minore di " & Math.Round(R_min_assoluto_1, 4) & "m)")
                            oTemp.verifiche.Add("Raggio minimo", New List(Of String) From {"KO", Math.Round(Arc_Raggio, 4) & "m", Math.Round(R_min_assoluto_1, 4) & "m"})
                            IconaNodoErrore(nodoalignment, "STOP")
                        End If
                    End If

                    'Lunghezza minima

                    Dim Lunghezza_min, Lunghezza_applicabile As Double

                    Lunghezza_min = 0
                    ' The minimum length is vi divided by a speed-band factor read from the XML
                    ' (v70, v200, v500). Only the band up to 70 km/h has a 20 m floor; e.g. with a
                    ' factor of 4, 60 km/h gives 15 m, which is raised to 20 m.
                    If vi <= 70 Then
                        Lunghezza_min = vi / CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Lunghezza_minima_curve", ("v70")))
                        If Lunghezza_min < 20 Then Lunghezza_min = 20
                    ElseIf vi > 70 And vi <= 200 Then
                        Lunghezza_min = vi / CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Lunghezza_minima_curve", ("v200")))
                    ElseIf vi > 200 Then
                        Lunghezza_min = vi / CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Lunghezza_minima_curve", ("v500")))
                    End If

                    ' Compares the station length with the band's minimum; the minimum is written
                    ' unrounded together with the speed it was computed for.
                    If Arc_Lunghezza >= Lunghezza_min Then
                        writer.WriteLine("       > Lunghezza MIN della curva OK (maggiore di " & Lunghezza_min & "m a " & vi & "Km/h)")
                        oTemp.verifiche.Add("Lunghezza minima curva", New List(Of String) From {"OK", Math.Round(Arc_Lunghezza, 4) & "m", Lunghezza_min & "m a " & vi & "Km/h"})
                    Else
                        writer.WriteLine("       > Lunghezza MIN della curva NON verificata (minore di " & Lunghezza_min & "m a " & vi & "Km/h)")
                        oTemp.verifiche.Add("Lunghezza minima curva", New List(Of String) From {"KO", Math.Round(Arc_Lunghezza, 4) & "m", Lunghezza_min & "m a " & vi & "Km/h"})
                        IconaNodoErrore(nodoalignment, "STOP")
                    End If

                    'sopraeleveazione
                    Dim Sopraeleveazione_max As Double
                    ' Fixed cant limit in mm, not read from XML; the same value 160 appears as a
                    ' literal in the ratio test for the radius check.
                    Sopraeleveazione_max = 160
                    If sopraelevazione <= Sopraeleveazione_max Then
                        writer.WriteLine("       > Sopraeleveazione massima OK (minore di " & Sopraeleveazione_max & "mm)")
                        ' The empty third item keeps the limit at index 3, the same slot the upper
                        ' bound takes in the interval radius check.
                        oTemp.verifiche.Add("Sopraeleveazione massima", New List(Of String) From {"OK", Math.Round(sopraelevazione, 0) & "mm", "", Sopraeleveazione_max & "mm a " & vi & "Km/h"})
                    Else
                        writer.WriteLine("       > Sopraeleveazione massima NON verificata (maggiore di " & Sopraeleveazione_max & "mm)")
                        oTemp.verifiche.Add("Sopraeleveazione massima", New List(Of String) From {"KO", Math.Round(sopraelevazione, 0) & "mm", "", Sopraeleveazione_max & "mm a " & vi & "Km/h"})
                        IconaNodoErrore(nodoalignment, "STOP")
                    End If

                    'Insufficienza di sopraelevazione
                    If Insufficienza_sopraelevazione <= Gamma_max Then
                        ' The value is stored unrounded in verifiche, unlike the rounded value
                        ' written to progressive.
                        writer.WriteLine("       > Insufficienza di sopraelevazione OK (minore di " & Gamma_max & "mm)")
                        oTemp.verifiche.Add("Insufficienza di sopraelevazione massima", New List(Of String) From {"OK", Insufficienza_sopraelevazione & "mm", "", Gamma_max & "mm"})
                    Else
                        writer.WriteLine("       > Insufficienza di sopraelevazione NON verificata (maggiore di " & Gamma_max & "mm)")
                        oTemp.verifiche.Add("Insufficienza di sopraelevazione massima", New List(Of String) From {"KO", Insufficienza_sopraelevazione & "mm", "", Gamma_max & "mm"})
                        IconaNodoErrore(nodoalignment, "STOP")
                    End If

                    'Accelerazione massima non compensata
                    Dim Accelerazione_max As Double
                    ' Read per rank like Gamma_max, so each rank can have its own lateral
                    ' acceleration limit.
                    Accelerazione_max = CDbl(leggeXML(NE, "VERIFICARANGHI", "Accelerazione_non_compensata_ranghi", rango))
                    If Accelerazione_non_compesata <= Accelerazione_max Then
                        writer.WriteLine("       > Accelerazione massima non compensata OK (minore di " & Accelerazione_max & "m/s2)")
                        oTemp.verifiche.Add("Accelerazione massima non compensata", New List(Of String) From {"OK", Accelerazione_non_compesata & "m/s2", "", Accelerazione_max & "m/s2"})
                    Else
                        writer.WriteLine("       > Accelerazione massima non compensata NON verificata (maggiore di " & Accelerazione_max & "m/s2)")
                        oTemp.verifiche.Add("Accelerazione massima non compensata", New List(Of String) From {"KO", Accelerazione_non_compesata & "m/s2", "", Accelerazione_max & "m/s2"})
                        IconaNodoErrore(nodoalignment, "STOP")
                    End If

                    'Eccesso sopraeleveazione massimo

                    Dim Eccesso_sopraeleveazione_max As Double
                    ' Fixed mm limit; since the excess is computed with Vmin, this check does not
                    ' depend on the rank speed.
                    Eccesso_sopraeleveazione_max = 110
                    If Eccesso_sopraelevazione <= Eccesso_sopraeleveazione_max Then
                        writer.WriteLine("       > Eccesso sopraeleveazione massimo OK (minore di " & Eccesso_sopraeleveazione_max & "mm)")
                        oTemp.verifiche.Add("Eccesso sopraeleveazione massimo", New List(Of String) From {"OK", Eccesso_sopraelevazione & "mm", "", Eccesso_sopraeleveazione_max & "mm"})
                    Else
                        writer.WriteLine("       > Eccesso sopraeleveazione massimo NON verificata (maggiore di " & Eccesso_sopraeleveazione_max & "mm)")
                        oTemp.verifiche.Add("Eccesso sopraeleveazione massimo", New List(Of String) From {"KO", Eccesso_sopraelevazione & "mm", "", Eccesso_sopraeleveazione_max & "mm"})
                        IconaNodoErrore(nodoalignment, "STOP")
                    End If

                    'Accelerazione ipercompensata massima
                    Dim Accelerazione_ipercompensata_max As Double
                    ' Fixed limit in m/s2, compared with the value computed from vf; the raw value
                    ' goes into the list, as with the other acceleration check.
                    Accelerazione_ipercompensata_max = 0.7194
                    If Accelerazione_ipercompensata <= Accelerazione_ipercompensata_max Then
                        writer.WriteLine("       > Accelerazione ipercompensata massima OK (minore di " & Accelerazione_ipercompensata_max & "m/s2)")
                        oTemp.verifiche.Add("Accelerazione ipercompensata massima", New List(Of String) From {"OK", Accelerazione_ipercompensata & "m/s2", "", Accelerazione_ipercompensata_max & "m/s2"})
                    Else
                        writer.WriteLine("       > Accelerazione ipercompensata massima NON verificata (maggiore di " & Accelerazione_ipercompensata_max & "m/s2)")
                        oTemp.verifiche.Add("Accelerazione ipercompensata massima", New List(Of String) From {"KO", Accelerazione_ipercompensata & "m/s2", "", Accelerazione_ipercompensata_max & "m/s2"})

                        IconaNodoErrore(nodoalignment, "STOP")
                    End If

                    ' Appended only after every check has finished; an exception partway through
                    ' leaves this rank out of m_listaDati.
                    Me.m_listaDati.Add(oTemp)
                End If
                ' The index advances for every rank, not just the selected one, so vel(cont) is
                ' the speed at that rank's position in nomiRanghi. The order of datiT must
                ' therefore match nomiRanghi.
                cont += 1
            Next


        Catch ex As System.Exception
            ' Any failure ends here, whether in parsing the speeds, in the XML values or in
            ' filling the dictionaries; the exception is not rethrown, so the caller carries on
            ' normally.
            writer.WriteLine("       > Errore di sistema - " & ex.Message)
            ' Marks the arc only if its node was already added; a failure in the header part
            ' leaves only the report line.
            If nodoalignment IsNot Nothing Then IconaNodoErrore(nodoalignment, "STOP")
        End Try
    End Sub


End Class
