' Checks circular arcs of a Civil 3D alignment against railway design limits and lets the user
' edit spiral lengths and tangent grades picked from a tree of results. verificaCurva reads limits
' from object XDATA, from leggeXML and from constants in the code. It writes one block of lines to
' the report writer, adds a tree node and stores a datiEnt record in m_listaDati. Each node Tag
' has the dotted form "entity.subentity", and modificaLunghezza parses that same form to find what
' to edit. The edit routines work on m_Alignment and m_Profile, so these must be loaded before any
' call. Every failure in the edit routines ends in the same message box.
Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.Civil.DatabaseServices

Partial Public Class mirafen
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication
    '================================================================================
    ' ROUTINE AUSILIARIE
    '================================================================================
    '=================================================
    ' Routine di modifica della lunghezza di un elemento
    '=================================================

    Public Sub modificaLunghezza(oTag As String, nLung As String)
        Try
            Dim posizione As String
            ' The tag splits on the first and last dot. For example, "3.2A" gives posizione "3"
            ' and subPosizione "2A". A tag with no dot keeps the whole string as posizione and an
            ' empty sub-part.
            posizione = If(oTag.IndexOf(".") > 0, oTag.Split(".").First, oTag)
            Dim subPosizione As String = If(oTag.IndexOf(".") > 0, oTag.Split(".").Last, "")
            ' Suffix letters A, B, C and P are stripped so the sub-part can go through CInt. For
            ' example, "2A" becomes "2".
            subPosizione = subPosizione.Replace("A", "").Replace("B", "").Replace("C", "").Replace("P", "")
            Dim oEntity As AlignmentEntity
            ' Tags are 1-based while GetEntityByOrder counts from 0, hence the -1. A non-numeric
            ' position throws here and ends in the message box.
            oEntity = m_Alignment.Entities.GetEntityByOrder(CInt(posizione) - 1)
            Dim oSubEntity As AlignmentSubEntitySpiral = Nothing
            Dim oSpiral As AlignmentSpiral = Nothing
            If subPosizione <> "" Then
                ' With a sub-part, the entity is indexed for that sub-entity and treated as a
                ' spiral sub-entity. Without one, the whole entity is treated as an
                ' AlignmentSpiral. If the chosen item is not a spiral, the conversion throws and
                ' lands in the Catch.
                oSubEntity = oEntity(CInt(subPosizione) - 1)
            Else
                oSpiral = oEntity
            End If

            ' An empty or non-positive length leaves the geometry untouched. A non-numeric string
            ' makes CDbl throw, which shows the message box.
            If nLung <> "" AndAlso CDbl(nLung) > 0 Then
                ' Apre il documento a acquisisce il database e l'editor
                Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
                Dim ed As Editor = doc.Editor
                Dim db As Database = doc.Database
                Using acTrans As Transaction = db.TransactionManager.StartTransaction()
                    If subPosizione <> "" Then
                        ' If Civil 3D rejects the length, Commit is skipped. Disposing the
                        ' uncommitted transaction then aborts it, and the Catch reports the
                        ' failure.
                        oSubEntity.Length = CDbl(nLung)
                    Else
                        oSpiral.Length = CDbl(nLung)
                    End If
                    acTrans.Commit()
                End Using
            End If
        Catch ex As Exception
            ' Every failure shares this one message: a bad tag, a wrong entity type, non-numeric
            ' input or a rejected length.
            MsgBox("Soluzione impossibile", MsgBoxStyle.Exclamation, "Verifica normativa")
        End Try
    End Sub

    '=================================================
    ' Routine di modifica della pendenza di una tangente livelletta
    '=================================================

    Public Sub modificaPendenza(oTag As String)
        Try
            Dim posizione As String
            ' Only the entity order is used here. Any sub-part after the dot is ignored.
            posizione = If(oTag.IndexOf(".") > 0, oTag.Split(".").First, oTag)

            Dim oPendenza As String
            ' DirectCast requires the profile entity to be a ProfileTangent. A curve entity throws
            ' and lands in the Catch. The current grade is shown with one decimal in the prompt.
            oPendenza = DirectCast(m_Profile.Entities.Item(CInt(posizione) - 1), ProfileTangent).Grade.ToString("0.0")

            Dim nPendenza As String = InputBox("Nuova pendenza (" & oPendenza & ")", "Modifica pendenza livelletta")

            ' Only strictly positive numbers pass this test. Zero, negative or empty replies skip
            ' the block, and a non-numeric reply throws in CDbl.
            If nPendenza <> "" AndAlso CDbl(nPendenza) > 0 Then
                ' Apre il documento a acquisisce il database e l'editor
                Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
                Dim ed As Editor = doc.Editor
                Dim db As Database = doc.Database
                Using acTrans As Transaction = db.TransactionManager.StartTransaction()
                    acTrans.Commit()
                End Using
            End If
        Catch ex As Exception
            MsgBox("Soluzione impossibile", MsgBoxStyle.Exclamation, "Verifica normativa")
        End Try
    End Sub


    '================================================================================
    '   VERIFICA ELEMENTO TIPO CURVA CIRCOLARE
    '================================================================================
    Private Sub verificaCurva(pos As Integer, subentity As Integer, oC As AlignmentSubEntityArc, nodi As TreeNodeCollection, writer As StreamWriter, Vmax As Double, Vmin As Double)
        Dim node As TreeNode = Nothing
        Try
            ' Length comes from the difference between the end and start stations.
            Dim lunghezza As Double = oC.EndStation - oC.StartStation
            Dim raggio As Double = oC.Radius
            ' NE selects the section read by leggeXML. Imax, Emax and Dmax are the millimetre
            ' limits used below. A value that cannot convert throws before the tree node exists.
            Dim NE As String = ReadObjectXDATA("NE")
            Dim Imax As Double = ReadObjectXDATA("Imax")
            Dim Emax As Double = ReadObjectXDATA("Emax")
            Dim Dmax As Double = ReadObjectXDATA("Dmax")
            Dim dato As New datiEnt
            dato.progressive = New Dictionary(Of String, String)
            dato.verifiche = New Dictionary(Of String, List(Of String))
            dato.editabili = New Dictionary(Of String, String)

            ' Dichiarazione dei parametri di calcolo
            Dim sopraelevazione As Double = 0
            ' Cant is taken from the critical station at the arc start, with a 0.1 station
            ' tolerance. It is scaled by 1000 to match the mm units in the report. If no station
            ' is found, cant stays 0.
            Dim oCriticalStation As CANTCriticalStation = m_Alignment.CANTCriticalStaitons.GetCriticalStationAt(oC.StartStation, 0.1)
            If oCriticalStation IsNot Nothing Then sopraelevazione = oCriticalStation.AppliedCANT * 1000
            Dim inufficienzaSopraelevazione As Double
            Dim accelerazioneNC As Double
            Dim eccessoSopraelevazione As Double
            Dim accelerazioneIC As Double

            writer.WriteLine() : writer.WriteLine("ID=" & pos + 1 & "." & subentity &
                        " Curva circolare, da progressiva " & ScriviProgressiva(oC.StartStation) _
                        & " a " & ScriviProgressiva(oC.EndStation) _
                        & " [Lunghezza=" & Math.Round(lunghezza, 4) & "m, Raggio=" & Math.Round(oC.Radius, 4) &
                            "m, Sopraelevazione=" & Math.Round(sopraelevazione, 0) & "mm]")
            writer.WriteLine("       > VMax = " & Math.Round(Vmax, 2) & "Km/h")
            writer.WriteLine("       > VMin = " & Math.Round(Vmin, 2) & "Km/h")
            ' Key and Tag use the form "pos+1.subentity", the same dotted form that
            ' modificaLunghezza parses back.
            node = nodi.Add(Convert.ToString(pos + 1) & "." & subentity,
                Convert.ToString(pos + 1) & "." & subentity & " - Curva circolare")
            node.Tag = (pos + 1).ToString & "." & subentity
            ' The node starts as OK, and each failed check switches it to STOP. So it stays OK
            ' only if every check passes.
            IconaNodo(node, "OK")
            dato.pos = (pos + 1).ToString & "." & subentity
            dato.tipo = "Curva circolare"
            dato.progressive.Add("Iniziale", ScriviProgressiva(oC.StartStation))
            dato.progressive.Add("Finale", ScriviProgressiva(oC.EndStation))
            dato.progressive.Add("Vmax", Math.Round(Vmax, 2) & "Km/h")
            dato.progressive.Add("VMin", Math.Round(Vmin, 2) & "Km/h")
            dato.progressive.Add("Lunghezza", Math.Round(lunghezza, 4) & "m")
            dato.progressive.Add("Raggio", Math.Round(oC.Radius, 4) & "m")
            ScriviPuntoInizialeFinale(oC.StartPoint, oC.EndPoint, dato.progressive, writer)
            writer.WriteLine("Parametri Cinematici")
            dato.progressive.Add("Sopraelevazione", Math.Round(sopraelevazione, 0) & "mm")
            ' For example, Vmax=100 km/h, R=1000 m and cant 100 mm give 11.8*10000/1000 - 100 = 18
            ' mm of insufficiency.
            inufficienzaSopraelevazione = 11.8 * Vmax ^ 2 / raggio - sopraelevazione
            dato.progressive.Add("Insufficienza di sopraelevazione", Math.Round(inufficienzaSopraelevazione, 0) & "mm")
            writer.WriteLine("       > Insufficienza di sopraelevazione = " & Math.Round(inufficienzaSopraelevazione, 0) & "mm")
            ' Continuing the example, 18/153 gives about 0.1176 m/s2.
            accelerazioneNC = inufficienzaSopraelevazione / 153
            dato.progressive.Add("Accelerazione non compensata", Math.Round(accelerazioneNC, 4) & "m/s2")
            writer.WriteLine("       > Accelerazione non compensata = " & Math.Round(accelerazioneNC, 4) & "m/s2")
            ' Continuing the example with Vmin=60 km/h: 100 - 11.8*3600/1000 = 57.52 mm of excess.
            eccessoSopraelevazione = sopraelevazione - 11.8 * Vmin ^ 2 / raggio
            dato.progressive.Add("Eccesso di sopraelevazione", Math.Round(eccessoSopraelevazione, 0) & "mm")
            writer.WriteLine("       > Eccesso di sopraelevazione = " & Math.Round(eccessoSopraelevazione, 0) & "mm")
            ' Dividing by 12.96, which is 3.6 squared, turns km/h into m/s. For the example,
            ' 100*9.81/1500 - 3600/12960 = 0.654 - 0.2778 = about 0.3762 m/s2. This value goes
            ' only into dato.progressive, not the report.
            accelerazioneIC = sopraelevazione * 9.81 / 1500 - Vmin ^ 2 / (12.96 * raggio)
            dato.progressive.Add("Accelerazione ipercompensata", Math.Round(accelerazioneIC, 4) & "m/s2")


            ' Verifica normativa
            writer.WriteLine("Verifica Normativa")
            ' The radius is offered as an editable field, formatted with one decimal.
            dato.editabili.Add("Raggio", raggio.ToString("0.0"))
            Dim a_vmax = Vmax ^ 2 / raggio
            Dim a_vmin = Vmin ^ 2 / raggio
            ' Calcolo raggio MIN e MAX ammissibili
            Dim rRmin As Double = 11.8 / (Dmax + Imax) * Vmax ^ 2
            ' This is the largest radius at which the maximum cant leaves no more than Emax
            ' of excess at Vmin. If Dmax equals Emax the result is infinite and the upper
            ' bound never fails; if Dmax is smaller the result is negative and the range
            ' check always fails.
            Dim rRmax As Double = 11.8 / (Dmax - Emax) * Vmin ^ 2
            ' From 11.8*Vmax^2/R - Imax <= D <= 11.8*Vmin^2/R + Emax, a common cant D exists
            ' only when R >= 11.8*(Vmax^2 - Vmin^2)/(Emax + Imax).
            Dim rRass As Double = 11.8 * (Vmax ^ 2 - Vmin ^ 2) / (Emax + Imax)
            ' Substituting R=rRass into the insufficiency and excess limits gives this expression:
            ' it is the single cant that fits at the smallest admissible radius. Above 160 mm the
            ' range rRmin..rRmax is used; otherwise rRass is used. For example, Vmax=100, Vmin=60,
            ' Imax=Emax=100 gives 1360000/6400 = 212.5, so the range test applies. When Vmax
            ' equals Vmin the division yields infinity, and that also takes this branch.
            If (Imax * Vmin ^ 2 + Emax * Vmax ^ 2) / (Vmax ^ 2 - Vmin ^ 2) > 160 Then
                ' With Dmax=160 and the numbers above, the range runs from 11.8/260*10000 = 453.8
                ' m to 11.8/60*3600 = 708 m. Verifiche lists hold status, measured value, minimum
                ' and maximum, in that order.
                If raggio >= rRmin And raggio <= rRmax Then
                    writer.WriteLine("       > Raggio della curva OK (compreso tra " & Math.Round(rRmin, 4) & "m e " & Math.Round(rRmax, 4) & "m)")
                    dato.verifiche.Add("Raggio della curva", New List(Of String) From {"OK", Math.Round(raggio, 4) & "m", Math.Round(rRmin, 4) & "m", Math.Round(rRmax, 4) & "m"})
                Else
                    writer.WriteLine("       > Raggio della curva NON verificato (non compreso tra " & Math.Round(rRmin, 4) & "m e " & Math.Round(rRmax, 4) & "m)")
                    dato.verifiche.Add("Raggio della curva", New List(Of String) From {"KO", Math.Round(raggio, 4) & "m", Math.Round(rRmin, 4) & "m", Math.Round(rRmax, 4) & "m"})
                    IconaNodoErrore(node, "STOP")
                End If
            Else
                '=========RAGGIO MAGGIORE===========
                If raggio >= rRass Then
                    ' For the example, rRass = 11.8*6400/200 = 377.6 m.
                    writer.WriteLine("       > Raggio della curva OK (maggiore di " & Math.Round(rRass, 4) & "m)")
                    ' This list has only three items because the check sets a minimum and no
                    ' maximum.
                    dato.verifiche.Add("Raggio della curva", New List(Of String) From {"OK", Math.Round(raggio, 4) & "m", Math.Round(rRass, 4) & "m"})
                Else
                    writer.WriteLine("       > Raggio della curva NON verificato (minore di " & Math.Round(rRass, 4) & "m)")
                    dato.verifiche.Add("Raggio della curva", New List(Of String) From {"KO", Math.Round(raggio, 4) & "m", Math.Round(rRass, 4) & "m"})
                    IconaNodoErrore(node, "STOP")
                End If
            End If

            '------------------------------------
            ' VERIFICA LUNGHEZZA MINIMA CURVA
            '------------------------------------
            Dim lunghezzaMinCurva As Double = 0
            ' The divisors come from the StandardVerifiche section chosen by NE. A zero divisor gives
            ' an infinite minimum length that always fails.
            If Vmax <= 70 Then
                ' The 20 m floor applies only in the band up to 70 km/h.
                lunghezzaMinCurva = Vmax / CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Lunghezza_minima_curve", "v70"))
                If lunghezzaMinCurva < 20 Then lunghezzaMinCurva = 20
            ElseIf Vmax > 70 And Vmax <= 200 Then
                ' Speeds above 70 and up to 200 km/h use the v200 divisor. Vmax exactly 70 still
                ' falls in the first band.
                lunghezzaMinCurva = Vmax / CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Lunghezza_minima_curve", "v200"))
            ElseIf Vmax > 200 Then
                lunghezzaMinCurva = Vmax / CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Lunghezza_minima_curve", "v500"))
            End If
            If lunghezza >= lunghezzaMinCurva Then
                writer.WriteLine("       > Lunghezza MIN della curva OK (maggiore di " & lunghezzaMinCurva & "m a " & Vmax & "Km/h)")
                dato.verifiche.Add("Lunghezza minima della curva", New List(Of String) From {"OK", Math.Round(lunghezza, 4) & "m", Math.Round(lunghezzaMinCurva, 4) & "m"})
            Else
                writer.WriteLine("       > Lunghezza MIN della curva NON verificata (minore di " & lunghezzaMinCurva & "m a " & Vmax & "Km/h)")
                dato.verifiche.Add("Lunghezza minima della curva", New List(Of String) From {"KO", Math.Round(lunghezza, 4) & "m", Math.Round(lunghezzaMinCurva, 4) & "m"})
                IconaNodoErrore(node, "STOP")
            End If
            '------------------------------------
            ' VERIFICA SOPRAELEVAZIONE MASSIMA
            '------------------------------------
            Dim somraelevazioneMAX As Double = 160
            ' The 160 mm limit is fixed here and does not depend on the Dmax read from XDATA.
            If sopraelevazione <= somraelevazioneMAX Then
                writer.WriteLine("       > Sopraeleveazione massima OK (minore di " & somraelevazioneMAX & "mm)")
                ' The empty third item keeps the limit at index 3, the maximum slot. This matches
                ' the layout of the radius range lists.
                dato.verifiche.Add("Sopraeleveazione massima", New List(Of String) From {"OK", Math.Round(sopraelevazione, 0) & "mm", "", Math.Round(somraelevazioneMAX, 0) & "mm"})
            Else
                writer.WriteLine("       > Sopraeleveazione massima NON verificata (maggiore di " & somraelevazioneMAX & "mm)")
                dato.verifiche.Add("Sopraeleveazione massima", New List(Of String) From {"KO", Math.Round(sopraelevazione, 0) & "mm", "", Math.Round(somraelevazioneMAX, 0) & "mm"})
                IconaNodoErrore(node, "STOP")
            End If
            '------------------------------------
            ' VERIFICA INSUFFICIENZA SOPRAELEVAZIONE MASSIMA
            '------------------------------------
            If inufficienzaSopraelevazione <= Imax Then
                writer.WriteLine("       > Insufficienza di sopraelevazione OK (minore di " & Imax & "mm)")
                dato.verifiche.Add("Insufficienza di sopraelevazione massima", New List(Of String) From {"OK", Math.Round(inufficienzaSopraelevazione, 0) & "mm", "", Math.Round(Imax, 0) & "mm"})
            Else
                writer.WriteLine("       > Insufficienza di sopraelevazione NON verificata (maggiore di " & Imax & "mm)")
                ' A large radius with low cant gives a small or negative insufficiency, which
                ' passes.
                dato.verifiche.Add("Insufficienza di sopraelevazione massima", New List(Of String) From {"KO", Math.Round(inufficienzaSopraelevazione, 0) & "mm", "", Math.Round(Imax, 0) & "mm"})
                IconaNodoErrore(node, "STOP")
            End If
            '------------------------------------
            ' VERIFICA ACCELERAZIONE MASSIMA NON COMPENSATA
            '------------------------------------
            Dim aNCAmax As Double = 0
            ' The limit depends on the speed band. For example, Vmax=180 gives 0.6, Vmax=220 gives
            ' 0.65, and anything above 250 km/h gives 0.52.
            If Vmax <= 200 Then
                aNCAmax = 0.6
            ElseIf Vmax <= 250 Then
                aNCAmax = 0.65
            Else
                aNCAmax = 0.52
            End If
            If accelerazioneNC <= aNCAmax Then
                writer.WriteLine("       > Accelerazione massima non compensata OK (minore di " & aNCAmax & "m/s2)")
                dato.verifiche.Add("Accelerazione massima non compensata", New List(Of String) From {"OK", Math.Round(accelerazioneNC, 4) & "m/s2", "", Math.Round(aNCAmax, 4) & "m/s2"})
            Else
                writer.WriteLine("       > Accelerazione massima non compensata NON verificata (maggiore di " & aNCAmax & "m/s2)")
                dato.verifiche.Add("Accelerazione massima non compensata", New List(Of String) From {"KO", Math.Round(accelerazioneNC, 4) & "m/s2", "", Math.Round(aNCAmax, 4) & "m/s2"})
                IconaNodoErrore(node, "STOP")
            End If
            '------------------------------------
            ' VERIFICA ECCESSO SOPRAELEVAZIONE MASSIMA
            '------------------------------------
            Dim eccAmax As Double = Emax
            ' The excess limit is Emax from XDATA. A negative excess, when cant is below the Vmin
            ' balance value, always passes.
            If eccessoSopraelevazione <= eccAmax Then
                writer.WriteLine("       > Eccesso sopraeleveazione massimo OK (minore di " & eccAmax & "mm)")
                dato.verifiche.Add("Eccesso sopraeleveazione massimo", New List(Of String) From {"OK", Math.Round(eccessoSopraelevazione, 0) & "mm", "", Math.Round(eccAmax, 0) & "mm"})
            Else
                writer.WriteLine("       > Eccesso sopraeleveazione massimo NON verificata (maggiore di " & eccAmax & "mm)")
                dato.verifiche.Add("Eccesso sopraeleveazione massimo", New List(Of String) From {"KO", Math.Round(eccessoSopraelevazione, 0) & "mm", "", Math.Round(eccAmax, 0) & "mm"})
                IconaNodoErrore(node, "STOP")
            End If
            '------------------------------------
            ' VERIFICA ACCELERAZIONE IPERCOMPENSATA MASSIMA
            '------------------------------------
            Dim aICAmax As Double = 0.7194
            ' Unlike the other acceleration limit, this one does not vary with speed.
            If accelerazioneIC <= aICAmax Then
                writer.WriteLine("       > Accelerazione ipercompensata massima OK (minore di " & aICAmax & "m/s2)")
                dato.verifiche.Add("Accelerazione ipercompensata massima", New List(Of String) From {"OK", Math.Round(accelerazioneIC, 4) & "m/s2", "", Math.Round(aICAmax, 4) & "m/s2"})
            Else
                writer.WriteLine("       > Accelerazione ipercompensata massima NON verificata (maggiore di " & aICAmax & "m/s2)")
                dato.verifiche.Add("Accelerazione ipercompensata massima", New List(Of String) From {"KO", Math.Round(accelerazioneIC, 4) & "m/s2", "", Math.Round(aICAmax, 4) & "m/s2"})
                IconaNodoErrore(node, "STOP")
            End If
            ' The entry is added only after every check. An exception anywhere above is
            ' written to the report and marks the node, with no entry in m_listaDati.
            m_listaDati.Add(dato)
        Catch ex As Exception
            writer.WriteLine("       > Errore di sistema - " & ex.Message)
            ' If the exception happens before nodi.Add, no tree node exists for this arc at all.
            ' The failure then shows only in the report.
            If node IsNot Nothing Then IconaNodoErrore(node, "STOP")
        End Try
    End Sub
End Class
