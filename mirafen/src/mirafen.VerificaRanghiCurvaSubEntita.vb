' Runs the kinematic and regulatory checks on one circular arc of the alignment for a single speed
' category, reporting to three places at once: the text report, a tree node and a datiEnt record
' appended to m_listaDati. Limits come from the object's XDATA (Emax, Dmax, Vmin, Vmax, NE) and
' from the XML tables keyed by NE, and the applied cant is read from the alignment's critical
' station at the arc's start. Cant deficiency, cant excess and the two lateral accelerations are
' derived first, then compared with their limits. Each check writes OK or NON verificato, adds a
' result list to dati.verifiche and, on failure, sets the node's icon to STOP.
Imports System.Security.Cryptography.Pkcs
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports System.IO
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.Aec.DatabaseServices
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Microsoft.SqlServer
Imports Autodesk.Civil.DatabaseServices.Styles
Imports System.Reflection.Metadata
Imports System.Reflection.Emit
Imports System.Windows.Forms.Design
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Net
Imports System.Net.Sockets
Imports System.Math
Imports Autodesk.Aec.PropertyData
Imports Autodesk.Aec.PropertyData.DatabaseServices
Imports System.Drawing.Drawing2D


Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports System.Runtime.InteropServices
Imports AecUtils = Autodesk.Civil.DatabaseServices

Imports QRCoder
Partial Public Class mirafen

    Implements IExtensionApplication

    ''' <summary>
    ''' Checks one circular arc for the category rangoSel only. m_listaDati, nomiRanghi and
    ''' m_Alignment must be set before the call. Any exception is written to the report and marks the
    ''' tree node, if already added, with nothing added to m_listaDati.
    ''' </summary>
    Private Sub verificaRanghiCurva(pos As Integer, subentity As Integer, oC As AlignmentSubEntityArc, nodi As TreeNodeCollection, writer As StreamWriter, datiT As String, rangoSel As String)

        ' Declared outside the Try so the Catch can tell whether the node was already created
        ' before marking it.
        Dim tn As TreeNode = Nothing
        Try
            Dim lunghezza As Double = oC.EndStation - oC.StartStation
            Dim raggioC As Double = oC.Radius
            ' The comma-separated speeds are used by position: indexes 0 to 3 are printed as A, B,
            ' C and P, and vel(j) is paired with the j-th entry of nomiRanghi. Fewer than four
            ' values throws at the report lines below, before the tree node exists. CDbl parses
            ' with the current culture, so a decimal comma or point must match it.
            Dim vel As String() = datiT.Split(",")

            ' ReadObjectXDATA results are assigned to Double without explicit conversion. Only NE
            ' stays a string, because it selects the XML tables for leggeXML.
            Dim NE As String = ReadObjectXDATA("NE")
            Dim emax As Double = ReadObjectXDATA("Emax")
            Dim Dmax As Double = ReadObjectXDATA("Dmax")
            Dim Vmin As Double = ReadObjectXDATA("Vmin")
            Dim Vmax As Double = ReadObjectXDATA("Vmax")
            Dim sopraelevazione As Double = 0.0
            ' Looks up a critical station within 0.1 of the arc's start station. AppliedCANT is
            ' multiplied by 1000 so the cant is handled in mm from here on. With no station found,
            ' the cant stays 0 and every check runs against a flat curve.
            Dim oCriticalStation As CANTCriticalStation = m_Alignment.CANTCriticalStaitons.GetCriticalStationAt(oC.StartStation, 0.1)
            If Not IsNothing(oCriticalStation) Then
                sopraelevazione = oCriticalStation.AppliedCANT * 1000
            End If


            writer.WriteLine()
            ' The ID is the one-based entity position and the sub-entity index, e.g. pos 2 and
            ' subentity 1 give "3.1". The same string is used below as the node key, node tag and
            ' prefix of dati.pos.
            writer.WriteLine("ID=" & pos + 1 & "." & subentity & " Curva circolare, da progressiva " & ScriviProgressiva(oC.StartStation) & " a " & ScriviProgressiva(oC.EndStation) & " [Lunghezza=" & Math.Round(lunghezza, 4) & "m, Raggio=" & Math.Round(oC.Radius, 4) & "m, Sopraelevazione=" & Math.Round(sopraelevazione, 0) & "mm]")
            writer.WriteLine("       > A = " & Math.Round(CDbl(vel(0)), 2) & "Km/h")
            writer.WriteLine("       > B = " & Math.Round(CDbl(vel(1)), 2) & "Km/h")
            writer.WriteLine("       > C = " & Math.Round(CDbl(vel(2)), 2) & "Km/h")
            writer.WriteLine("       > P = " & Math.Round(CDbl(vel(3)), 2) & "Km/h")
            tn = nodi.Add(Convert.ToString(pos + 1) & "." & subentity, Convert.ToString(pos + 1) & "." & subentity & " - Curva circolare")
            tn.Tag = (pos + 1).ToString & "." & subentity
            ' The node starts as OK. Every failed check below calls IconaNodoErrore on it, so one
            ' failure is enough to show STOP.
            IconaNodo(tn, "OK")
            Dim puntoIniziale, puntoFinale As String

            puntoIniziale = "Punto Iniziale = (" & Math.Round(oC.StartPoint.X, 3) & "," & Math.Round(oC.StartPoint.Y, 3) & ")"
            puntoFinale = "Punto Finale = (" & Math.Round(oC.EndPoint.X, 3) & "," & Math.Round(oC.EndPoint.Y, 3) & ")"


            writer.WriteLine("       > " & puntoIniziale & ", " & puntoFinale)
            ' j counts every entry of nomiRanghi, not only the matching one, so vel(j) is the
            ' speed stored at the same position as rangoSel.
            Dim j As Integer = 0
            For Each rango In nomiRanghi
                If rango = rangoSel Then
                    Dim dati As New datiEnt
                    dati.progressive = New Dictionary(Of String, String)
                    dati.verifiche = New Dictionary(Of String, List(Of String))
                    dati.editabili = New Dictionary(Of String, String)
                    ' The category name is appended with no separator, e.g. "3.1" and "A" give
                    ' "3.1A".
                    dati.pos = (pos + 1).ToString & "." & subentity & rango
                    dati.tipo = "Curva circolare"
                    dati.progressive.Add("Iniziale", ScriviProgressiva(oC.StartStation))
                    dati.progressive.Add("Finale", ScriviProgressiva(oC.EndStation))
                    ' Keyed by the category name itself. Dictionary.Add throws on a duplicate, so
                    ' a category called like one of the fixed keys would end in the Catch.
                    dati.progressive.Add(rango, Math.Round(CDbl(vel(j)), 2) & "Km/h")
                    dati.progressive.Add("Lunghezza", Math.Round(lunghezza, 4) & "m")
                    dati.progressive.Add("Raggio", Math.Round(oC.Radius, 4) & "m")
                    dati.progressive.Add("Punto Iniziale", Math.Round(oC.StartPoint.X, 3) & "," & Math.Round(oC.StartPoint.Y, 3))
                    dati.progressive.Add("Punto Finale", Math.Round(oC.EndPoint.X, 3) & "," & Math.Round(oC.EndPoint.Y, 3))

                    writer.WriteLine("Rango " & rango)
                    Dim VC As Double = vel(j)
                    ' The excess and the overcompensated acceleration are those of the slowest
                    ' trains, at the minimum speed.
                    Dim VCC As Double = Vmin
                    ' Permitted cant deficiency for this category, read from the XML table. It is
                    ' both the deficiency limit and an input to the radius formulas.
                    Dim ISDX As Double = leggeXML(NE, "VERIFICARANGHI", "Insufficienza_sopraelevazione_ranghi", rango)
                    writer.WriteLine("Parametri Cinematici")
                    ' SOPRAELEVAZIONE
                    dati.progressive.Add("Sopraelevazione", Math.Round(sopraelevazione, 0) & "mm")
                    writer.WriteLine("       > Sopraelevazione = " & Math.Round(sopraelevazione, 0) & "mm")
                    ' insufficienza di sopraelevazione teorica
                    Dim ISDx_teorica As Double = 11.8 * (VC ^ 2) / raggioC - sopraelevazione
                    dati.progressive.Add("Insufficienza di sopraelevazione", Math.Round(ISDx_teorica, 0) & "mm")
                    writer.WriteLine("       > Insufficienza di sopraelevazione = " & Math.Round(ISDx_teorica, 0) & "mm")
                    ' accelerazione non compensata
                    Dim acc_non_compensata As Double = ISDx_teorica / 153
                    dati.progressive.Add("Accelerazione non compensata", Math.Round(acc_non_compensata, 4) & "m/s2")
                    writer.WriteLine("       > Accelerazione non compensata = " & Math.Round(acc_non_compensata, 4) & "m/s2")
                    ' eccesso di sopraelevazione
                    Dim EsdX_teorica As Double = sopraelevazione - (11.8 * VCC ^ 2 / raggioC)
                    dati.progressive.Add("Eccesso di sopraelevazione", Math.Round(EsdX_teorica, 0) & "mm")
                    writer.WriteLine("       > Eccesso di sopraelevazione = " & Math.Round(EsdX_teorica, 0) & "mm")
                    ' accelerazione ipercompensata
                    Dim ac_ipercompensata = (sopraelevazione * 9.81) / 1500 - VCC ^ 2 / (12.96 * raggioC)
                    dati.progressive.Add("Accelerazione ipercompensata", Math.Round(ac_ipercompensata, 4) & "m/s2")
                    writer.WriteLine("       > Accelerazione ipercompensata= " & Math.Round(ac_ipercompensata, 4) & "m/s2")

                    writer.WriteLine("Verifica Normativa")
                    ' The radius is stored with one decimal in the current culture's format.
                    dati.editabili.Add("Raggio", raggioC.ToString("0.0"))
                    ' verifica del raggio di curvatura
                    ' - per basse velocità
                    Dim Racc_min = 11.8 / (Dmax + ISDX) * (VC ^ 2)
                    Dim Racc_maxS = 11.8 / (Dmax - emax) * (Vmin ^ 2)
                    ' - per alte velocità

                    Dim rmin = (11.8 * (VC ^ 2 - Vmin ^ 2)) / (emax + ISDX)

                    ' Picks which radius check applies. Example: ISDX=100, emax=160, Vmin=60,
                    ' Vmax=160 gives (360000+4096000)/22000 ≈ 202.5 > 160, so the band check runs.
                    ' The band check stores key "Raggio" with four entries (status, radius, min,
                    ' max). The other branch stores "Raggio minimo" with three, so readers of
                    ' dati.verifiche must handle both.
                    If (ISDX * Vmin ^ 2 + emax * Vmax ^ 2) / (Vmax ^ 2 - Vmin ^ 2) > 160 Then
                        If raggioC >= Racc_min And raggioC <= Racc_maxS Then
                            writer.WriteLine("       > Raggio della curva OK (compreso tra " & Math.Round(Racc_min, 4) & "m e " & Math.Round(Racc_maxS, 4) & "m)")
                            dati.verifiche.Add("Raggio", New List(Of String) From {"OK", Math.Round(raggioC, 4) & "m", Math.Round(Racc_min, 4) & "m", Math.Round(Racc_maxS, 4) & "m"})
                        Else
                            writer.WriteLine("       > Raggio della curva NON verificato (non compreso tra " & Math.Round(Racc_min, 4) & "m e " & Math.Round(Racc_maxS, 4) & "m)")
                            dati.verifiche.Add("Raggio", New List(Of String) From {"KO", Math.Round(raggioC, 4) & "m", Math.Round(Racc_min, 4) & "m", Math.Round(Racc_maxS, 4) & "m"})
                            IconaNodoErrore(tn, "STOP")
                        End If
                    Else
                        ' rmin example: VC=100, Vmin=60, emax=160, ISDX=100 gives 11.8·6400/260 ≈
                        ' 290.46 m.
                        If raggioC >= rmin Then
                            writer.WriteLine("       > Raggio della curva OK (maggiore di " & Math.Round(rmin, 4) & "m)")
                            dati.verifiche.Add("Raggio minimo", New List(Of String) From {"OK", Math.Round(raggioC, 4) & "m", Math.Round(rmin, 4) & "m"})
                        Else
                            writer.WriteLine("       > Raggio della curva NON verificato (minore di " & Math.Round(rmin, 4) & "m)")
                            dati.verifiche.Add("Raggio minimo", New List(Of String) From {"KO", Math.Round(raggioC, 4) & "m", Math.Round(rmin, 4) & "m"})
                            IconaNodoErrore(tn, "STOP")
                        End If
                    End If


                    ' The divisor depends on the speed band: up to 70 km/h, above 70 up to 200, or
                    ' above 200, each read from the XML table. Only the lowest band is floored at
                    ' 20 m, e.g. VC=60 with a divisor of 4 gives 15, raised to 20. lunMin is
                    ' reported without rounding.
                    Dim lunMin As Double = 0
                    If VC <= 70 Then
                        lunMin = VC / leggeXML(NE, "VERIFICAFERROVIARIA", "Lunghezza_minima_curve", "v70")
                        If lunMin < 20 Then
                            lunMin = 20
                        End If
                    ElseIf VC > 70 And VC <= 200 Then
                        lunMin = VC / leggeXML(NE, "VERIFICAFERROVIARIA", "Lunghezza_minima_curve", "v200")
                    ElseIf VC > 200 Then
                        lunMin = VC / leggeXML(NE, "VERIFICAFERROVIARIA", "Lunghezza_minima_curve", "v500")
                    End If
                    ' Compares the arc length between stations with lunMin; the minimum is paid
                    ' for by the whole arc, not by a part of it.
                    If lunghezza >= lunMin Then
                        writer.WriteLine("       > Lunghezza MIN della curva OK (maggiore di " & lunMin & "m a " & VC & "Km/h)")
                        dati.verifiche.Add("Lunghezza minima curva", New List(Of String) From {"OK", Math.Round(lunghezza, 4) & "m", lunMin & "m a " & VC & "Km/h"})
                    Else
                        writer.WriteLine("       > Lunghezza MIN della curva NON verificata (minore di " & lunMin & "m a " & VC & "Km/h)")
                        dati.verifiche.Add("Lunghezza minima curva", New List(Of String) From {"KO", Math.Round(lunghezza, 4) & "m", lunMin & "m a " & VC & "Km/h"})
                        IconaNodoErrore(tn, "STOP")
                    End If

                    ' Verifica sopraelevazione

                    Dim sopraelevazione_max As Double = 160
                    ' eccesso di sopraelevazione al di fuori delle gallerie e dei sotto passaggi stretti
                    If sopraelevazione <= sopraelevazione_max Then
                        writer.WriteLine("       > Sopraeleveazione massima OK (minore di " & sopraelevazione_max & "mm)")
                        dati.verifiche.Add("Sopraeleveazione massima", New List(Of String) From {"OK", Math.Round(sopraelevazione, 0) & "mm", "", sopraelevazione_max & "mm a " & VC & "Km/h"})
                    Else
                        writer.WriteLine("       > Sopraeleveazione massima NON verificata (maggiore di " & sopraelevazione_max & "mm)")
                        dati.verifiche.Add("Sopraeleveazione massima", New List(Of String) From {"KO", Math.Round(sopraelevazione, 0) & "mm", "", sopraelevazione_max & "mm a " & VC & "Km/h"})
                        IconaNodoErrore(tn, "STOP")
                    End If

                    ' verifica alla soglia dizione 5.2.2.2.1.3 - Su Binari Esistenti
                    If ISDx_teorica <= ISDX Then
                        writer.WriteLine("       > Insufficienza di sopraelevazione OK (minore di " & ISDX & "mm)")
                        dati.verifiche.Add("Insufficienza di sopraelevazione massima", New List(Of String) From {"OK", ISDx_teorica & "mm", "", ISDX & "mm"})
                    Else
                        writer.WriteLine("       > Insufficienza di sopraelevazione NON verificata (maggiore di " & ISDX & "mm)")
                        dati.verifiche.Add("Insufficienza di sopraelevazione massima", New List(Of String) From {"KO", ISDx_teorica & "mm", "", ISDX & "mm"})
                        IconaNodoErrore(tn, "STOP")
                    End If
                    ' verifica accelerazioni non compensate dizione 4.2.08 - r
                    Dim acc_nc_max As Double = leggeXML(NE, "VERIFICARANGHI", "Accelerazione_non_compensata_ranghi", rango)
                    If acc_non_compensata <= acc_nc_max Then
                        writer.WriteLine("       > Accelerazione massima non compensata OK (minore di " & acc_nc_max & "m/s2)")
                        dati.verifiche.Add("Accelerazione massima non compensata", New List(Of String) From {"OK", acc_non_compensata & "m/s2", "", acc_nc_max & "m/s2"})
                    Else
                        writer.WriteLine("       > Accelerazione massima non compensata NON verificata (maggiore di " & acc_nc_max & "m/s2)")
                        dati.verifiche.Add("Accelerazione massima non compensata", New List(Of String) From {"KO", acc_non_compensata & "m/s2", "", acc_nc_max & "m/s2"})
                        IconaNodoErrore(tn, "STOP")
                    End If
                    '3.2.6 eccesso di sopraelevazione
                    Dim EsdX_teorica_max As Double = 110
                    If EsdX_teorica <= EsdX_teorica_max Then
                        writer.WriteLine("       > Eccesso sopraeleveazione massimo OK (minore di " & EsdX_teorica_max & "mm)")
                        dati.verifiche.Add("Eccesso sopraeleveazione massimo", New List(Of String) From {"OK", EsdX_teorica & "mm", "", EsdX_teorica_max & "mm"})
                    Else
                        writer.WriteLine("       > Eccesso sopraeleveazione massimo NON verificata (maggiore di " & EsdX_teorica_max & "mm)")
                        dati.verifiche.Add("Eccesso sopraeleveazione massimo", New List(Of String) From {"KO", EsdX_teorica & "mm", "", EsdX_teorica_max & "mm"})
                        IconaNodoErrore(tn, "STOP")
                    End If
                    ' verifica accelerazioni ipercompensate - 3.2.7 decreto 
                    Dim ac_ipercompensata_max As Double = 0.7194
                    If ac_ipercompensata <= ac_ipercompensata_max Then
                        writer.WriteLine("       > Accelerazione ipercompensata massima OK (minore di " & ac_ipercompensata_max & "m/s2)")
                        dati.verifiche.Add("Accelerazione ipercompensata massima", New List(Of String) From {"OK", ac_ipercompensata & "m/s2", "", ac_ipercompensata_max & "m/s2"})
                    Else
                        writer.WriteLine("       > Accelerazione ipercompensata massima NON verificata (maggiore di " & ac_ipercompensata_max & "m/s2)")
                        dati.verifiche.Add("Accelerazione ipercompensata massima", New List(Of String) From {"KO", ac_ipercompensata & "m/s2", "", ac_ipercompensata_max & "m/s2"})
                        IconaNodoErrore(tn, "STOP")
                    End If
                    ' Added only after every check has run. A failure inside the loop skips this
                    ' line.
                    m_listaDati.Add(dati)

                End If
                ' Incremented outside the If so the index stays aligned with nomiRanghi.
                j = j + 1
            Next
        Catch ex As System.Exception
            ' The error goes to the report under the arc's lines. If the failure came before the
            ' node was created, nothing shows in the tree.
            writer.WriteLine("       > Errore di sistema - " & ex.Message)
            If tn IsNot Nothing Then IconaNodoErrore(tn, "STOP")
        End Try

    End Sub
End Class
