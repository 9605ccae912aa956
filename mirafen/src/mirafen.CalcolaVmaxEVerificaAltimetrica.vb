' Computes maximum speeds for a railway alignment's transition spirals from the cant at the ends
' of adjacent CANT curves. It also runs an interactive vertical-profile check that writes a text
' report and fills a results palette. calcolaVmax handles a spiral entering or leaving a single
' CANT curve, and calcolaVmaxM handles a spiral lying between two CANT curves; both read the
' shared m_Alignment, which must already hold an alignment. The command datiAltimetrici picks that
' alignment, shows and stores its extended data through a form, and then calls
' verificaAltimetrica. That routine also needs m_Profile set; it walks the profile entities in
' order and hands each to a check chosen by its type, all writing to one report file.
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices
Imports C = Autodesk.Civil
Imports C3DApp = Autodesk.Civil.ApplicationServices
Imports DS = Autodesk.Civil.DatabaseServices

Partial Public Class mirafen

    Implements IExtensionApplication

    ''' <summary>
    ''' Returns a maximum speed for spiral oC from the cant of the CANT curve it enters (posIF "i")
    ''' or leaves (any other posIF). dati must hold at least four comma-separated numbers, the third
    ''' being the permitted cant deficiency coefCant. DI "I" bases the result on the change of cant
    ''' deficiency Delta_i; any other DI bases it on the cant change Di1. If no CANT curve touches
    ''' the spiral, both stay 0, and the result is infinite for a positive coef and length.
    ''' </summary>
    Function calcolaVmax(ByVal oC As DS.AlignmentSubEntitySpiral, ByVal speedFiancata As Double, ByVal coef As Double, ByVal DI As String, ByVal posIF As String, ByVal dati As String) As Double
        Dim lC As Double = oC.Length
        Dim Di1 As Double = 0.0
        Dim Delta_i As Double = 0.0
        Dim p() As String
        ' Fewer than four fields raise an IndexOutOfRangeException on the reads below. A field
        ' that can't convert to Double raises an InvalidCastException, and conversion follows the
        ' current culture.
        p = dati.Split(",")
        Dim Ve As Double = p(0)
        Dim Vt As Double = p(1)
        Dim coefCant As Double = p(2)
        Dim Lcoll As Double = p(3)
        ' Curves are matched to the spiral by station, not by identity, so only the 0.1 tolerance
        ' decides which curve is used.
        For Each oc1 As DS.CANTCurve In m_Alignment.CANTCurves
            If posIF = "i" Then
                ' Entry spiral: the CANT curve must start within 0.1 of the spiral's end. The loop
                ' stops at the first match even if its critical stations are missing, leaving
                ' Di1 and Delta_i at 0.
                If Math.Abs(oc1.StartStation - oC.EndStation) < 0.1 Then
                    Dim CSI As CANTCriticalStation = (From x As CANTCriticalStation In oc1.CANTCriticalStations Where x.StationType = SuperelevationCriticalStationType.BeginFullCant).FirstOrDefault()
                    Dim CSF As CANTCriticalStation = (From x As CANTCriticalStation In oc1.CANTCriticalStations Where x.StationType = SuperelevationCriticalStationType.EndLevelRail).FirstOrDefault()
                    If CSI IsNot Nothing And CSF IsNot Nothing Then
                        ' Cant change across the spiral, scaled by 1000; e.g. full cant 0.1 and
                        ' start cant 0 give 100. It is positive when cant rises towards the
                        ' full-cant end.
                        Di1 = (CSI.AppliedCANT - CSF.AppliedCANT) * 1000
                        ' One speed for both ends: the highest that keeps the cant deficiency
                        ' within coefCant on each finite radius (CSF lies at the spiral's start,
                        ' CSI at its end); e.g. s=100, coefCant=92, R=1000 gives ≈127.56.
                        Dim Vk As Double = Math.Min(Math.Sqrt((CSF.AppliedCANT * 1000 + coefCant) * (oC.RadiusIn / 11.8)), Math.Sqrt((CSI.AppliedCANT * 1000 + coefCant) * (oC.RadiusOut / 11.8)))
                        Dim R1 As Double = oC.RadiusIn
                        Dim sfI As Double = 0.0
                        If Not Double.IsInfinity(R1) Then
                            Dim s As Double = CSF.AppliedCANT * 1000
                            ' The cant deficiency at that speed. An infinite radius leaves sfI at 0.
                            sfI = (11.8 * (Math.Pow(Vk, 2) / R1)) - s
                        End If
                        Dim R2 As Double = oC.RadiusOut
                        Dim sfF As Double = 0.0
                        If Not Double.IsInfinity(R2) Then
                            Dim s As Double = CSI.AppliedCANT * 1000
                            sfF = (11.8 * (Math.Pow(Vk, 2) / R2)) - s
                        End If

                        ' Delta_i is coefCant when one radius is infinite, and the change of
                        ' deficiency between the two arcs when both are finite.
                        Delta_i = Math.Abs(sfI - sfF)

                    End If
                    Exit For
                End If
            Else
                ' Exit spiral: the CANT curve must end within 0.1 of the spiral's start, and its
                ' EndFullCant and BeginLevelRail stations are read.
                If Math.Abs(oc1.EndStation - oC.StartStation) < 0.1 Then
                    ' For an exit spiral, EndFullCant lies at the spiral's start and
                    ' BeginLevelRail at its end. So CSI and CSF swap roles relative to the entry
                    ' branch: below, CSI pairs with RadiusIn and CSF with RadiusOut.
                    Dim CSI As CANTCriticalStation = (From x As CANTCriticalStation In oc1.CANTCriticalStations Where x.StationType = SuperelevationCriticalStationType.EndFullCant).FirstOrDefault()
                    Dim CSF As CANTCriticalStation = (From x As CANTCriticalStation In oc1.CANTCriticalStations Where x.StationType = SuperelevationCriticalStationType.BeginLevelRail).FirstOrDefault()
                    If CSI IsNot Nothing And CSF IsNot Nothing Then
                        ' e.g. full cant 0.12 and level-rail cant 0 give 120, positive when the
                        ' full cant is the higher one.
                        Di1 = (CSI.AppliedCANT - CSF.AppliedCANT) * 1000
                        ' Same speed rule as the entry branch, with each station tied to the
                        ' radius at its own end of the spiral.
                        Dim Vk As Double = Math.Min(Math.Sqrt((CSI.AppliedCANT * 1000 + coefCant) * (oC.RadiusIn / 11.8)), Math.Sqrt((CSF.AppliedCANT * 1000 + coefCant) * (oC.RadiusOut / 11.8)))
                        Dim R1 As Double = oC.RadiusIn
                        Dim sfI As Double = 0.0
                        If Not Double.IsInfinity(R1) Then
                            Dim s As Double = CSI.AppliedCANT * 1000
                            sfI = (11.8 * (Math.Pow(Vk, 2) / R1)) - s
                        End If
                        Dim R2 As Double = oC.RadiusOut
                        Dim sfF As Double = 0.0
                        If Not Double.IsInfinity(R2) Then
                            Dim s As Double = CSF.AppliedCANT * 1000
                            sfF = (11.8 * (Math.Pow(Vk, 2) / R2)) - s
                        End If

                        ' As for the entry spiral: coefCant when one radius is infinite, otherwise
                        ' the deficiency change between the two arcs.
                        Delta_i = Math.Abs(sfI - sfF)

                    End If
                    Exit For
                End If
            End If
        Next

        Dim Vx As Double = 0
        If DI = "I" Then
            ' 3.6 turns m/s into km/h; e.g. coef=55, length 100, Delta_i 92 gives
            ' 55*3.6*100/92≈215.2. A Delta_i of 0 gives infinity rather than an exception, since
            ' these are Doubles.
            Vx = coef * 3.6 * lC * (1 / Delta_i)
        Else
            ' Same as coef*length/Di1; e.g. coef=200, length 120, Di1 80 gives 300. A
            ' negative Di1 gives a negative speed.
            Vx = coef / (Di1 / lC)
        End If
        Return Vx

    End Function

    ''' <summary>
    ''' Variant for a spiral joining two CANT curves. The full cant where the earlier curve ends
    ''' (CSI, at the spiral's start) and where the next begins (CSF, at its end) take the place of
    ''' the level-rail station. dati and DI are read as in calcolaVmax.
    ''' </summary>
    Function calcolaVmaxM(ByVal oC As DS.AlignmentSubEntitySpiral, ByVal speedFiancata As Double, ByVal coef As Double, ByVal DI As String, ByVal dati As String) As Double

        Dim lC As Double = oC.Length
        Dim Di1 As Double = 0.0
        Dim Delta_i As Double = 0.0
        Dim p() As String
        p = dati.Split(",")
        Dim Ve As Double = p(0)
        Dim Vt As Double = p(1)
        Dim coefCant As Double = p(2)
        Dim Lcoll As Double = p(3)
        Dim CSI As CANTCriticalStation = Nothing
        Dim CSF As CANTCriticalStation = Nothing


        ' The loop stops at the first curve starting at the spiral's end. A curve ending at the
        ' spiral's start is picked up only if it comes earlier in the collection, and a later such
        ' match overwrites CSI.
        For Each oc1 As DS.CANTCurve In m_Alignment.CANTCurves
            If Math.Abs(oc1.StartStation - oC.EndStation) < 0.1 Then
                CSF = (From x As CANTCriticalStation In oc1.CANTCriticalStations Where x.StationType = SuperelevationCriticalStationType.BeginFullCant).FirstOrDefault()
                Exit For
            ElseIf Math.Abs(oc1.EndStation - oC.StartStation) < 0.1 Then
                CSI = (From x As CANTCriticalStation In oc1.CANTCriticalStations Where x.StationType = SuperelevationCriticalStationType.EndFullCant).FirstOrDefault()
            End If
        Next

        ' Both stations are needed; otherwise Di1 and Delta_i stay 0 and the divisions
        ' below get a zero divisor.
        If CSI IsNot Nothing And CSF IsNot Nothing Then
            ' e.g. full cants 0.12 then 0.08 give 40. The value is negative when the next curve
            ' has more cant, which then makes the non-"I" result negative.
            Di1 = (CSI.AppliedCANT - CSF.AppliedCANT) * 1000
            ' One speed for both arcs, the lower of their two maximum speeds.
            Dim Vk As Double = Math.Min(Math.Sqrt((CSI.AppliedCANT * 1000 + coefCant) * (oC.RadiusIn / 11.8)), Math.Sqrt((CSF.AppliedCANT * 1000 + coefCant) * (oC.RadiusOut / 11.8)))
            Dim R1 As Double = oC.RadiusIn
            Dim sfI As Double = 0.0
            If Not Double.IsInfinity(R1) Then
                Dim s As Double = CSI.AppliedCANT * 1000
                sfI = (11.8 * (Math.Pow(Vk, 2) / R1)) - s
            End If

            Dim R2 As Double = oC.RadiusOut
            Dim sfF As Double = 0.0
            If Not Double.IsInfinity(R2) Then
                Dim s As Double = CSF.AppliedCANT * 1000
                sfF = (11.8 * (Math.Pow(Vk, 2) / R2)) - s
            End If

            Delta_i = Math.Abs(sfI - sfF)
        End If


        Dim Vx As Double = 0
        ' As in calcolaVmax; e.g. coef 55, length 80 and Delta_i 40 give 55*3.6*80/40 = 396.
        If DI = "I" Then
            Vx = coef * 3.6 * lC * (1 / Delta_i)
        Else
            Vx = coef / (Di1 / lC)
        End If
        Return Vx
    End Function

    ''' <summary>
    ''' Command entry: chooses the alignment to check, lets the user confirm its traffic and NE
    ''' settings, stores them as extended data and starts verificaAltimetrica. An exception inside
    ''' the outer Try ends in a message box rather than propagating.
    ''' </summary>
    <CommandMethod("VerificaAltimetricaFerr")>
    Public Sub datiAltimetrici()
        m_LargCorsia = 0
        Dim d As Date = Date.Today
        Dim d1 As Date = New Date(2014, 3, 1)
        ' GetCivilObject runs before m_Database and m_doc are used below.
        GetCivilObject()
        ' Cleared so that an alignment from an earlier run isn't reused.
        m_Alignment = Nothing
        Try
            Using tr As Transaction = m_Database.TransactionManager.StartTransaction
                Dim elencoTracciati As ObjectIdCollection = m_doc.GetAlignmentIds
                ' Exit Sub inside the Using block still disposes the transaction.
                If elencoTracciati.Count = 0 Then
                    MsgBox("Non è presente nessun tracciato da analizzare!", MsgBoxStyle.Exclamation, "SELEZIONE TRACCIATO")
                    Exit Sub
                ElseIf elencoTracciati.Count > 1 Then
                    Dim frm As New FormSelezioneTracciato
                    ' Every alignment is opened to fill the combo, so m_Alignment ends up holding
                    ' the last one until the choice below replaces it.
                    For Each oid As Object In elencoTracciati
                        m_Alignment = tr.GetObject(oid, OpenMode.ForRead)
                        frm.FormPopulateCombo(m_Alignment)
                    Next
                    frm.ComboTracciato.SelectedIndex = 0
                    frm.tema = m_tema
                    Try
                        Application.ShowModalDialog(frm)
                        If frm.DialogResult <> Windows.Forms.DialogResult.OK Then
                            MsgBox("Selezione del tracciato annullata", MsgBoxStyle.Exclamation, "SELEZIONE TRACCIATO")
                            Exit Sub
                        End If
                    Catch ex As System.Exception
                        MsgBox("Selezione tracciato - " & ex.Message, MsgBoxStyle.Critical, "ERRORE")
                        Exit Sub
                    End Try
                    ' The chosen alignment is found by name. With duplicate names the first in the
                    ' collection wins, and if none matches, m_Alignment keeps the last one opened.
                    For Each oid As Object In elencoTracciati
                        m_Alignment = tr.GetObject(oid, OpenMode.ForRead)
                        If m_Alignment.Name = frm.ComboTracciato.Text Then
                            Exit For
                        End If
                    Next
                Else
                    m_Alignment = tr.GetObject(elencoTracciati(0), OpenMode.ForRead)
                End If
                ' Only reads took place, so the transaction is aborted rather than committed.
                tr.Abort()
            End Using

            If m_Alignment <> Nothing Then
                ' An empty "T" value means the alignment's type is not configured, and the check
                ' is refused with an error message.
                Dim tipologia As String = ReadObjectXDATA("T")
                Dim tipoNE As String = ReadObjectXDATA("NE")
                Dim frmT As New FormAltimetria
                If tipologia <> "" Then
                    frmT.tema = m_tema
                    Dim Traffico As String = ReadObjectXDATA("Traffico")
                    ' Stored values, when present, preselect the combos; an empty value leaves the
                    ' form's default.
                    If Traffico <> "" Then
                        frmT.cmbTraffico.SelectedItem = Traffico
                    End If
                    frmT.txtTipo.Text = tipologia
                    If tipoNE <> "" Then
                        frmT.cmbNE.SelectedItem = tipoNE
                    End If
                    ' The alignment is read again in a transaction of its own, since the one of the
                    ' choice has ended.
                    Using tr As Transaction = m_Database.TransactionManager.StartTransaction
                        m_Alignment = tr.GetObject(m_Alignment.ObjectId, OpenMode.ForRead)
                        frmT.txtNomeTracciato.Text = m_Alignment.Name
                        frmT.txtPrgStart.Text = Math.Round(m_Alignment.StartingStation, 2).ToString
                        frmT.txtPrgEnd.Text = Math.Round(m_Alignment.EndingStation, 2).ToString
                    End Using
                    If frmT.ShowDialog = DialogResult.OK Then
                        ' NE is written and the check run only when writing Traffico returns True.
                        If WriteObjectXDATA("Traffico", frmT.cmbTraffico.SelectedItem) Then
                            WriteObjectXDATA("NE", frmT.cmbNE.SelectedItem)
                            ' Report type "A" and the hidden section and rank selectors prepare
                            ' the palette for this check before it is filled.
                            myPalette.tipoReport = "A"
                            myPalette.lblTratte.Visible = False
                            myPalette.ComboTratte.Visible = False
                            myPalette.lblRanghi.Visible = False
                            myPalette.ComboRanghi.Visible = False
                            verificaAltimetrica()
                        End If
                    End If
                Else
                    MsgBox("ERRORE: tipologia tracciato e\o tratte non configurate", MsgBoxStyle.Critical, "Verifica Altimetrica")
                End If
            End If

        Catch ex As System.Exception
            MsgBox("ERRORE nella procedura di verifica - " & ex.Message, MsgBoxStyle.Critical, "Verifica Altimetrica")
        End Try
    End Sub

    Sub verificaAltimetrica()

        ' Both m_Alignment and m_Profile are needed; otherwise only an error message is shown.
        If m_Alignment <> Nothing And m_Profile <> Nothing Then
            GetCivilObject()
            Using tr As Transaction = m_Database.TransactionManager.StartTransaction
                m_Alignment = tr.GetObject(m_Alignment.ObjectId, OpenMode.ForRead)
                ' The name is fixed in the temp folder, so each run overwrites the previous
                ' report.
                m_ReportFileName = Path.GetTempPath & "Verifica_Altimetrica.txt"
                Dim f As StreamWriter
                Try
                    f = New StreamWriter(m_ReportFileName)
                Catch ex As System.Exception
                    MsgBox("ERRORE: non riesco a creare il file di output '" & m_ReportFileName & "'", MsgBoxStyle.Critical, "ERRORE")
                    Exit Sub
                End Try

                ' Prepares the results display before any entries or tree nodes are added.
                FormRisultatiAnalisi_Prepara()
                ' NSegment holds the index of the profile entity under check so the error message
                ' can name it; failures before the loop report 0.
                Dim NSegment As Integer = 0
                Try
                    Dim posKey As String
                    f.WriteLine()
                    f.WriteLine("=============================================")
                    f.WriteLine("Analisi altimetrica del tracciato")
                    f.WriteLine("=============================================")
                    f.WriteLine("Nome del tracciato: " & m_Alignment.Name)
                    f.WriteLine("=============================================")
                    Dim nTratte = m_Profile.Entities.Count - 1
                    Dim Design As DesignSpeedCollection = m_Alignment.DesignSpeeds

                    ' A fresh list is built on each run; its first entry, d0, describes the whole
                    ' alignment.
                    m_listaDati = New List(Of datiEnt)
                    Dim Tipo As String = ReadObjectXDATA("T")
                    Dim Traffico As String = ReadObjectXDATA("Traffico")
                    ' These values are assigned to Doubles. A stored value that can't convert
                    ' raises an exception handled by the Catch below.
                    Dim Vmin As Double = ReadObjectXDATA("Vmin")
                    Dim Vmax As Double = ReadObjectXDATA("Vmax")
                    Dim Imax As Double = ReadObjectXDATA("Imax")
                    Dim Emax As Double = ReadObjectXDATA("Emax")
                    Dim lunghTKTot As Double = m_Alignment.EndingStation - m_Alignment.StartingStation
                    Dim mynodeTK As Windows.Forms.TreeNode = myPalette.TreeViewRisultati.Nodes.Add("Dati Tracciato")
                    Dim d0 As New mirafen.datiEnt
                    d0.progressive = New Dictionary(Of String, String)
                    d0.verifiche = New Dictionary(Of String, List(Of String))
                    ' Key "-1" ties the "Dati Tracciato" tree node to d0 and is used after the
                    ' loop to find d0 again.
                    posKey = "-1"
                    mynodeTK.Tag = posKey
                    d0.pos = posKey
                    d0.tipo = "Tracciato"
                    d0.progressive.Add("Iniziale", ScriviProgressiva(m_Alignment.StartingStation))
                    d0.progressive.Add("Finale", ScriviProgressiva(m_Alignment.EndingStation))
                    d0.progressive.Add("Vmax", Math.Round(Vmax, 2) & "Km/h")
                    d0.progressive.Add("VMin", Math.Round(Vmin, 2) & "Km/h")
                    d0.progressive.Add("IMax", Math.Round(Imax, 0) & "mm")
                    d0.progressive.Add("Emax", Math.Round(Emax, 0) & "mm")
                    d0.progressive.Add("Lunghezza", Math.Round(lunghTKTot, 4) & "m")
                    d0.progressive.Add("Circolazione", Tipo)
                    d0.progressive.Add("Traffico", Traffico)
                    m_listaDati.Add(d0)
                    f.WriteLine()
                    f.WriteLine("Dati Tracciato: " & m_Alignment.Name & ", da progressiva " & m_Alignment.StartingStation & " a " & m_Alignment.EndingStation & " [Lunghezza=" & Math.Round(m_Alignment.EndingStation - m_Alignment.StartingStation, 4) & "m]")
                    f.WriteLine("       > Circolazione = " & Tipo)
                    f.WriteLine("       > Traffico = " & Traffico)
                    f.WriteLine("       > VMin = " & Math.Round(Vmin, 2) & "Km/h")
                    f.WriteLine("       > VMax = " & Math.Round(Vmax, 2) & "Km/h")
                    f.WriteLine("       > IMax = " & Math.Round(Imax, 0) & "mm")
                    f.WriteLine("       > Emax = " & Math.Round(Emax, 0) & "mm")



                    ' Entities are walked by id from FirstEntity through EntityAfter. J is the
                    ' zero-based position passed to each check.
                    Dim id As Integer = m_Profile.Entities.FirstEntity
                    Dim tipoEntita As ProfileEntityType
                    Dim J As Integer = 0
                    While id > 0
                        NSegment = J
                        Dim o As ProfileEntity = m_Profile.Entities.EntityAtId(id)
                        tipoEntita = o.EntityType
                        ' Each check gets the same tree node collection, report writer and the
                        ' alignment's Vmax and Vmin.
                        Select Case tipoEntita
                            Case ProfileEntityType.Tangent
                                Dim t As ProfileTangent = o
                                verificaAltimetricaRettifilo(J, t, myPalette.TreeViewRisultati.Nodes, f, Vmax, Vmin)

                            Case ProfileEntityType.Circular
                                Dim t As ProfileCircular = o
                                verificaAltimetricaCurva(J, t, myPalette.TreeViewRisultati.Nodes, f, Vmax, Vmin)

                            Case ProfileEntityType.ParabolaAsymmetric
                                Dim t As ProfileParabolaAsymmetric = o
                                verificaAltimetricaParabolaAsimmetrica(J, t, myPalette.TreeViewRisultati.Nodes, f, Vmax, Vmin)

                            Case ProfileEntityType.ParabolaSymmetric
                                Dim t As ProfileParabolaSymmetric = o
                                verificaAltimetricaParabolaSimmetrica(J, t, myPalette.TreeViewRisultati.Nodes, f, Vmax, Vmin)

                            Case Else
                                ' altro elemento
                                elementoNonSupportatoAltimetrica(J, o, myPalette.TreeViewRisultati.Nodes, f, Vmax, Vmin)

                        End Select
                        ' The walk stops after LastEntity instead of following EntityAfter past
                        ' it; setting id to 0 ends the While.
                        If o.EntityId <> m_Profile.Entities.LastEntity Then
                            id = o.EntityAfter
                        Else
                            id = 0
                        End If
                        J = J + 1
                    End While

                    ' The writer is closed here, so the report is flushed before the results are
                    ' shown.
                    f.Close()
                    myPalette.listadati = m_listaDati
                    ' The palette opens on the alignment-level entry rather than on a profile
                    ' entity.
                    Dim datoTK As datiEnt = m_listaDati.Find(Function(el) el.pos = posKey)
                    If datoTK IsNot Nothing Then
                        myPalette.lblTipoEnt.Text = datoTK.tipo
                        myPalette.compilaTabella(myPalette.dgProgressive, datoTK.progressive)
                        myPalette.compilaTabellaVerifiche(myPalette.dgVerifiche, datoTK.verifiche)
                        myPalette.compilaTabellaEdit(myPalette.dgEdit, datoTK.editabili)
                    End If

                    FormRisultatiAnalisi_Mostra()

                Catch ex As System.Exception
                    MsgBox("Segmento[" & NSegment & "] - Errore di sistema - " & ex.Message, MsgBoxStyle.Critical, "Verifica altimetrica")
                    f.Close()
                    Exit Sub
                End Try
                tr.Abort()
            End Using
        Else
            MsgBox("Nessun Tracciato Selezionato", MsgBoxStyle.Critical, "Verifica altimetrica")
        End If
    End Sub

End Class
