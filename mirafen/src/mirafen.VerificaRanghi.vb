' Checks the geometry of the selected Civil 3D alignment, tratta by tratta, against speeds stored
' in XData. It writes a plain-text report to the temp folder and fills the results palette tree
' and tables. It first turns each design speed into a tratta record (start and end station,
' length, design speed, and the A, B, C, P speeds from XData "TrattaN") kept in m_listaDati. Only
' if at least one tratta was read does it walk the alignment entities in order, split each into
' lines, arcs and spirals, and pass them to the verificaRanghi* routines with that tratta's XData
' and the chosen rank. All reads happen inside one transaction that is aborted at the end, and the
' palette is prepared before the walk and shown after it.
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.DataShortcuts
Imports Autodesk.Civil.Settings

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

Imports Microsoft
Imports System
Imports System.Windows.Forms

Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Math


Partial Public Class mirafen
    Implements IExtensionApplication

    ''' <summary>
    ''' trattaSel is either "Tutte" (every tratta) or a label of the form "Tratta N", matched
    ''' against the design speed SpeedNumber. rangoSel is passed unchanged to every check routine
    ''' and is also written back into the rank combo at the end.
    ''' </summary>
    Public Sub verificaRanghi(Optional ByVal trattaSel As String = "Tutte", Optional ByVal rangoSel As String = "A")
        ' The whole analysis runs only when an alignment has been chosen beforehand; otherwise the
        ' Else branch at the bottom shows a message and nothing else happens.
        If m_Alignment <> Nothing Then
            ' GetCivilObject runs before the transaction is started from m_Database.
            GetCivilObject()
            Using trans As Transaction = m_Database.TransactionManager.StartTransaction
                ' The alignment is reopened through this transaction, so its Entities and
                ' DesignSpeeds are read from an object that belongs to the transaction.
                m_Alignment = trans.GetObject(m_Alignment.ObjectId, OpenMode.ForRead)

                ' per prova stampo su file: apertura del file
                m_ReportFileName = System.IO.Path.GetTempPath & "Verifica_Ranghi.txt"
                ' StreamWriter on an existing path overwrites it, so each run replaces the
                ' previous report.
                Dim txtfile As StreamWriter
                Try
                    ' If the file cannot be created, the method returns before the results form is
                    ' prepared, so the palette keeps whatever it showed before.
                    txtfile = New StreamWriter(m_ReportFileName)
                Catch exFile As System.Exception
                    ' The message names the full temp path so the user can see where the report
                    ' would have gone.
                    MsgBox("ERRORE: non riesco a creare il file di output '" & m_ReportFileName & "'", MsgBoxStyle.Critical, "ERRORE")
                    Return
                End Try

                ' preparazione della tabella finestra risultato analisi RAS
                FormRisultatiAnalisi_Prepara()

                ' i holds the index of the segment being processed so the outer Catch can report
                ' it. It stays 0 if the failure happens before the segment loop starts.
                Dim i As Integer = 0
                Try
                    ' scrivo comunque una intestazione
                    txtfile.WriteLine()
                    ' The header is written even when no tratta data is found later, so the report
                    ' is never empty.
                    txtfile.WriteLine("=============================================")
                    txtfile.WriteLine("Analisi del tracciato")
                    txtfile.WriteLine("=============================================")
                    txtfile.WriteLine("Nome del tracciato: " & m_Alignment.Name)
                    txtfile.WriteLine("=============================================")

                    ' This is the zero-based index of the last entity. With no entities it is -1
                    ' and the segment loop below does not run. It is typed Object, so the loop
                    ' variable seg is late-bound and is converted with CInt where an Integer is
                    ' needed.
                    Dim lastSeg As Object = m_Alignment.Entities.Count - 1

                    ' creo il nodo della tratta
                    Dim myNode As TreeNode

                    ' scrivo le 4 velocità
                    Dim trovato As Boolean = False
                    ' Each design speed starts a tratta at its Station, and the tratta runs up to
                    ' the next design speed's Station or to the end of the alignment.
                    Dim myDesignSpeeds As DesignSpeedCollection = m_Alignment.DesignSpeeds
                    Dim myDato As datiEnt

                    ' carico la lista dei dati
                    m_listaDati = New List(Of datiEnt)
                    Dim tratte = ReadObjectXDATA("T")

                    ' The first pass only builds the tratta records and report sections; segment
                    ' checks come after it and depend on trovato.
                    For tr = 0 To myDesignSpeeds.Count - 1
                        ' Any exception inside one tratta, for example XData with fewer than four
                        ' comma-separated fields or a field CDbl cannot convert, skips the rest of
                        ' that tratta. The remaining tratte are still processed, and trovato is
                        ' not set for the skipped one.
                        Try
                            Dim mySpeed As DesignSpeed = myDesignSpeeds(tr)
                            ' A tratta is processed when all tratte are requested or when the
                            ' label built from its SpeedNumber equals the selection exactly, e.g.
                            ' SpeedNumber 2 matches "Tratta 2".
                            If trattaSel = "Tutte" Or trattaSel = "Tratta " & mySpeed.SpeedNumber.ToString Then
                                ' DesignSpeed()
                                ' SpeedNumber As Int32
                                ' Station As Double
                                ' Value As Double
                                Dim velTr As Double = myDesignSpeeds(tr).Value
                                Dim stationFin As Double
                                ' Example: speeds at stations 0 and 500 on an alignment ending at
                                ' 1200 give tratta 1 from 0 to 500 (length 500) and tratta 2 from
                                ' 500 to 1200 (length 700).
                                If tr < myDesignSpeeds.Count - 1 Then
                                    stationFin = myDesignSpeeds(tr + 1).Station
                                Else
                                    stationFin = m_Alignment.EndingStation
                                End If

                                Dim lunghTr As Double = stationFin - mySpeed.Station
                                ' prende i dati in xdata
                                Dim datiXData = ReadObjectXDATA("Tratta" & mySpeed.SpeedNumber.ToString)
                                ' The XData string is a comma-separated list whose first four
                                ' fields are the A, B, C and P speeds. For example "70,90,110,130"
                                ' gives A=70, B=90, C=110, P=130.
                                Dim dati() As String = datiXData.Split(",")


                                ' tento di salvare nella lista dei dati nel form RAS
                                myNode = myPalette.TreeViewRisultati.Nodes.Add("Tratta " & mySpeed.SpeedNumber.ToString)

                                ' creo il record
                                myDato = New datiEnt With {
                                    .progressive = New Dictionary(Of String, String),
                                    .verifiche = New Dictionary(Of String, List(Of String))
                                }
                                ' Tratta records use the position "-N", while unsupported segments
                                ' below use the positive string seg+1, so the two kinds of records
                                ' stay apart. The tree node tag and the record share the key so
                                ' the palette can link a selected node to its data.
                                Dim puntoRif = "-" & mySpeed.SpeedNumber.ToString
                                myNode.Tag = puntoRif
                                myDato.pos = puntoRif
                                myDato.tipo = "Tratta " & mySpeed.SpeedNumber.ToString
                                ' The progressive dictionary keys double as row labels in the
                                ' palette table filled by compilaTabella, so each key may appear
                                ' only once per record.
                                myDato.progressive.Add("Iniziale", ScriviProgressiva(mySpeed.Station))
                                myDato.progressive.Add("Finale", ScriviProgressiva(stationFin))

                                ' Speeds are rounded to two decimals and get a "Km/h" suffix. For
                                ' example 80.456 becomes 80.46 followed by the unit.
                                myDato.progressive.Add("Velocità", Math.Round(velTr, 2) & "Km/h")
                                myDato.progressive.Add("A", Math.Round(CDbl(dati(0)), 2) & "Km/h")
                                myDato.progressive.Add("B", Math.Round(CDbl(dati(1)), 2) & "Km/h")
                                myDato.progressive.Add("C", Math.Round(CDbl(dati(2)), 2) & "Km/h")
                                myDato.progressive.Add("P", Math.Round(CDbl(dati(3)), 2) & "Km/h")

                                ' The length is rounded to four decimals, matching the precision
                                ' used for lengths in the text report.
                                myDato.progressive.Add("Lunghezza", Math.Round(lunghTr, 4) & "m")

                                ' aggiunta in lista
                                m_listaDati.Add(myDato)

                                ' si continua a scrivere in file txt
                                txtfile.WriteLine()
                                ' The text report repeats the same values as the palette record,
                                ' with the length embedded in the heading line.
                                txtfile.WriteLine("Tratta " & mySpeed.SpeedNumber.ToString & ", da progressiva " & ScriviProgressiva(mySpeed.Station) & " a " & ScriviProgressiva(stationFin) & " [Lunghezza=" & Math.Round(lunghTr, 4) & "m]")
                                txtfile.WriteLine("       > Velocità = " & Math.Round(velTr, 2))
                                txtfile.WriteLine("       > A = " & Math.Round(CDbl(dati(0)), 2) & "Km/h")
                                txtfile.WriteLine("       > B = " & Math.Round(CDbl(dati(1)), 2) & "Km/h")
                                txtfile.WriteLine("       > C = " & Math.Round(CDbl(dati(2)), 2) & "Km/h")
                                txtfile.WriteLine("       > P = " & Math.Round(CDbl(dati(3)), 2) & "Km/h")
                                ' trovato is set only after the record has been added and all
                                ' lines written, so a tratta that failed part way does not enable
                                ' the segment checks.
                                trovato = True
                            End If

                        Catch ex As System.Exception
                        End Try
                    Next

                    ' Segment checks run only when at least one tratta was read; without tratta
                    ' data the checks would have no speeds to compare against.
                    If trovato = True Then
                        For seg As Object = 0 To lastSeg
                            i = seg
                            ' Entities are taken by their order along the alignment, with seg
                            ' starting at 0.
                            Dim objEnt As AlignmentEntity = m_Alignment.Entities.GetEntityByOrder(CInt(seg))
                            ' objEnt(0) is the first sub-entity, so chainage is the station where
                            ' the whole entity starts.
                            Dim chainage = objEnt(0).StartStation

                            Try
                                Dim vel As Double = myDesignSpeeds.GetDesignSpeed(chainage).Value
                            Catch exV As System.Exception
                            End Try

                            ' Every supported case follows the same pattern: find the range of
                            ' tratte the entity spans, then run the checks once for each selected
                            ' tratta in that range, using that tratta's XData.
                            Select Case objEnt.EntityType

                                ' caso RETTIFILO'
                                Case AlignmentEntityType.Line
                                    ' A line that crosses a tratta boundary is checked once per
                                    ' tratta it touches, each time against that tratta's speeds.
                                    Dim AlignmentLine As AlignmentLine = objEnt
                                    Dim velInit% = 0, velFin% = 0
                                    ' ciclo sulle velocità
                                    For id% = 0 To myDesignSpeeds.Count - 2      ' appunto -2
                                        ' Only intervals between consecutive design speeds are
                                        ' tested, with both bounds inclusive. For speeds at 0, 500
                                        ' and 1000, a line from 300 to 800 gets velInit 1 at id 0
                                        ' and velFin 2 at id 1, where the loop exits.
                                        If AlignmentLine.StartStation >= myDesignSpeeds(id).Station And
                                    AlignmentLine.StartStation <= myDesignSpeeds(id + 1).Station Then
                                            ' Trovata la velocità iniziale del rettifilo
                                            velInit = myDesignSpeeds(id).SpeedNumber
                                        End If

                                        If AlignmentLine.EndStation >= myDesignSpeeds(id).Station And
                                    AlignmentLine.EndStation <= myDesignSpeeds(id + 1).Station Then
                                            ' Trovata la velocità finale del rettifilo
                                            velFin = myDesignSpeeds(id).SpeedNumber
                                            Exit For
                                        End If
                                    Next
                                    ' A station past the last design speed falls outside every
                                    ' tested interval and leaves 0. That case is mapped to the
                                    ' last tratta; for speeds at 0 and 500, a line from 400 to 600
                                    ' gives velInit 1 and velFin 2.
                                    If velInit = 0 Then velInit = myDesignSpeeds.Last.SpeedNumber
                                    If velFin = 0 Then velFin = myDesignSpeeds.Last.SpeedNumber
                                    ' ora itero sulle velocità e calcolo il rettifilo per ogni tratta
                                    For tr% = velInit To velFin
                                        ' il rettifilo può capitare interamente nella tratta i-esima,
                                        ' ma può succedere che attraversi il limite fra 2 tratte,
                                        ' così vanno fatte le verifiche su ciascuna tratta
                                        If trattaSel = "Tutte" Or trattaSel = "Tratta " & tr.ToString Then
                                            ' The raw XData string is passed on and parsed by the
                                            ' check routine, while seg identifies the entity in
                                            ' the tree and report.
                                            Dim ver = ReadObjectXDATA("Tratta" & tr.ToString)
                                            verificaRanghiRettifilo(CInt(seg), AlignmentLine, myPalette.TreeViewRisultati.Nodes, txtfile, ver, rangoSel)
                                        End If
                                    Next

                                ' caso CURVA'
                                Case AlignmentEntityType.Arc
                                    ' Arcs use the same tratta range lookup as lines and go to
                                    ' verificaRanghiCurva instead.
                                    Dim AlignmentArc As AlignmentArc = objEnt
                                    Dim velInit% = 0, velFin% = 0
                                    ' ciclo sulle velocità
                                    For id% = 0 To myDesignSpeeds.Count - 2      ' appunto -2
                                        If AlignmentArc.StartStation >= myDesignSpeeds(id).Station And
                                    AlignmentArc.StartStation <= myDesignSpeeds(id + 1).Station Then
                                            ' Trovata la velocità iniziale della curva
                                            velInit = myDesignSpeeds(id).SpeedNumber
                                        End If

                                        If AlignmentArc.EndStation >= myDesignSpeeds(id).Station And
                                    AlignmentArc.EndStation <= myDesignSpeeds(id + 1).Station Then
                                            ' Trovata la velocità finale della curva
                                            velFin = myDesignSpeeds(id).SpeedNumber
                                            Exit For
                                        End If
                                    Next
                                    ' As for lines, 0 means the station lies past the last design
                                    ' speed, so the last tratta is used.
                                    If velInit = 0 Then velInit = myDesignSpeeds.Last.SpeedNumber
                                    If velFin = 0 Then velFin = myDesignSpeeds.Last.SpeedNumber
                                    ' ora itero sulle velocità e calcolo la curva per ogni tratta
                                    For tr% = velInit To velFin
                                        If trattaSel = "Tutte" Or trattaSel = "Tratta " & tr.ToString Then
                                            Dim ver = ReadObjectXDATA("Tratta" & tr.ToString)
                                            verificaRanghiCurva(CInt(seg), AlignmentArc, myPalette.TreeViewRisultati.Nodes, txtfile, ver, rangoSel)
                                        End If
                                    Next

                                ' caso CLOTOIDE'
                                Case AlignmentEntityType.Spiral
                                    ' A spiral entity is read either as a standalone
                                    ' AlignmentSpiral or, if that cast fails, as an AlignmentSCS.
                                    ' Both branches compute the same tratta range.
                                    Dim ClotoideSCS As AlignmentSCS = Nothing
                                    Dim spirale As AlignmentSpiral = Nothing
                                    Dim velInit% = 0, velFin% = 0
                                    ' devo cercare la clotoide all'interno emtro la tratta Arco-Clotoide-Arco
                                    Try ' di solito la clotoide è separata dalla curva e quindi è una entità gestita con la versione 13 da AlignmentSpiral (no SCS)
                                        ' If this cast throws, the Catch retries with
                                        ' AlignmentSCS. If that cast also fails, the exception
                                        ' reaches the outer handler and the whole run stops,
                                        ' reporting the segment index.
                                        spirale = objEnt
                                        ' ciclo sulle velocità
                                        For id% = 0 To myDesignSpeeds.Count - 2      ' appunto -2
                                            If spirale.StartStation >= myDesignSpeeds(id).Station And
                                        spirale.StartStation <= myDesignSpeeds(id + 1).Station Then
                                                ' Trovata la velocità iniziale del rettifilo
                                                velInit = myDesignSpeeds(id).SpeedNumber
                                            End If

                                            If spirale.EndStation >= myDesignSpeeds(id).Station And
                                        spirale.EndStation <= myDesignSpeeds(id + 1).Station Then
                                                ' Trovata la velocità finale del rettifilo
                                                velFin = myDesignSpeeds(id).SpeedNumber
                                                Exit For
                                            End If
                                        Next
                                    Catch ex As System.Exception
                                        ' se si va in erro legacy, la clotoide apparterrà allo spazio SCS: si presenta in italia in campagnia
                                        ClotoideSCS = objEnt
                                        ' ciclo sulle velocità
                                        For id% = 0 To myDesignSpeeds.Count - 2      ' appunto -2
                                            If ClotoideSCS.StartStation >= myDesignSpeeds(id).Station And
                                                ClotoideSCS.StartStation <= myDesignSpeeds(id + 1).Station Then
                                                ' Trovata la velocità iniziale del rettifilo
                                                velInit = myDesignSpeeds(id).SpeedNumber
                                            End If

                                            If ClotoideSCS.EndStation >= myDesignSpeeds(id).Station And
                                            ClotoideSCS.EndStation <= myDesignSpeeds(id + 1).Station Then
                                                ' Trovata la velocità finale del rettifilo
                                                velFin = myDesignSpeeds(id).SpeedNumber
                                                Exit For
                                            End If
                                        Next
                                    End Try

                                    ' The last-tratta fallback is applied after both branches, so
                                    ' it covers whichever cast succeeded.
                                    If velInit = 0 Then velInit = myDesignSpeeds.Last.SpeedNumber
                                    If velFin = 0 Then velFin = myDesignSpeeds.Last.SpeedNumber
                                    ' ora itero sulle velocità e calcolo la clotoide per ogni tratta
                                    For tr% = velInit To velFin
                                        If trattaSel = "Tutte" Or trattaSel = "Tratta " & tr.ToString Then
                                            Dim ver = ReadObjectXDATA("Tratta" & tr.ToString)
                                            ' A spiral lying between two arcs gets no check here.
                                            ' A spiral with no arc on either side also gets none,
                                            ' because neither inner branch applies.
                                            If Not (seg > 0 AndAlso seg < lastSeg AndAlso
                                              m_Alignment.Entities.GetEntityByOrder(seg - 1).EntityType = AlignmentEntityType.Arc AndAlso
                                              m_Alignment.Entities.GetEntityByOrder(seg + 1).EntityType = AlignmentEntityType.Arc) Then

                                                ' If the previous entity is an arc, the spiral is
                                                ' checked as "f", meaning it comes after the curve.
                                                ' Otherwise, if the next entity is an arc, it is
                                                ' checked as "i". The next entity is only looked at
                                                ' when seg < lastSeg, so the last entity is never
                                                ' tagged "i".
                                                If seg > 0 AndAlso (m_Alignment.Entities.GetEntityByOrder(seg - 1).EntityType) = AlignmentEntityType.Arc Then
                                                    ' This overload has no sub-entity number, since the
                                                    ' spiral is an entity of its own.
                                                    verificaRanghiClotoide(CInt(seg), "f", spirale, myPalette.TreeViewRisultati.Nodes,
                                                                           txtfile, ver, rangoSel)
                                                ElseIf seg < lastSeg AndAlso (m_Alignment.Entities.GetEntityByOrder(seg + 1).EntityType) = AlignmentEntityType.Arc Then
                                                    verificaRanghiClotoide(CInt(seg), "i", spirale, myPalette.TreeViewRisultati.Nodes,
                                                                           txtfile, ver, rangoSel)
                                                End If
                                            End If
                                        End If
                                    Next

                                ' caso TRANSIZIONI ORIZZONTALI'
                                Case AlignmentEntityType.SpiralCurveSpiral, AlignmentEntityType.SpiralCurve, AlignmentEntityType.CurveSpiral
                                    ' One compound entity covers the three shapes
                                    ' spiral-curve-spiral, spiral-curve and curve-spiral. Which
                                    ' spirals exist is decided from EntityType below.
                                    Dim entitaComposta As AlignmentSCS = objEnt
                                    Dim velInit% = 0, velFin% = 0
                                    ' ciclo sulle velocità
                                    For id% = 0 To myDesignSpeeds.Count - 2      ' appunto -2
                                        If entitaComposta.StartStation >= myDesignSpeeds(id).Station And
                                    entitaComposta.StartStation <= myDesignSpeeds(id + 1).Station Then
                                            ' Trovata la velocità iniziale del rettifilo
                                            velInit = myDesignSpeeds(id).SpeedNumber
                                        End If

                                        If entitaComposta.EndStation >= myDesignSpeeds(id).Station And
                                    entitaComposta.EndStation <= myDesignSpeeds(id + 1).Station Then
                                            ' Trovata la velocità finale del rettifilo
                                            velFin = myDesignSpeeds(id).SpeedNumber
                                            Exit For
                                        End If
                                    Next
                                    If velInit = 0 Then velInit = myDesignSpeeds.Last.SpeedNumber
                                    If velFin = 0 Then velFin = myDesignSpeeds.Last.SpeedNumber
                                    ' ora itero sulle velocità e calcolo la clotoide per ogni tratta
                                    For tr% = velInit To velFin
                                        If trattaSel = "Tutte" Or trattaSel = "Tratta " & tr.ToString Then
                                            ' SubEnt numbers the parts of the compound entity from
                                            ' 1 in the order they occur. It restarts for each
                                            ' tratta, so the same part gets the same number on
                                            ' every pass.
                                            Dim SubEnt% = 1
                                            Dim ver = ReadObjectXDATA("Tratta" & tr.ToString)
                                            ' An incoming spiral exists only for SpiralCurveSpiral
                                            ' and SpiralCurve. It is checked as "i" and takes
                                            ' number 1.
                                            If objEnt.EntityType = AlignmentEntityType.SpiralCurveSpiral Or
                                                objEnt.EntityType = AlignmentEntityType.SpiralCurve Then

                                                'verifico la prima clotoide quindi i
                                                Dim alignmentSpiralTmp As AlignmentSubEntitySpiral = entitaComposta.SpiralIn
                                                verificaRanghiClotoide(CInt(seg), SubEnt, "i", alignmentSpiralTmp,
                                                                       myPalette.TreeViewRisultati.Nodes, txtfile, ver, rangoSel)
                                                SubEnt += 1
                                            End If

                                            ' The arc is always present. It gets number 1 for
                                            ' CurveSpiral and number 2 when an incoming spiral
                                            ' precedes it.
                                            verificaRanghiCurva(CInt(seg), SubEnt, entitaComposta.Arc,
                                                                myPalette.TreeViewRisultati.Nodes, txtfile, ver, rangoSel)
                                            SubEnt += 1

                                            ' An outgoing spiral exists only for SpiralCurveSpiral
                                            ' and CurveSpiral and is checked as "f". For example,
                                            ' in a full spiral-curve-spiral the parts are numbered
                                            ' 1, 2 and 3.
                                            If objEnt.EntityType = AlignmentEntityType.SpiralCurveSpiral Or
                                                objEnt.EntityType = AlignmentEntityType.CurveSpiral Then

                                                'verifico la seconda clotoide quindi f
                                                Dim alignmentSpiralTmp As AlignmentSubEntitySpiral = entitaComposta.SpiralOut
                                                verificaRanghiClotoide(CInt(seg), SubEnt, "f", alignmentSpiralTmp,
                                                                       myPalette.TreeViewRisultati.Nodes, txtfile, ver, rangoSel)
                                            End If
                                        End If
                                    Next

                                ' caso CURVE INVERSE ED ASIMMETRICHE'
                                Case AlignmentEntityType.SpiralCurveSpiralSpiralCurveSpiral
                                    ' Reverse and asymmetric curves are handled as six parts in a
                                    ' fixed order: spiral, arc, spiral, spiral, arc, spiral. They
                                    ' are numbered 1 to 6.
                                    Dim entitaComposta As AlignmentSCSSCS = objEnt
                                    Dim velInit% = 0, velFin% = 0
                                    ' devo cercare la clotoide all'interno emtro la tratta Arco-Clotoide-Arco
                                    ' ciclo sulle velocità
                                    For id% = 0 To myDesignSpeeds.Count - 2      ' appunto -2
                                        If entitaComposta.StartStation >= myDesignSpeeds(id).Station And
                                                        entitaComposta.StartStation <= myDesignSpeeds(id + 1).Station Then
                                            ' Trovata la velocità iniziale del rettifilo
                                            velInit = myDesignSpeeds(id).SpeedNumber
                                        End If

                                        If entitaComposta.EndStation >= myDesignSpeeds(id).Station And
                                                        entitaComposta.EndStation <= myDesignSpeeds(id + 1).Station Then
                                            ' Trovata la velocità finale del rettifilo
                                            velFin = myDesignSpeeds(id).SpeedNumber
                                            Exit For
                                        End If
                                    Next

                                    If velInit = 0 Then velInit = myDesignSpeeds.Last.SpeedNumber
                                    If velFin = 0 Then velFin = myDesignSpeeds.Last.SpeedNumber
                                    ' ora itero sulle velocità e calcolo la clotoide per ogni tratta
                                    For tr% = velInit To velFin
                                        If trattaSel = "Tutte" Or trattaSel = "Tratta " & tr.ToString Then
                                            ' Each arc is checked between an "i" spiral before it
                                            ' and an "f" spiral after it, so the tag follows the
                                            ' spiral's position relative to its own arc.
                                            Dim Subent% = 1
                                            Dim ver = ReadObjectXDATA("Tratta" & tr.ToString)

                                            ' Spiral1 (part 1) leads into Arc1 and is checked as
                                            ' "i".
                                            Dim alignmentSpiral1 = entitaComposta.Spiral1
                                            verificaRanghiClotoide(CInt(seg), Subent, "i", alignmentSpiral1, myPalette.TreeViewRisultati.Nodes,
                                                                   txtfile, ver, rangoSel)
                                            Subent += 1
                                            verificaRanghiCurva(CInt(seg), Subent, entitaComposta.Arc1, myPalette.TreeViewRisultati.Nodes,
                                                                txtfile, ver, rangoSel)
                                            Subent += 1

                                            ' Spiral2 (part 3) leaves Arc1 and is checked as "f".
                                            Dim alignmentSpiral2 = entitaComposta.Spiral2
                                            verificaRanghiClotoide(CInt(seg), Subent, "f", alignmentSpiral2, myPalette.TreeViewRisultati.Nodes,
                                                                   txtfile, ver, rangoSel)
                                            Subent += 1
                                            ' alignmentSpiral1 is reused for Spiral3 (part 4),
                                            ' which leads into Arc2 and is checked as "i".
                                            alignmentSpiral1 = entitaComposta.Spiral3
                                            verificaRanghiClotoide(CInt(seg), Subent, "i", alignmentSpiral1, myPalette.TreeViewRisultati.Nodes,
                                                                   txtfile, ver, rangoSel)
                                            Subent += 1

                                            verificaRanghiCurva(CInt(seg), Subent, entitaComposta.Arc2, myPalette.TreeViewRisultati.Nodes,
                                                                txtfile, ver, rangoSel)
                                            Subent += 1
                                            ' alignmentSpiral2 is reused for Spiral4 (part 6),
                                            ' which leaves Arc2 and is checked as "f".
                                            alignmentSpiral2 = entitaComposta.Spiral4
                                            verificaRanghiClotoide(CInt(seg), Subent, "f", alignmentSpiral2, myPalette.TreeViewRisultati.Nodes,
                                                                   txtfile, ver, rangoSel)
                                        End If
                                    Next

                                ' caso CLOTOIDE CON MARTELLO'
                                Case AlignmentEntityType.SpiralCurveSpiralCurveSpiral
                                    ' This compound type has five parts: spiral, arc, middle
                                    ' spiral, arc, spiral. They are numbered 1 to 5.
                                    Dim entitaComposta As AlignmentSCSCS = objEnt
                                    Dim velInit% = 0, velFin% = 0
                                    ' ciclo sulle velocità
                                    For id% = 0 To myDesignSpeeds.Count - 2      ' appunto -2
                                        If entitaComposta.StartStation >= myDesignSpeeds(id).Station And
                                        entitaComposta.StartStation <= myDesignSpeeds(id + 1).Station Then
                                            ' Trovata la velocità iniziale del rettifilo
                                            velInit = myDesignSpeeds(id).SpeedNumber
                                        End If

                                        If entitaComposta.EndStation >= myDesignSpeeds(id).Station And
                                        entitaComposta.EndStation <= myDesignSpeeds(id + 1).Station Then
                                            ' Trovata la velocità finale del rettifilo
                                            velFin = myDesignSpeeds(id).SpeedNumber
                                            Exit For
                                        End If
                                    Next
                                    If velInit = 0 Then velInit = myDesignSpeeds.Last.SpeedNumber
                                    If velFin = 0 Then velFin = myDesignSpeeds.Last.SpeedNumber
                                    ' ora itero sulle velocità e calcolo la clotoide per ogni tratta
                                    For tr% = velInit To velFin
                                        If trattaSel = "Tutte" Or trattaSel = "Tratta " & tr.ToString Then
                                            Dim SubEnt% = 1
                                            Dim ver = ReadObjectXDATA("Tratta" & tr.ToString)
                                            ' elemento holds the entry and exit spirals, which
                                            ' take an "i"/"f" tag. elementoM holds the middle
                                            ' spiral, which is checked by a separate routine
                                            ' without a tag.
                                            Dim elemento As AlignmentSubEntitySpiral
                                            Dim elementoM As AlignmentSubEntitySpiral
                                            elemento = entitaComposta.Spiral1
                                            ' Spiral1 (part 1) leads into Arc1 and is checked as
                                            ' "i".
                                            verificaRanghiClotoide(CInt(seg), SubEnt, "i", elemento, myPalette.TreeViewRisultati.Nodes,
                                                                   txtfile, ver, rangoSel)
                                            SubEnt += 1

                                            verificaRanghiCurva(CInt(seg), SubEnt, entitaComposta.Arc1, myPalette.TreeViewRisultati.Nodes,
                                                                txtfile, ver, rangoSel)
                                            SubEnt += 1

                                            elementoM = entitaComposta.Spiral2
                                            ' The middle spiral (part 3) joins Arc1 and Arc2, so
                                            ' it is neither an entry nor an exit. It goes to
                                            ' verificaRanghiClotoideM.
                                            verificaRanghiClotoideM(CInt(seg), SubEnt, elementoM, myPalette.TreeViewRisultati.Nodes,
                                                                    txtfile, ver, rangoSel)
                                            SubEnt += 1

                                            verificaRanghiCurva(CInt(seg), SubEnt, entitaComposta.Arc2, myPalette.TreeViewRisultati.Nodes,
                                                                txtfile, ver, rangoSel)
                                            SubEnt += 1

                                            elemento = entitaComposta.Spiral3
                                            ' Spiral3 (part 5) leaves Arc2 and is checked as "f".
                                            verificaRanghiClotoide(CInt(seg), SubEnt, "f", elemento, myPalette.TreeViewRisultati.Nodes,
                                                                   txtfile, ver, rangoSel)
                                            SubEnt += 1
                                        End If
                                    Next

                                ' caso CLOTOIDE - RETTIFILO - CLOTOIDE'
                                Case AlignmentEntityType.SpiralLineSpiral, AlignmentEntityType.SpiralLine,
                                     AlignmentEntityType.LineSpiral

                                    ' One compound entity covers spiral-line-spiral, spiral-line
                                    ' and line-spiral. The spirals present are chosen from
                                    ' EntityType as for the spiral-curve types.
                                    Dim entitaComposta As AlignmentSTS = Nothing
                                    entitaComposta = objEnt

                                    Dim velInit% = 0, velFin% = 0
                                    ' ciclo sulle velocità
                                    For id% = 0 To myDesignSpeeds.Count - 2      ' appunto -2
                                        If entitaComposta.StartStation >= myDesignSpeeds(id).Station And
                                    entitaComposta.StartStation <= myDesignSpeeds(id + 1).Station Then
                                            velInit = myDesignSpeeds(id).SpeedNumber
                                        End If

                                        If entitaComposta.EndStation >= myDesignSpeeds(id).Station And
                                    entitaComposta.EndStation <= myDesignSpeeds(id + 1).Station Then
                                            velFin = myDesignSpeeds(id).SpeedNumber
                                            Exit For
                                        End If
                                    Next
                                    If velInit = 0 Then velInit = myDesignSpeeds.Last.SpeedNumber
                                    If velFin = 0 Then velFin = myDesignSpeeds.Last.SpeedNumber
                                    ' The tratta range is found with the same inclusive interval
                                    ' lookup and last-tratta fallback used above.
                                    For tr% = velInit To velFin
                                        If trattaSel = "Tutte" Or trattaSel = "Tratta " & tr.ToString Then
                                            Dim SubEnt% = 1
                                            Dim ver = ReadObjectXDATA("Tratta" & tr.ToString)
                                            Dim elemento As AlignmentSubEntitySpiral

                                            ' An incoming spiral exists for SpiralLineSpiral and
                                            ' SpiralLine. It takes number 1 and tag "i".
                                            If entitaComposta.EntityType = AlignmentEntityType.SpiralLineSpiral Or
                                                    entitaComposta.EntityType = AlignmentEntityType.SpiralLine Then

                                                elemento = entitaComposta.SpiralIn
                                                verificaRanghiClotoide(CInt(seg), SubEnt, "i", elemento, myPalette.TreeViewRisultati.Nodes,
                                                                       txtfile, ver, rangoSel)
                                                SubEnt += 1
                                            End If

                                            ' The straight part is checked by the overload of
                                            ' verificaRanghiRettifilo that also takes the part
                                            ' number. It is number 1 for LineSpiral and number 2
                                            ' otherwise.
                                            verificaRanghiRettifilo(CInt(seg), SubEnt, entitaComposta.Tangent,
                                                                    myPalette.TreeViewRisultati.Nodes, txtfile, ver, rangoSel)
                                            SubEnt += 1

                                            If entitaComposta.EntityType = AlignmentEntityType.SpiralLineSpiral Or
                                                    entitaComposta.EntityType = AlignmentEntityType.LineSpiral Then

                                                ' An outgoing spiral exists for SpiralLineSpiral and
                                                ' LineSpiral and is checked as "f".
                                                elemento = entitaComposta.SpiralOut
                                                verificaRanghiClotoide(CInt(seg), SubEnt, "f", elemento, myPalette.TreeViewRisultati.Nodes,
                                                                       txtfile, ver, rangoSel)
                                            End If
                                        End If
                                    Next

                                ' An entity type with no check is still reported: an ID line in
                                ' the text file and a tree node with its length and end points, so
                                ' it is not silently skipped.
                                Case Else
                                    ' The message shows both the .NET type name and the numeric
                                    ' EntityType value, since the type name alone may not tell the
                                    ' layouts apart.
                                    Dim str As String = " Elemento di tipo non supportato: " &
                                "[" & objEnt.GetType().ToString & " (" & objEnt.EntityType & ")]"
                                    txtfile.WriteLine()
                                    ' IDs shown to the user are 1-based, so seg 0 appears as ID=1.
                                    ' The outer error message, by contrast, shows the 0-based
                                    ' index i.
                                    txtfile.WriteLine("ID=" & seg + 1 & str)

                                    ' The node key and text use the same 1-based ID, and the key
                                    ' is a positive number string, unlike the "-N" tratta tags.
                                    myNode = myPalette.TreeViewRisultati.Nodes.Add(Convert.ToString(seg + 1),
                                                                               seg + 1 & " -" & str)

                                    ' The cast to AlignmentCurve gives access to the stations and
                                    ' end points. If it throws, the outer handler stops the whole
                                    ' run.
                                    Dim myItem As AlignmentCurve = objEnt
                                    Dim L = myItem.EndStation - myItem.StartStation

                                    'aggiungo alla lista temporanea degli errori da stampare alla fine e lo stesso nodo stampo il resto
                                    myNode = myNode.Nodes.Add("Parametri Geometrici")
                                    myNode.Nodes.Add("Lunghezza = " & Math.Round(L, 4) & "m")

                                    ScriviPuntoInizialeFinale(myItem.StartPoint, myItem.EndPoint, myNode, txtfile)
                                    ' myNode is moved back to the segment node after its children
                                    ' are written.
                                    myNode = myNode.Parent
                            End Select
                        Next
                    Else
                        ' When no tratta was read, no segment is checked. The report and a message
                        ' both say why.
                        txtfile.WriteLine("Dati tratta non presenti: impossibile procedere")
                        MsgBox("Dati tratta non presenti: impossibile procedere", MsgBoxStyle.Critical, "Verifica normativa")
                    End If
                    ' The report is closed here on the normal path, before the palette is updated,
                    ' so the file is complete even if the palette code later fails. The Catch
                    ' closes it again on the error path.
                    txtfile.Close()


                    ' stampo le liste
                    myPalette.listadati = m_listaDati
                    ' The tables are first filled with the record of tratta 1, found by its "-1"
                    ' key. If tratta 1 was excluded by the selection or failed to load, the tables
                    ' are left as they are.
                    Dim datoIniz = m_listaDati.Find(Function(x) x.pos = "-1")
                    If Not datoIniz Is Nothing Then
                        myPalette.lblTipoEnt.Text = datoIniz.tipo
                        myPalette.compilaTabella(myPalette.dgProgressive, datoIniz.progressive)
                        myPalette.compilaTabellaVerifiche(myPalette.dgVerifiche, datoIniz.verifiche)
                        ' editabili is not set in this method, so for tratta records it holds
                        ' whatever datiEnt gives it by default.
                        myPalette.compilaTabellaEdit(myPalette.dgEdit, datoIniz.editabili)
                    End If
                    ' apre la finestra se è la prima volta o la seleziona se già attiva
                    FormRisultatiAnalisi_Mostra()
                Catch ex As System.Exception
                    ' i is the 0-based index of the segment being processed when the error
                    ' occurred. Returning here skips the combo updates and caricamentoCompleto,
                    ' while the Using block still disposes the transaction.
                    MsgBox("Segmento[" & i & "] - Errore di sistema - " & ex.Message, MsgBoxStyle.Critical, "Verifica normativa")
                    txtfile.Close()
                    Return
                End Try

                ' impostazione della finestra della tabella risultati
                myPalette.ComboTratte.SelectedItem = trattaSel
                myPalette.ComboRanghi.SelectedItem = rangoSel


                ' caricamentoCompleto is set only after the combo selections and only on the path
                ' that did not return from the Catch.
                myPalette.caricamentoCompleto = True
                ' Nothing in the database was changed, so the read-only transaction is aborted
                ' rather than committed.
                trans.Abort()
            End Using
        Else
            ' This is reached only when no alignment was selected before the command ran.
            MsgBox("Nessun Tracciato Selezionato", MsgBoxStyle.Critical, "Verifica normativa")
        End If

    End Sub

End Class
