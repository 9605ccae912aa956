' Checks and corrects the superelevation of a Civil 3D alignment against design values stored on
' that alignment as XData under the application name C3DCKFERIT, each entry a string of the form
' name=value. The command picks an alignment and reads the alignment-wide Rmin and Dmax entries.
' For each cant curve it finds the design-speed segment, the radius of the arc that spans the
' curve and that segment's DatiN entry, then rewrites the full-cant values where the segment data
' differ. The radius, segment and XData helpers all use the shared field m_Alignment and each
' reopens it by ObjectId in a transaction of its own, so it must point to an alignment before any
' of them runs. The remaining members format a station as km+metres and set up the results
' palette.
Imports System
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Windows
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Windows
Imports System.Windows.Forms
Imports Autodesk.Civil.Settings
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.DatabaseServices.Styles
Imports Windows = System.Windows
Imports System.Math
Imports Autodesk.Civil
Imports Autodesk.Civil.Runtime
Imports Excel = Microsoft.Office.Interop.Excel
Imports Autodesk.Aec.PropertyData
Imports Autodesk.Aec.PropertyData.DatabaseServices

Partial Public Class mirafen
    Implements IExtensionApplication

    ' parametri dimensioni FormRisultatiAnalisi

    <CommandMethod("VerificaSopraelevFerr")>
    Public Sub sopraelevationCheck()

        Dim oggi, scadenza As Date
        oggi = Date.Today
        scadenza = #3/1/2014#

        '-----------------------------select alignment-------------------------------------'
        GetCivilObject()

        'scelta tracciato
        m_Alignment = Nothing

        ' Only SystemException is caught here; it is reported on the command line, and nothing has
        ' been committed at that point.
        Try
            Using acTrans As Transaction = m_Database.TransactionManager.StartTransaction()

                ' An early Exit Sub inside the Using block still disposes the transaction, which
                ' discards it.
                Dim elencoTracciati As ObjectIdCollection = m_doc.GetAlignmentIds
                If elencoTracciati.Count = 0 Then
                    MsgBox("Non è presente nessun tracciato da analizzare!", MsgBoxStyle.Exclamation, "SELEZIONE TRACCIATO")
                    Exit Sub
                End If

                If elencoTracciati.Count > 1 Then


                    Dim form As New FormSelezioneTracciato
                    ' Every alignment is opened so its name can go into the combo box, which
                    ' leaves m_Alignment on the last one until the name match below replaces it.
                    For Each Tracciato In elencoTracciati
                        m_Alignment = acTrans.GetObject(Tracciato, OpenMode.ForRead)

                        form.FormPopulateCombo(m_Alignment)
                    Next
                    ' Preselects the first alignment, so an OK with no change picks that one.
                    form.ComboTracciato.SelectedIndex = 0
                    form.tema = m_tema

                    Try
                        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(form)

                        If form.DialogResult <> DialogResult.OK Then
                            MsgBox("Selezione del tracciato annullata", MsgBoxStyle.Exclamation, "SELEZIONE TRACCIATO")
                            Exit Sub
                        End If

                    Catch ex As System.Exception
                        MsgBox("Selezione tracciato - " & ex.Message, MsgBoxStyle.Critical, "ERRORE")
                        Exit Sub
                    End Try

                    ' Matches by the name chosen in the combo box. With duplicate names the first
                    ' one wins, and with no match m_Alignment stays on the last alignment of the
                    ' loop.
                    For Each Tracciato In elencoTracciati
                        m_Alignment = acTrans.GetObject(Tracciato, OpenMode.ForRead)
                        If m_Alignment.Name = form.ComboTracciato.Text Then
                            Exit For
                        End If
                    Next

                Else
                    m_Alignment = acTrans.GetObject(elencoTracciati(0), OpenMode.ForRead)
                End If
                ' This transaction only reads. Afterwards m_Alignment is used only for its
                ' ObjectId, and every later step reopens the alignment.
                acTrans.Abort()
            End Using

            'fine scelta tracciato
            '====================================================================================================

            'prelievo da XDATA Rmin e Dmax di progetto
            If m_Alignment <> Nothing Then

                Dim correzioneApplicata As Boolean = False

                ' These are the alignment-wide design values. Each segment's own values are
                ' compared against them below.
                Dim Rmin As Double = ReadObjectXDATA("Rmin")
                Dim DmaxP As Double = ReadObjectXDATA("Dmax")
                Using acTrans As Transaction = m_Database.TransactionManager.StartTransaction()
                    ' Opened for write because the applied cant of the critical stations is
                    ' changed in this transaction.
                    m_Alignment = CType(acTrans.GetObject(m_Alignment.Id, OpenMode.ForWrite), Alignment)

                    For Each curve As CANTCurve In m_Alignment.CANTCurves

                        ' The segment number is the SpeedNumber of the design-speed range that
                        ' holds the curve's start station, or 0. It selects the XData entry DatiN
                        ' read below.
                        Dim tratta As Integer = trattaAppartenenza(curve.StartStation)
                        Dim arrayDatiT() As String
                        ' Returns 0 when no arc starts and ends within 0.1 of the curve's
                        ' stations, and that skips the correction below.
                        Dim raggio As Double = raggioCurva(curve.StartStation, curve.EndStation)


                        Dim Vp As Double
                        Dim Dmax As Double
                        Dim Rcalc As Double
                        'dati di progetto
                        arrayDatiT = ReadObjectXDATA("Dati" & tratta.ToString).Split(",")
                        ' Written with a decimal point, which Val reads in any culture.
                        Vp = Val(arrayDatiT(0))
                        ' The fields are speed, radius and maximum cant, in that order, separated
                        ' by commas.
                        Rcalc = Val(arrayDatiT(1))
                        Dmax = Val(arrayDatiT(2))

                        ' Below 150 the curve is only checked, never changed, and so is a curve
                        ' with no matching arc.
                        If Vp >= 150.0 And raggio > 0 Then
                            ' A correction is made only when the segment's values differ from the
                            ' alignment-wide ones by more than 0.1.
                            If Abs(Dmax - DmaxP) > 0.1 Or Abs(Rcalc - Rmin) > 0.1 Then
                                For Each tronco In curve.CANTCriticalStations
                                    If tronco.StationType = SuperelevationCriticalStationType.BeginFullCant Or tronco.StationType = SuperelevationCriticalStationType.EndFullCant Then
                                        ' Scales the segment's maximum cant by the ratio of its
                                        ' design radius to the actual radius. Example: Dmax 160,
                                        ' Rcalc 2000 and radius 4000 give 160 * 2000 / 4000 / 1000
                                        ' = 0.08. Only the two full-cant stations are changed.
                                        tronco.AppliedCANT = Dmax * Rcalc / raggio / 1000.0
                                    End If
                                Next
                                ' Set even when the curve has no full-cant stations, so a commit
                                ' can happen with nothing changed.
                                correzioneApplicata = True
                            End If
                        End If
                    Next


                    'come finitura
                    If correzioneApplicata Then acTrans.Commit()
                End Using

                ' The Regen redraws the alignment with the committed cant values.
                If correzioneApplicata = True Then
                    m_Editor.Regen()
                    m_Editor.WriteMessage("Sopraelevazione verificata correttamente dopo correzione")
                    Windows.Forms.MessageBox.Show("Sopraelevazione verificata correttamente dopo correzione", "Verifica Sopraelevazione", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    m_Editor.WriteMessage("Sopraelevazione verificata correttamente")
                    Windows.Forms.MessageBox.Show("Sopraelevazione verificata correttamente", "Verifica Sopraelevazione", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Catch ex As System.SystemException
            m_Editor.WriteMessage("ERRORE: " & ex.Message & vbLf)
        End Try

    End Sub

    ''' <summary>
    ''' Searches the alignment's entities for the circular arc whose start and end stations both lie
    ''' within 0.1 of the given ones, including arcs inside spiral-curve groups, and returns its
    ''' radius, or 0 if there is none.
    ''' </summary>
    Public Function raggioCurva(inizio As Double, fine As Double) As Double
        Dim raggio As Double = 0
        GetCivilObject()

        Using acTrans As Transaction = m_Database.TransactionManager.StartTransaction()
            ' Reopened because the caller's copy may belong to a transaction that has already
            ' ended.
            m_Alignment = CType(acTrans.GetObject(m_Alignment.ObjectId, OpenMode.ForRead), Alignment)
            Dim i
            Try

                For i = 0 To m_Alignment.Entities.Count - 1
                    Dim entity As AlignmentEntity = m_Alignment.Entities.GetEntityByOrder(i)

                    Select Case entity.EntityType
                        Case AlignmentEntityType.Arc
                            Dim arc As AlignmentArc = CType(entity, AlignmentArc)
                            If Abs(arc.StartStation - inizio) < 0.1 And Abs(arc.EndStation - fine) < 0.1 Then
                                raggio = arc.Radius
                                Exit For
                            End If
                        ' Composite entities are searched through their sub-entities, and only the
                        ' arc parts are compared.
                        Case AlignmentEntityType.SpiralCurveSpiral, AlignmentEntityType.SpiralCurve, AlignmentEntityType.CurveSpiral
                            Dim scs As AlignmentCurve = CType(entity, AlignmentCurve)
                            For x As Integer = 0 To entity.SubEntityCount - 1
                                If entity(x).SubEntityType = AlignmentSubEntityType.Arc Then
                                    Dim arcSCS As AlignmentSubEntityArc = CType(entity(x), AlignmentSubEntityArc)
                                    If Abs(arcSCS.StartStation - inizio) < 0.1 And Abs(arcSCS.EndStation - fine) < 0.1 Then
                                        raggio = arcSCS.Radius
                                        ' This Exit For leaves only the sub-entity loop. The scan
                                        ' of the remaining entities goes on, so a later matching
                                        ' arc would replace the radius.
                                        Exit For
                                    End If
                                End If
                            Next
                        Case AlignmentEntityType.SpiralCurveSpiralSpiralCurveSpiral
                            Dim scs As AlignmentSCSSCS = CType(entity, AlignmentSCSSCS)
                            For x As Integer = 0 To entity.SubEntityCount - 1
                                If entity(x).SubEntityType = AlignmentSubEntityType.Arc Then
                                    Dim arcSCS As AlignmentSubEntityArc = CType(entity(x), AlignmentSubEntityArc)
                                    If Abs(arcSCS.StartStation - inizio) < 0.1 And Abs(arcSCS.EndStation - fine) < 0.1 Then
                                        raggio = arcSCS.Radius
                                        Exit For
                                    End If
                                End If
                            Next
                        Case AlignmentEntityType.SpiralCurveSpiralCurveSpiral
                            Dim scs As AlignmentSCSCS = CType(entity, AlignmentSCSCS)
                            For x As Integer = 0 To entity.SubEntityCount - 1
                                If entity(x).SubEntityType = AlignmentSubEntityType.Arc Then
                                    Dim arcSCS As AlignmentSubEntityArc = CType(entity(x), AlignmentSubEntityArc)
                                    If Abs(arcSCS.StartStation - inizio) < 0.1 And Abs(arcSCS.EndStation - fine) < 0.1 Then
                                        raggio = arcSCS.Radius
                                        Exit For
                                    End If
                                End If
                            Next
                        ' Lines have no radius and are passed over.
                        Case AlignmentEntityType.Line
                    End Select

                Next i
            Catch ex As System.Exception
                m_Editor.WriteMessage("ERRORE: " & ex.Message & vbLf)
            End Try
            ' Nothing was changed, so the read-only transaction is discarded.
            acTrans.Abort()
        End Using
        Return raggio
    End Function

    ''' <summary>
    ''' Each design speed covers the stretch from its own station to the next speed's station, and
    ''' the last one runs to the alignment's ending station. Both ends are inclusive, so a station
    ''' on a boundary belongs to the earlier segment. Example: speeds at 0 and 1200 with the end at
    ''' 3000 put station 1500 in the second. A station before the first speed, or any error, returns
    ''' 0.
    ''' </summary>
    Public Function trattaAppartenenza(stazione As Double) As Integer
        Dim tratta As Integer = 0

        Try
            Using acTrans As Transaction = m_Database.TransactionManager.StartTransaction()
                m_Alignment = CType(acTrans.GetObject(m_Alignment.ObjectId, OpenMode.ForRead), Alignment)

                Dim velocita As DesignSpeedCollection = m_Alignment.DesignSpeeds
                For j As Integer = 0 To velocita.Count - 1
                    Dim spd As DesignSpeed = velocita.Item(j)
                    Dim da As Double = spd.Station
                    Dim a As Double
                    If j < velocita.Count - 1 Then
                        a = velocita.Item(j + 1).Station
                    Else
                        a = m_Alignment.EndingStation
                    End If

                    If stazione >= da And stazione <= a Then
                        tratta = spd.SpeedNumber
                        Exit For
                    End If
                Next
                acTrans.Abort()
            End Using
        Catch ex As System.Exception
        End Try

        Return tratta
    End Function

    ''' <summary>
    ''' Returns the text after "nome=" of the first XData string that starts with it. It returns an
    ''' empty string when there is no such entry, no XData for C3DCKFERIT, or an error.
    ''' </summary>
    Public Function ReadObjectXDATA(nome As String) As String
        Dim valore As String = ""
        Try

            Dim rb As ResultBuffer
            ' Read in a transaction of its own, since the caller's one may have ended.
            Using acTrans As Transaction = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction
                rb = CType(acTrans.GetObject(m_Alignment.ObjectId, OpenMode.ForRead), Alignment).GetXDataForApplication("C3DCKFERIT")
            End Using
            ' The first value is the 1001 application name. It never starts with a name followed
            ' by "=", so it is passed over.
            If Not (rb Is Nothing) Then
                Dim rbArray As TypedValue() = rb.AsArray()
                Dim tvs As ResultBufferEnumerator = rb.GetEnumerator
                Dim tv = tvs.MoveNext
                While (tv)
                    If tvs.Current.Value.ToString.StartsWith(nome & "=") Then
                        ' Replace removes every occurrence of the prefix, not only the leading
                        ' one.
                        valore = tvs.Current.Value.ToString.Replace(nome & "=", "")
                        Exit While
                    End If
                    tv = tvs.MoveNext
                End While
            End If
        Catch ex As System.Exception

        End Try
        Return valore
    End Function

    ''' <summary>
    ''' Adds or updates one name=value entry in the alignment's C3DCKFERIT XData and returns True
    ''' only after the commit succeeds. Example: with the entry "Rmin=2000" already stored, writing
    ''' Dmax 160 appends "Dmax=160", while writing Rmin 2500 replaces the old entry in place.
    ''' </summary>
    Public Function WriteObjectXDATA(nome As String, val As String) As Boolean
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = acDoc.Editor
        Dim acCurDb As Database = acDoc.Database

        Dim valoreWritten As Boolean = False
        Try
            Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
                Dim acRegAppTbl As RegAppTable
                acRegAppTbl = TryCast(acTrans.GetObject(m_Database.RegAppTableId, OpenMode.ForWrite), RegAppTable)

                ' XData can only be attached under a registered application name, so the name is
                ' added to the table on first use.
                If Not acRegAppTbl.Has("C3DCKFERIT") Then
                    Dim acRegAppTblRec As New RegAppTableRecord
                    acRegAppTblRec.Name = "C3DCKFERIT"
                    acRegAppTbl.Add(acRegAppTblRec)
                    acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                End If

                m_Alignment = CType(acTrans.GetObject(m_Alignment.ObjectId, OpenMode.ForWrite), Alignment)
                Dim valoreIsWritten As Boolean = False
                Dim tbtr As New List(Of TypedValue)
                Dim rb As ResultBuffer = m_Alignment.GetXDataForApplication("C3DCKFERIT")
                If rb IsNot Nothing Then
                    Dim tvs As ResultBufferEnumerator = rb.GetEnumerator
                    Dim tvv As TypedValue
                    While (tvs.MoveNext)
                        tvv = tvs.Current
                        ' Every entry with this name is replaced, which keeps the order of the
                        ' other entries.
                        If tvv.Value.ToString.StartsWith(nome & "=") Then
                            tbtr.Add(New TypedValue(1000, nome & "=" & val))
                            valoreIsWritten = True
                        Else
                            tbtr.Add(tvv)
                        End If
                    End While
                Else
                    ' A buffer that starts fresh must open with the 1001 application name, or
                    ' AutoCAD cannot assign the data.
                    tbtr.Add(New TypedValue(1001, "C3DCKFERIT"))
                End If
                If Not valoreIsWritten Then
                    tbtr.Add(New TypedValue(1000, nome & "=" & val))
                End If
                ' Assigning XData replaces only the data of the application named in the buffer,
                ' so entries that belong to other applications stay as they are.
                m_Alignment.XData = New ResultBuffer(tbtr.ToArray)

                acTrans.Commit()
            End Using
            valoreWritten = True
        Catch ex As System.Exception
        End Try
        Return valoreWritten
    End Function

    ''' <summary>
    ''' Removes every C3DCKFERIT entry that starts with "nome=" and returns True only if one was
    ''' found. With no match the transaction is never committed, so a newly registered application
    ''' name is also discarded.
    ''' </summary>
    Public Function DeleteObjectXDATA(nome As String) As Boolean
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = acDoc.Editor
        Dim acCurDb As Database = acDoc.Database

        Dim valoreDeleted As Boolean = False
        Try
            Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
                Dim acRegAppTbl As RegAppTable
                acRegAppTbl = TryCast(acTrans.GetObject(m_Database.RegAppTableId, OpenMode.ForWrite), RegAppTable)

                If Not acRegAppTbl.Has("C3DCKFERIT") Then
                    Dim acRegAppTblRec As New RegAppTableRecord
                    acRegAppTblRec.Name = "C3DCKFERIT"
                    acRegAppTbl.Add(acRegAppTblRec)
                    acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                End If

                m_Alignment = CType(acTrans.GetObject(m_Alignment.ObjectId, OpenMode.ForWrite), Alignment)

                Dim tbtr As New List(Of TypedValue)
                Dim rb As ResultBuffer = m_Alignment.GetXDataForApplication("C3DCKFERIT")
                If rb IsNot Nothing Then
                    Dim tvs As ResultBufferEnumerator = rb.GetEnumerator
                    Dim tvv As TypedValue
                    While (tvs.MoveNext)
                        tvv = tvs.Current
                        If tvv.Value.ToString.StartsWith(nome & "=") Then
                            valoreDeleted = True
                        Else
                            tbtr.Add(tvv)
                        End If
                    End While
                End If

                If valoreDeleted Then
                    ' The rebuilt buffer still holds the 1001 application name even when no
                    ' entries remain.
                    m_Alignment.XData = New ResultBuffer(tbtr.ToArray)
                    acTrans.Commit()
                End If
            End Using
        Catch ex As System.Exception
        End Try
        Return valoreDeleted
    End Function
    Private Sub ScriviMsgRigaComando(ByVal msg As String)
        Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = _
      Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor
        ' Writes to the active document's command line under a document lock. The leading vbCrLf
        ' starts the message on its own line.
        Using acDocLock As DocumentLock = doc.LockDocument()
            ed.WriteMessage(vbCrLf & msg)
        End Using
    End Sub

    ''' <summary>
    ''' Formats a station in metres as km+mmm.cc. The value is rounded to the centimetre before it
    ''' is split, so p 999.996 becomes 1000.00 and gives "1+000.00".
    ''' </summary>
    Public Function ScriviProgressiva(ByVal p As Double) As String
        'progressiva al metro e non al centimetro
        Dim ProgressivaKm As Double = Math.Round(p, 2) / 1000
        ' The metres past the kilometre, rounded to the centimetre, as five digits. Example: p 2500
        ' gives "50000", then "2+500.00". p 3000 gives "3+000.00", p -50 gives "-0+050.00".
        Dim decimale As String = Math.Abs(Math.Round(p, 2) - Math.Truncate(ProgressivaKm) * 1000).ToString("000.00", Globalization.CultureInfo.InvariantCulture).Replace(".", "")

        ' The digits are built from absolute values, so the minus sign for negative stations is
        ' added here.
        If p >= 0 Then
            Return (Convert.ToString(Math.Abs(Math.Truncate(ProgressivaKm))) & "+" & decimale.Substring(0, 3) + "." + decimale.Substring(3, 2))
        Else
            Return ("-" & Convert.ToString(Math.Abs(Math.Truncate(ProgressivaKm))) & "+" & decimale.Substring(0, 3) + "." + decimale.Substring(3, 2))
        End If
    End Function

    ''' <summary>
    ''' Returns True if the palette set already held palettes. In that case only the result tree is
    ''' cleared. Otherwise the icon list, the palette set layout and the single "Verifica Normativa"
    ''' palette are created.
    ''' </summary>
    Public Function FormRisultatiAnalisi_Prepara() As Boolean

        Dim previouslyOpened As Boolean = False

        'se è già aperto (casistica implausibile... ma comunque lasciata essendo innocua)
        If m_PaletteSet_ProfileCheck.Count > 0 Then
            previouslyOpened = True
        End If

        'CASO PALETTE CHIUSA
        If Not previouslyOpened Then
            ' This runs only while the palette set is empty, so the palette is added once and the
            ' icons are not loaded again.
            myPalette.MinimumSize = New Size(FormRisultatiAnalisiSizeX, FormRisultatiAnalisiSizeY)

            myImages = New ImageList
            myImages.Images.Add("DOC", GetIcon("doc.ico"))
            myImages.Images.Add("STOP", GetIcon("NO.ico"))
            myImages.Images.Add("OK", GetIcon("OK.ico"))
            myImages.Images.Add("BOOK", GetIcon("book.ico"))
            myImages.Images.Add("BUG", GetIcon("bug_error.ico"))
            myImages.Images.Add("FOLDER", GetIcon("folder.ico"))
            myImages.Images.Add("BUBBLE", GetIcon("fumetto.ico"))
            myImages.Images.Add("LENS", GetIcon("lente.ico"))
            myImages.Images.Add("PIN_BK", GetIcon("pin_black.ico"))
            myImages.Images.Add("PIN_BL", GetIcon("pin_blue.ico"))
            myImages.Images.Add("PIN_GR", GetIcon("pin_green.ico"))
            myImages.Images.Add("PIN_YE", GetIcon("pin_yellow.ico"))
            myImages.Images.Add("RED_WARNING", GetIcon("red_warning.ico"))
            myImages.Images.Add("WARNING", GetIcon("warning.ico"))
            myImages.Images.Add("BLUE_WARNING", GetIcon("blue_warning.ico"))
            myImages.Images.Add("GREEN_WARNING", GetIcon("green_warning.ico"))
            ' Tree nodes can point to these icons by the string keys given above.
            myPalette.TreeViewRisultati.ImageList = myImages

            m_PaletteSet_ProfileCheck.Icon = GetIcon("italia.ico")
            m_PaletteSet_ProfileCheck.Dock = DockSides.None
            m_PaletteSet_ProfileCheck.DockEnabled = DockSides.Left Or DockSides.Right Or DockSides.None
            m_PaletteSet_ProfileCheck.Size = New Size(600, 550)
            m_PaletteSet_ProfileCheck.Style = PaletteSetStyles.ShowPropertiesMenu + PaletteSetStyles.Snappable + PaletteSetStyles.ShowCloseButton
            m_PaletteSet_ProfileCheck.Opacity = 100
            m_PaletteSet_ProfileCheck.MinimumSize = New Size(FormRisultatiAnalisiSizeX, FormRisultatiAnalisiSizeY)

            m_PaletteSet_ProfileCheck.Add("Verifica Normativa", myPalette)
        Else
            ' è previamente aperto
            myPalette.TreeViewRisultati.Nodes.Clear()
        End If
        ' Requires m_Alignment to be set, since its name is shown in the palette.
        myPalette.TextBoxNomeTracciato.Text = m_Alignment.Name

        Return previouslyOpened

    End Function

End Class
