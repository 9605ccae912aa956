' Checks the selected Civil 3D alignment against a design standard and shows the results in a
' palette. verifica maps the calculation type (S, R or C) to a criteria code and stops unless the
' alignment's criteria file name contains that code. It then reads each road type's speed/radius
' pair from that XML file into a modal form, pre-filled from the alignment's XDATA. After the user
' confirms, it walks the alignment's entities in order. Each line, arc and spiral, and each part
' of a compound element, goes to the matching Verifica_* routine with the report writer, the
' palette tree's nodes and a new datiEnt record, and every record is added to m_listaDati.
' m_Alignment, m_ReportFileName, m_listaDati, m_RMax, m_DistAsseCiglio and m_ProfiloVel are all
' set before the walk begins, and leggeXMLRMax supplies m_RMax from the same criteria file.
#Region "Namespaces"


Imports System.CodeDom
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Geometry
Imports System.Security
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Math
Imports Autodesk.AutoCAD.Colors
Imports System.Diagnostics.CodeAnalysis
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Net
Imports Autodesk.AutoCAD.EditorInput

#End Region

Partial Public Class VerificaNormativa
    Implements IExtensionApplication

#Region "Verifica normativa"


    ''' <summary>
    ''' Runs in a fixed order: criteria check, report file, palette preparation, XML and XDATA into
    ''' the form, modal dialog, entity walk, palette fill. Each stage that fails shows a message box
    ''' and leaves the method. The exits after the report file is opened close it first, and leaving
    ''' the Using block disposes the transaction. tipoCalcolo is compared as an exact,
    ''' case-sensitive string, so "s" matches none of the three branches.
    ''' </summary>
    Public Sub verifica(tipoCalcolo As String) ' S=Strade - R=Intersezioni - C=Piste Ciclabili
        ' Everything below needs an alignment already chosen into m_Alignment; without one only
        ' the final message box is shown.
        If m_Alignment IsNot Nothing Then

            ' Il tracciato corrente è un Diagramma delle velocità?
            GetCivilObject()

            ' Determino qual'è il tipo di Tracciato Corrente
            Dim l_codiceParametri As String = ""
            ' The code chosen here is searched for inside the upper-cased criteria file name. The
            ' codes are therefore written in upper case, and any file whose name contains the code
            ' passes, whatever its version suffix.
            If tipoCalcolo = "S" Then
                l_codiceParametri = "IT_DM-STRADE_05.11.2001"
            ElseIf tipoCalcolo = "R" Then
                l_codiceParametri = "IT_DM-INTERSEZIONI_2006"
            ElseIf tipoCalcolo = "C" Then
                l_codiceParametri = "IT_DM-CICLABILI_30.11.1999"
            End If

            ' Controlla che sia selezionato il file corretto nella proprietà 'CriteriaFileName'
            If Not m_Alignment.CriteriaFileName.ToUpper.Contains(l_codiceParametri) Then
                ' The message names the expected code and the current file name, and the method
                ' returns before any transaction or report file exists, so nothing needs closing
                ' on this path.
                MsgBox("ERRORE: per la verifica della normativa si deve assegnare al tracciato un file di parametri " & l_codiceParametri & "-(v.*).XML" & vbCrLf & "[" & m_Alignment.CriteriaFileName & "]", MsgBoxStyle.Critical, "Verifica normativa")
                Exit Sub
            End If

            ' The transaction is only used to open objects for reading. It is aborted at the end
            ' of a complete run, so nothing done inside it is committed to the drawing.
            Using l_Trans As Transaction = m_Database.TransactionManager.StartTransaction

                ' Nel caso ci fossero modifiche al tracciato salvarle
                m_Alignment = l_Trans.GetObject(m_Alignment.ObjectId, OpenMode.ForRead)

                ' Inizializzo il file di scrittura delle grandezze
                m_ReportFileName = System.IO.Path.GetTempPath() & "Verifica_Normativa.txt"

                ' sw is shared by every report line in this method and by each Verifica_* routine
                ' it calls, and each exit path from here on closes it.
                Dim sw As StreamWriter

                Try
                    ' A StreamWriter built from a path alone creates the file or overwrites it, so
                    ' each run replaces the previous report in the temp folder.
                    sw = New StreamWriter(m_ReportFileName)
                Catch ex As System.Exception
                    ' Returning here leaves the Using block, which disposes the transaction
                    ' without committing.
                    MsgBox("ERRORE: non riesco a creare il file di output '" & m_ReportFileName & "'", MsgBoxStyle.Critical, "Verifica normativa")
                    Exit Sub
                End Try

                ' Creo la palette solo se è nuova palette, altrimenti lavoro sulla palette già aperta
                FormRisultatiAnalisi_Prepara()

                ' Di seguito definisco i parametri iniziali delle velocità da inserire nella Combo
                Dim myForm As FormTipodiStrada = New FormTipodiStrada()

                ' The form is reset before it is filled, so the combo and speed lists hold only
                ' the road types read from the current criteria file.
                myForm.FormReset()
                myForm.tema = m_tema

                ' Prendo le informazioni del tracciato corrente dal file di parametri associato
                Try
                    ' Leggi l'XML
                    Dim doc As New XmlDocument()
                    ' Every failure inside this Try is handled by the catch at the end of the XML
                    ' section, which shows the message, closes the report and returns. That covers
                    ' a missing file, malformed XML, a table without a name attribute and a speed
                    ' or radius that does not parse.
                    doc.Load(m_Alignment.CriteriaFileName)

                    ' Leggi la tabella dei raggi minimi
                    Dim minRadTable As XmlNodeList = doc.GetElementsByTagName("MinimumRadiusTable")

                    Dim tablename() As String
                    ' minSpeedRad holds one column per road type, and the four indexes below name
                    ' its rows. Rows 0 and 1 are the lower speed and its radius, and rows 2 and 3
                    ' are the higher speed and its radius.
                    Dim minSpeedRad(,) As Double

                    ' Indici da utilizzare per la matrice Speed/Radius
                    Dim i_minspeed As Integer = 0
                    ' The pairing of indexes 0/1 and 2/3 matches the j*2 layout used when reading,
                    ' so the first XML entry fills rows 0 and 1 and the second fills rows 2 and 3.
                    Dim i_maxspeed As Integer = 2
                    Dim i_minradius As Integer = 1
                    Dim i_maxradius As Integer = 3

                    ' Prendo le velocità/raggi dell'XML
                    ReDim minSpeedRad(4, minRadTable.Count)
                    ' ReDim with upper bounds makes both arrays one element longer than the table
                    ' count, and the speed/radius matrix has rows 0 to 4. Only rows 0 to 3 and
                    ' columns up to Count - 1 are written below.
                    ReDim tablename(minRadTable.Count)

                    ' Scorro tutti gli elementi della tavola
                    For i = 0 To minRadTable.Count - 1

                        ' Tiene il nome
                        tablename(i) = minRadTable(i).Attributes("name").InnerText

                        ' Inserisce il nome nella Combo dei tipi di strada della form
                        myForm.FormPopulateCombo(tablename(i))

                        ' Scorro l'elemento
                        If minRadTable(i).HasChildNodes Then

                            ' Verifiche per ChildNodes
                            If minRadTable(i).ChildNodes.Count > 2 Then
                                ' Only ChildNodes(0) and ChildNodes(1) are read. Every child node
                                ' counts here, including an XML comment, so the speed/radius
                                ' entries must be the table's first two children.
                                MsgBox("ATTENZIONE: solo i primi due valori di velocità/raggio verranno considerati dal file XML per il tipo di strada '" & tablename(i) & "'", MsgBoxStyle.Exclamation, "Verifica normativa")
                            ElseIf minRadTable(i).ChildNodes.Count < 2 Then
                                ' HasChildNodes already guarantees at least one child, so this
                                ' branch means exactly one entry. The method then returns through
                                ' Exit Sub inside the Try.
                                MsgBox("ERRORE: sono necessari due valori di velocità (MAX/MIN) nel file XML per il tipo di strada '" & tablename(i) & "'", MsgBoxStyle.Exclamation, "Verifica normativa")
                                Exit Sub
                            End If

                            'Lettura dati velocità/raggi
                            For j = 0 To 1
                                minSpeedRad(j * 2 + 0, i) = Convert.ToDouble(minRadTable(i).ChildNodes(j).Attributes("speed").InnerText)
                                minSpeedRad(j * 2 + 1, i) = Convert.ToDouble(minRadTable(i).ChildNodes(j).Attributes("radius").InnerText)
                            Next

                            ' Rimetto in ordine le velocità minime/massime
                            If minSpeedRad(i_minspeed, i) > minSpeedRad(i_maxspeed, i) Then
                                ' The two pairs are swapped so that rows 0 and 1 always hold the
                                ' lower speed. For example, entries (speed 80, radius 240) and
                                ' (speed 40, radius 45) first fill rows 0 to 3 with 80, 240, 40,
                                ' 45. Since 80 > 40, the rows become 40, 45, 80, 240, and each
                                ' radius stays with its own speed.
                                Dim l_temp As Double
                                l_temp = minSpeedRad(i_minspeed, i)
                                minSpeedRad(i_minspeed, i) = minSpeedRad(i_maxspeed, i)
                                minSpeedRad(i_maxspeed, i) = l_temp
                                l_temp = minSpeedRad(i_minradius, i)
                                minSpeedRad(i_minradius, i) = minSpeedRad(i_maxradius, i)
                                minSpeedRad(i_maxradius, i) = l_temp
                            End If

                            ' Inserisce i valori della velocità
                            myForm.FormPopulateSpeedRadius(minSpeedRad(i_minspeed, i), minSpeedRad(i_minradius, i), minSpeedRad(i_maxspeed, i), minSpeedRad(i_maxradius, i))
                        End If
                    Next

                    ' Azzero tipo e velocità come default
                    myForm.FormSetSpeed("")
                    ' Both fields are cleared after the lists are filled, so the form starts with
                    ' no choice unless the XDATA below supplies one.
                    myForm.FormSetType("")

                    ' Cerco le informazioni nell'XDATA del tracciato
                    Dim l_data As ResultBuffer = m_Alignment.GetXDataForApplication("C3DCKIT")

                    ' GetXDataForApplication returns Nothing when the alignment carries no XDATA
                    ' under that application name. The form then keeps the empty type and speed.
                    If l_data IsNot Nothing Then

                        Try
                            ' Only ASCII string items are examined. The leading
                            ' registered-application name has a different DXF code, so the filter
                            ' skips it.
                            For Each item As TypedValue In l_data.AsArray
                                If item.TypeCode = DxfCode.ExtendedDataAsciiString Then
                                    ' Assegnare a Input_tipo_strada il val
                                    If item.Value.ToString.StartsWith("T=") Then
                                        ' The text after the two-character prefix is trimmed, so
                                        ' "V= 90 " sets the speed to "90". A later item with the
                                        ' same prefix overrides an earlier one.
                                        myForm.FormSetType(item.Value.ToString.Substring(2).Trim)
                                    ElseIf item.Value.ToString.StartsWith("V=") Then
                                        myForm.FormSetSpeed(item.Value.ToString.Substring(2).Trim)
                                    Else
                                        ' An unexpected string only warns, and the loop carries on
                                        ' with the remaining items.
                                        MsgBox("Lettura XDATA - valore non atteso: '" & item.Value.ToString & "'", MsgBoxStyle.Exclamation, "Verifica normativa")
                                    End If
                                End If
                            Next
                        Catch ex As System.Exception
                            ' An exception here stops reading the remaining items, but the outer
                            ' XML step still counts as successful and the form is still shown.
                            MsgBox("Lettura XDATA - " & ex.Message, MsgBoxStyle.Exclamation, "Verifica normativa")
                        End Try

                    End If

                Catch ex As System.Exception
                    ' The report is closed before returning because the writer was opened before
                    ' this Try.
                    MsgBox("Lettura file XML - " & ex.Message, MsgBoxStyle.Critical, "Verifica normativa")

                    ' Close file and save to disk
                    sw.Close()

                    Exit Sub
                End Try

                Try
                    ' Cycle paths and intersections get their own default axis-to-edge distance,
                    ' while roads keep the form's own value. Each type shows only its own picture.
                    ' CStr writes the current culture's decimal separator, which the conversion
                    ' into m_DistAsseCiglio reads back.
                    If tipoCalcolo = "C" Then
                        ' Only cycle paths relabel the width caption. Of the three pictures, each
                        ' type makes exactly one visible, and for any other tipoCalcolo the form
                        ' keeps its designer state.
                        myForm.txtDistAsseCiglio.Text = CStr(2.5)
                        myForm.txtMsgLargStrada.Text = "Larghezza sede ciclabile"
                        myForm.PictureBox1.Visible = False
                        myForm.PictureBox2.Visible = True
                        myForm.PictureBox3.Visible = False
                    ElseIf tipoCalcolo = "S" Then
                        myForm.PictureBox1.Visible = True
                        myForm.PictureBox2.Visible = False
                        myForm.PictureBox3.Visible = False
                    ElseIf tipoCalcolo = "R" Then
                        ' CStr(4.0) gives "4" with no decimal part, which still converts back to 4
                        ' when read into m_DistAsseCiglio.
                        myForm.txtDistAsseCiglio.Text = CStr(4.0)
                        myForm.PictureBox1.Visible = False
                        myForm.PictureBox2.Visible = False
                        myForm.PictureBox3.Visible = True
                    End If

                    ' Form al centro del monitor
                    myForm.DesktopLocation = New System.Drawing.Point((Screen.PrimaryScreen.Bounds.Width - myForm.Width) / 2, (Screen.PrimaryScreen.Bounds.Height - myForm.Height) / 2)

                    ' The location set just above divides with /, which gives a Double that is
                    ' converted to Integer for Point. A 1920-pixel screen and a 601-pixel form
                    ' give 659.5, which rounds to the even 660. ShowModalDialog blocks until the
                    ' form closes, and DialogResult is read afterwards.
                    Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(myForm)

                    ' Controlla se l'utente ha scelto OK o meno, se KO quit
                    If myForm.DialogResult <> DialogResult.OK Then
                        ' Closing the form any way other than OK cancels the run. The report file
                        ' holds nothing yet and is closed before returning.
                        MsgBox("Procedura di analisi annullata", MsgBoxStyle.Exclamation, "Verifica normativa")

                        ' Chiudo il file e salvo su disco
                        sw.Close()

                        Exit Sub
                    End If

                Catch ex As System.Exception
                    ' This catch covers errors while setting up or showing the form.
                    MsgBox("ERRORE - " & ex.Message, MsgBoxStyle.Critical, "Verifica normativa")

                    ' Chiudo il file e salvo su disco
                    sw.Close()

                    Exit Sub
                End Try

                Input_tipo_strada = myForm.ComboTipoStrada.Text
                Input_max_speed = Math.Round(Convert.ToDouble(myForm.TB_speed.Text), 3)
                m_ProfiloVel = myForm.selVel
                m_DistAsseCiglio = myForm.txtDistAsseCiglio.Text

                ' Leggi Raggio Massimo da file xml a seconda del tipo di strada
                m_RMax = leggeXMLRMax(Input_tipo_strada)

                ' Scrittura dati selezionati in XDATA
                If Not WriteObjectXDATA(m_Alignment.Id, Input_tipo_strada, Input_max_speed) Then
                    ' A failure to store the chosen type and speed in XDATA only warns, and the
                    ' analysis carries on.
                    MsgBox("Impossibile salvare le informazioni relative al tipo e velocità del tracciato", MsgBoxStyle.Exclamation, "Verifica normativa")
                End If

                ' Messaggio tipo strada
                sw.WriteLine("=============================================")
                ' The {0} placeholder is filled by the WriteLine format overload with the selected
                ' road type.
                sw.WriteLine("Selezionato il tipo di strada '{0}'", Input_tipo_strada)
                sw.WriteLine("=============================================")

                ' l_ID holds the zero-based index of the entity being processed, so the error
                ' message in the final catch can name the segment that failed.
                Dim l_ID As Integer = 0
                Try

                    ' Scrivi i dati del tracciato
                    sw.WriteLine()
                    sw.WriteLine("=============================================")
                    ' The header repeats the criteria code chosen for tipoCalcolo, so the report
                    ' states which standard it was checked against.
                    sw.WriteLine("Analisi del tracciato secondo il " & l_codiceParametri)
                    sw.WriteLine("=============================================")
                    sw.WriteLine("Nome del tracciato: " & m_Alignment.Name)
                    sw.WriteLine("=============================================")


                    ' count_ent is the last zero-based index. For an alignment with no entities it
                    ' is -1, and the loop below runs zero times, leaving only the master record.
                    Dim count_ent As Object = m_Alignment.Entities.Count - 1

                    ' Dichiara variabile globale dati in lista da scrivere in XML
                    m_listaDati = New List(Of datiEnt)

                    ' Genero nodo TREE e popolo elemento iniziale
                    Dim nodoMaster As TreeNode
                    ' The root node is added with a text but no key, so it is never found by the
                    ' key lookups the walk makes with Nodes.Find.
                    nodoMaster = myPalette.TreeViewRisultati.Nodes.Add("Dati Tracciato")

                    ' The master record describes the whole alignment. Its pos of "-1" matches the
                    ' root node's Tag and is the value used to find it again after the walk.
                    ' Unlike the element records, it gets no editabili dictionary.
                    Dim de As New datiEnt
                    de.progressive = New Dictionary(Of String, String)
                    de.verifiche = New Dictionary(Of String, List(Of String))

                    Dim l_pos = "-1"
                    nodoMaster.Tag = l_pos
                    IconaNodo(nodoMaster, "DOC")
                    de.pos = l_pos
                    de.tipo = "Tracciato"
                    ' The palette table shows stations formatted by ScriviProgressiva, while the
                    ' report line below writes the raw station values.
                    de.progressive.Add("Iniziale", ScriviProgressiva(m_Alignment.StartingStation))
                    de.progressive.Add("Finale", ScriviProgressiva(m_Alignment.EndingStation))
                    Dim m_Alignment_lunghezza As Double = m_Alignment.Length
                    ' The length is rounded to four decimals and given a metre suffix, so
                    ' 1234.56789 is shown as "1234.5679m".
                    de.progressive.Add("Lunghezza", Math.Round(m_Alignment_lunghezza, 4) & "m")

                    ' Inserisce in lista il nodo master
                    m_listaDati.Add(de)

                    sw.WriteLine()
                    sw.WriteLine("Dati Tracciato: " & m_Alignment.Name & ", da progressiva " & m_Alignment.StartingStation & " a " & m_Alignment.EndingStation & " [Lunghezza=" & Math.Round(m_Alignment_lunghezza, 4) & "m]")

                    ' GetEntityByOrder walks the entities in their order along the alignment, so
                    ' each iteration can look at index + 1 and + 2 as the elements that follow.
                    For l_indice As Object = 0 To count_ent
                        l_ID = l_indice
                        Dim l_ent As AlignmentEntity = m_Alignment.Entities.GetEntityByOrder(l_indice)

                        ' Ricerca della velocità di progetto. Inizialmente nel punto iniziale.
                        Dim l_CV As Autodesk.Civil.DatabaseServices.DesignSpeedCollection = m_Alignment.DesignSpeeds
                        ' Item(0) is the first sub-entity, so this is the station where the
                        ' element starts.
                        Dim l_progIniziale As Double = l_ent.Item(0).StartStation
                        Dim l_VelProgetto As Double
                        ' A failed lookup is ignored. Because l_VelProgetto is declared inside the
                        ' loop without an initializer, it keeps the previous entity's speed, or 0
                        ' on the first entity.
                        Try
                            l_VelProgetto = l_CV.GetDesignSpeed(l_progIniziale).Value
                        Catch
                        End Try

                        ' Per ogni elemento verificare il tipo e chiamare l'handler corretto
                        Select Case l_ent.EntityType
                            ' Every element case creates a new datiEnt with its own dictionaries
                            ' before calling its routine, so no two records share a dictionary.
                            Case Autodesk.Civil.DatabaseServices.AlignmentEntityType.Line
                                Dim rettifilo As AlignmentLine = l_ent
                                de = New datiEnt
                                de.progressive = New Dictionary(Of String, String)
                                de.verifiche = New Dictionary(Of String, List(Of String))
                                de.editabili = New Dictionary(Of String, String)
                                ' Ricerca della massima velocità del rettifilo (che corrisponde a quella del punto inizialle)
                                Try
                                    ' The value from calcolaVelMax over the line's station range
                                    ' replaces the start-point speed. If the call throws, the
                                    ' start-point speed stays.
                                    l_VelProgetto = calcolaVelMax(rettifilo.StartStation, rettifilo.EndStation)
                                Catch
                                End Try
                                Dim V_op As Double = l_VelProgetto

                                ' A plain line gets an empty suffix. The routine also receives the
                                ' last index and tipoCalcolo, and it is called for every
                                ' calculation type.
                                Verifica_Rettifilo(l_indice, "", rettifilo, V_op, myPalette.TreeViewRisultati.Nodes, sw, de, count_ent, tipoCalcolo)

                                ' Inserisce in lista il nodo master
                                m_listaDati.Add(de)

                            Case Autodesk.Civil.DatabaseServices.AlignmentEntityType.Arc
                                Dim arco As AlignmentArc = l_ent
                                de = New datiEnt
                                de.progressive = New Dictionary(Of String, String)
                                de.verifiche = New Dictionary(Of String, List(Of String))
                                de.editabili = New Dictionary(Of String, String)

                                ' Verifica_Curva returns the node that later checks attach to,
                                ' while the cycle-path routine returns nothing and leaves
                                ' nodoMaster unchanged.
                                If tipoCalcolo <> "C" Then
                                    nodoMaster = Verifica_Curva(l_indice, arco, myPalette.TreeViewRisultati.Nodes, sw, l_VelProgetto, de, tipoCalcolo)
                                Else
                                    Verifica_Curva_ciclo(l_indice, arco, myPalette.TreeViewRisultati.Nodes, sw, l_VelProgetto, de, m_DistAsseCiglio)
                                End If

                                'Inserisce in lista il nodo master
                                m_listaDati.Add(de)

                            Case Autodesk.Civil.DatabaseServices.AlignmentEntityType.Spiral
                                ' Cycle-path checks skip single spirals entirely, so no record is
                                ' added for them.
                                If tipoCalcolo <> "C" Then
                                    ' Individua l'estensione delle clotoidi che avranno ugual raggio alla fine/inizio della curva
                                    Dim l_Ape As Double = -1
                                    de = New datiEnt
                                    de.progressive = New Dictionary(Of String, String)
                                    de.verifiche = New Dictionary(Of String, List(Of String))
                                    de.editabili = New Dictionary(Of String, String)

                                    ' Calcolo la velcità massima dell'elemento
                                    Dim V_op As Double = l_VelProgetto

                                    ' The cast to AlignmentSpiral throws for an element that is
                                    ' not one. That failure, or any exception raised by the calls
                                    ' after it, moves to the catch, which treats the element as an
                                    ' AlignmentSCS instead.
                                    Try
                                        Dim l_clot As AlignmentSpiral = l_ent
                                        l_Ape = l_clot.A
                                        ' .A in 3D = AlignmentSpiral => autocad.spirals.spiral
                                        If l_clot.SpiralDefinition = SpiralType.Clothoid Then
                                            ' Verifico la clotoide
                                            nodoMaster = Verifica_Clotoide(l_indice, "", l_clot, myPalette.TreeViewRisultati.Nodes, sw, V_op, de)
                                        Else
                                            Not_A_Clothoid(l_indice, "", l_clot, myPalette.TreeViewRisultati.Nodes, sw, de)
                                        End If

                                    Catch ex As System.Exception
                                        ' Verifico la clotoide
                                        Dim l_scs As AlignmentSCS = l_ent

                                        ' Prendo la subentity Clothoid
                                        Dim l_clot1 As AlignmentSubEntitySpiral
                                        Try
                                            ' The entering spiral is tried first. If reading it
                                            ' throws, the exiting spiral is used, and its A then
                                            ' stands for this element in the checks below.
                                            l_clot1 = l_scs.SpiralIn
                                        Catch ex2 As System.Exception
                                            l_clot1 = l_scs.SpiralOut
                                        End Try

                                        l_Ape = l_clot1.A

                                        ' Ricerca della massima velocità dell'arco (che potrebbe essere diversa alla progressiva iniziale)
                                        Try
                                            l_VelProgetto = calcolaVelMax(l_scs.StartStation, l_scs.EndStation)
                                        Catch
                                        End Try
                                        V_op = l_VelProgetto

                                        ' In this branch Verifica_Clotoide is called with speed
                                        ' before nodes, while the first branch passes the speed
                                        ' last, so each uses a different overload.
                                        If l_clot1.SpiralDefinition = SpiralType.Clothoid Then
                                            ' Verifico la clotoide
                                            nodoMaster = Verifica_Clotoide(l_indice, ".1", l_clot1, V_op, myPalette.TreeViewRisultati.Nodes, sw, de)
                                        Else
                                            Not_A_Clothoid(l_indice, ".1", l_clot1, myPalette.TreeViewRisultati.Nodes, sw, de)
                                        End If

                                    End Try

                                    'Verifica la clotoide entrante se coincide con quella uscente della curva precedente, se CICLO non esiste
                                    Dim ent_next As AlignmentEntity = Nothing
                                    ' The next element is only examined when one exists, has at
                                    ' least one sub-entity, is of one of the listed types, and
                                    ' already has a top-level tree node whose key equals l_indice
                                    ' + 1 as text. Nodes.Find with False does not search child
                                    ' nodes.
                                    If l_indice + 1 < m_Alignment.Entities.Count Then
                                        ent_next = m_Alignment.Entities.GetEntityByOrder(l_indice + 1)
                                        If (ent_next.EntityType = AlignmentEntityType.Spiral Or ent_next.EntityType = AlignmentEntityType.SpiralCurveSpiral Or ent_next.EntityType = AlignmentEntityType.SpiralLineSpiral Or ent_next.EntityType = AlignmentEntityType.SpiralCurve Or ent_next.EntityType = AlignmentEntityType.Arc) And ent_next.SubEntityCount > 0 Then
                                            If myPalette.TreeViewRisultati.Nodes.Find(l_indice + 1, False).Length() >= 1 Then
                                                Select Case ent_next.EntityType
                                                    ' A following spiral, or a shape that begins with
                                                    ' its entering spiral, holds that spiral at Item(0).
                                                    Case AlignmentEntityType.Spiral, AlignmentEntityType.SpiralCurveSpiral, AlignmentEntityType.SpiralLineSpiral, AlignmentEntityType.SpiralCurve
                                                        ' The A of this spiral and the A of the following
                                                        ' spiral are handed to Check_Uso_Clotoidi, together
                                                        ' with the node returned by the last
                                                        ' Verifica_Clotoide call, the report writer and the
                                                        ' record.
                                                        Dim ent_subent As AlignmentSubEntitySpiral = ent_next.Item(0)
                                                        Check_Uso_Clotoidi(nodoMaster, l_Ape, ent_subent.A, sw, de)
                                                    Case AlignmentEntityType.SpiralSpiralCurve
                                                        Dim ent_subent As AlignmentSubEntitySpiral = ent_next.Item(0)
                                                        Check_Uso_Clotoidi(nodoMaster, l_Ape, ent_subent.A, sw, de)
                                                    Case CType(281, AlignmentEntityType)
                                                        Dim ent_subent As AlignmentSubEntitySpiral = ent_next.Item(1)
                                                        Check_Uso_Clotoidi(nodoMaster, l_Ape, ent_subent.A, sw, de)
                                                    Case AlignmentEntityType.Arc
                                                        ' When the next element is a plain arc, the spiral
                                                        ' that follows it two places ahead is used instead.
                                                        ' For spiral, arc, spiral, the third element's A is
                                                        ' paired with this one.
                                                        If l_indice + 2 < m_Alignment.Entities.Count Then
                                                            Dim ent_next_next As AlignmentEntity = m_Alignment.Entities.GetEntityByOrder(l_indice + 2)
                                                            If ent_next_next.EntityType = AlignmentEntityType.Spiral Then
                                                                Dim ent_subsubent As AlignmentSubEntitySpiral = ent_next_next.Item(0)
                                                                Check_Uso_Clotoidi(nodoMaster, l_Ape, ent_subsubent.A, sw, de)
                                                            ElseIf ent_next_next.EntityType = AlignmentEntityType.SpiralCurveSpiral Or ent_next_next.EntityType = AlignmentEntityType.SpiralLineSpiral Or ent_next_next.EntityType = AlignmentEntityType.SpiralCurve Or ent_next_next.EntityType = AlignmentEntityType.SpiralSpiral Then
                                                                Dim ent_subsubent As AlignmentSubEntitySpiral = ent_next_next.Item(0)
                                                                Check_Uso_Clotoidi(nodoMaster, l_Ape, ent_subsubent.A, sw, de)
                                                            ElseIf ent_next_next.EntityType = AlignmentEntityType.CurveSpiral Or ent_next_next.EntityType = AlignmentEntityType.CurveSpiralSpiral Then
                                                                ' Shapes that start with a curve hold their first
                                                                ' spiral at Item(1), after the arc at Item(0).
                                                                Dim ent_subsubent As AlignmentSubEntitySpiral = ent_next_next.Item(1)
                                                                Check_Uso_Clotoidi(nodoMaster, l_Ape, ent_subsubent.A, sw, de)
                                                            End If
                                                        End If
                                                    Case Else
                                                End Select
                                            End If
                                        End If
                                    End If

                                    ' Inserisce in lista il nodo master
                                    m_listaDati.Add(de)
                                End If


                            ' The three shapes share AlignmentSCS. Their parts get suffixes .1, .2
                            ' and so on in order along the element: SpiralCurveSpiral gives .1
                            ' spiral, .2 curve, .3 spiral, and CurveSpiral gives .1 curve, .2
                            ' spiral.
                            Case Autodesk.Civil.DatabaseServices.AlignmentEntityType.SpiralCurveSpiral, Autodesk.Civil.DatabaseServices.AlignmentEntityType.SpiralCurve, Autodesk.Civil.DatabaseServices.AlignmentEntityType.CurveSpiral
                                Dim scs As AlignmentSCS = l_ent
                                Dim l_inext As Integer = 1

                                Try
                                    ' .A in 3D = AlignmentSCS => autocad.spirals.transitionCurve
                                    l_VelProgetto = calcolaVelMax(scs.StartStation, scs.EndStation)
                                Catch
                                End Try
                                Dim V_op As Double = l_VelProgetto

                                ' Clotoide entrante
                                If l_ent.EntityType = AlignmentEntityType.SpiralCurveSpiral Or l_ent.EntityType = AlignmentEntityType.SpiralCurve Then
                                    ' For cycle paths the entering spiral is not checked, but the
                                    ' counter below still advances, so the curve keeps suffix .2
                                    ' in every calculation type.
                                    If tipoCalcolo <> "C" Then

                                        de = New datiEnt
                                        de.progressive = New Dictionary(Of String, String)
                                        de.verifiche = New Dictionary(Of String, List(Of String))
                                        de.editabili = New Dictionary(Of String, String)

                                        If scs.SpiralIn.SpiralDefinition = SpiralType.Clothoid Then
                                            ' Verifico la clotoide
                                            nodoMaster = Verifica_Clotoide(l_indice, "." & l_inext, scs.SpiralIn, V_op, myPalette.TreeViewRisultati.Nodes, sw, de)
                                        Else
                                            Not_A_Clothoid(l_indice, "." & l_inext, scs.SpiralIn, myPalette.TreeViewRisultati.Nodes, sw, de)
                                        End If

                                        ' Inserisce in lista il nodo master
                                        m_listaDati.Add(de)

                                    End If
                                    l_inext += 1
                                End If

                                ' Curva
                                de = New datiEnt
                                de.progressive = New Dictionary(Of String, String)
                                de.verifiche = New Dictionary(Of String, List(Of String))
                                de.editabili = New Dictionary(Of String, String)

                                ' The curve's own station range gives the speed for the curve
                                ' check, which may differ from the value for the whole element.
                                Dim l_arco As AlignmentSubEntityArc = scs.Arc
                                Try
                                    l_VelProgetto = calcolaVelMax(l_arco.StartStation, l_arco.EndStation)
                                Catch
                                End Try
                                V_op = l_VelProgetto

                                If tipoCalcolo <> "C" Then
                                    nodoMaster = Verifica_Curva(l_indice, "." & l_inext, l_arco, myPalette.TreeViewRisultati.Nodes, sw, V_op, de, tipoCalcolo)
                                    If l_ent.EntityType = AlignmentEntityType.SpiralCurveSpiral Then
                                        ' Only the full SpiralCurveSpiral has both spirals, so
                                        ' only then are the entering and exiting A values paired
                                        ' on the curve's node.
                                        Check_Uso_Clotoidi(nodoMaster, scs.SpiralIn.A, scs.SpiralOut.A, sw, de)
                                    End If
                                Else
                                    ' The cycle-path routine receives the axis-to-edge distance
                                    ' chosen in the form instead of tipoCalcolo.
                                    Verifica_Curva_ciclo(l_indice, "." & l_inext, l_arco, myPalette.TreeViewRisultati.Nodes, sw, V_op, de, m_DistAsseCiglio)
                                End If

                                ' Inserisce in lista il nodo master
                                m_listaDati.Add(de)
                                l_inext += 1

                                ' Clotoide uscente
                                If (l_ent.EntityType = AlignmentEntityType.SpiralCurveSpiral Or l_ent.EntityType = AlignmentEntityType.CurveSpiral) AndAlso tipoCalcolo <> "C" Then

                                    de = New datiEnt
                                    de.progressive = New Dictionary(Of String, String)
                                    de.verifiche = New Dictionary(Of String, List(Of String))
                                    de.editabili = New Dictionary(Of String, String)

                                    ' The speed over the exiting spiral's own range is looked up
                                    ' only for a clothoid, and the other routine receives no
                                    ' speed.
                                    If scs.SpiralOut.SpiralDefinition = SpiralType.Clothoid Then
                                        Try
                                            l_VelProgetto = calcolaVelMax(scs.SpiralOut.StartStation, scs.SpiralOut.EndStation)
                                        Catch
                                        End Try
                                        V_op = l_VelProgetto
                                        nodoMaster = Verifica_Clotoide(l_indice, "." & l_inext, scs.SpiralOut, V_op, myPalette.TreeViewRisultati.Nodes, sw, de)
                                    Else
                                        Not_A_Clothoid(l_indice, "." & l_inext, scs.SpiralOut, myPalette.TreeViewRisultati.Nodes, sw, de)
                                    End If

                                    ' Inserisce in lista il nodo master
                                    m_listaDati.Add(de)

                                End If

                            ' The six parts get suffixes in order: .1 first spiral, .2 first
                            ' curve, .3 second spiral, .4 third spiral, .5 second curve, .6 fourth
                            ' spiral. The counter advances even when cycle-path checks skip a
                            ' spiral.
                            Case Autodesk.Civil.DatabaseServices.AlignmentEntityType.SpiralCurveSpiralSpiralCurveSpiral
                                Dim scsscs As AlignmentSCSSCS = l_ent
                                Dim l_inext As Integer = 1

                                Try
                                    l_VelProgetto = calcolaVelMax(scsscs.StartStation, scsscs.EndStation)
                                Catch
                                End Try
                                Dim V_op As Double = l_VelProgetto

                                ' Prima clotoide
                                If tipoCalcolo <> "C" Then
                                    de = New datiEnt
                                    de.progressive = New Dictionary(Of String, String)
                                    de.verifiche = New Dictionary(Of String, List(Of String))
                                    de.editabili = New Dictionary(Of String, String)

                                    If scsscs.Spiral1.SpiralDefinition = SpiralType.Clothoid Then
                                        nodoMaster = Verifica_Clotoide(l_indice, "." & l_inext, scsscs.Spiral1, V_op, myPalette.TreeViewRisultati.Nodes, sw, de)
                                    Else
                                        Not_A_Clothoid(l_indice, "." & l_inext, scsscs.Spiral1, myPalette.TreeViewRisultati.Nodes, sw, de)
                                    End If

                                    m_listaDati.Add(de)
                                End If
                                l_inext += 1

                                ' Prima curva
                                de = New datiEnt
                                de.progressive = New Dictionary(Of String, String)
                                de.verifiche = New Dictionary(Of String, List(Of String))
                                de.editabili = New Dictionary(Of String, String)

                                Dim l_arco As AlignmentSubEntityArc = scsscs.Arc1
                                Try
                                    l_VelProgetto = calcolaVelMax(l_arco.StartStation, l_arco.EndStation)
                                Catch
                                End Try
                                V_op = l_VelProgetto

                                If tipoCalcolo <> "C" Then
                                    nodoMaster = Verifica_Curva(l_indice, "." & l_inext, l_arco, myPalette.TreeViewRisultati.Nodes, sw, V_op, de, tipoCalcolo)
                                    ' The two spirals that surround the first curve are paired on
                                    ' that curve's node.
                                    Check_Uso_Clotoidi(nodoMaster, scsscs.Spiral1.A, scsscs.Spiral2.A, sw, de)
                                Else
                                    Verifica_Curva_ciclo(l_indice, "." & l_inext, l_arco, myPalette.TreeViewRisultati.Nodes, sw, V_op, de, m_DistAsseCiglio)
                                End If

                                m_listaDati.Add(de)
                                l_inext += 1

                                ' Seconda clotoide e verifica del flesso
                                If tipoCalcolo <> "C" Then
                                    de = New datiEnt
                                    de.progressive = New Dictionary(Of String, String)
                                    de.verifiche = New Dictionary(Of String, List(Of String))
                                    de.editabili = New Dictionary(Of String, String)

                                    If scsscs.Spiral2.SpiralDefinition = SpiralType.Clothoid Then
                                        Try
                                            l_VelProgetto = calcolaVelMax(scsscs.Spiral2.StartStation, scsscs.Spiral2.EndStation)
                                        Catch
                                        End Try
                                        V_op = l_VelProgetto
                                        nodoMaster = Verifica_Clotoide(l_indice, "." & l_inext, scsscs.Spiral2, V_op, myPalette.TreeViewRisultati.Nodes, sw, de)
                                    Else
                                        Not_A_Clothoid(l_indice, "." & l_inext, scsscs.Spiral2, myPalette.TreeViewRisultati.Nodes, sw, de)
                                    End If

                                    ' The reverse-curve ratio divides the second spiral's A by the
                                    ' third's. With A values of 200 and 250 the ratio is 0.8,
                                    ' inside 2/3 to 3/2, so it passes. With 300 and 150 it is 2,
                                    ' so it fails.
                                    Dim l_rapportoA As Double = scsscs.Spiral2.A / scsscs.Spiral3.A
                                    If l_rapportoA >= 2 / 3 And l_rapportoA <= 1.5 Then
                                        sw.WriteLine("       > Rapporto parametro A flesso OK (maggiore uguale a 2/3 e minore uguale a 3/2)")
                                        ' Each verifiche entry lists the result, the ratio and the
                                        ' two limits, rounded to three decimals: limits "0.667"
                                        ' and "1.5" in an invariant-style culture. Dictionary.Add
                                        ' throws on a repeated key, so this name must not already
                                        ' be in the record.
                                        de.verifiche.Add("Rapporto parametro A flesso", New List(Of String) From {"OK", CStr(Math.Round(l_rapportoA, 3)), CStr(Math.Round(2 / 3, 3)), CStr(Math.Round(1.5, 3))})
                                    Else
                                        sw.WriteLine("**NO** > Rapporto parametro A flesso non verificato (minore a 2/3 o maggiore a 3/2)")
                                        de.verifiche.Add("Rapporto parametro A flesso", New List(Of String) From {"KO", CStr(Math.Round(l_rapportoA, 3)), CStr(Math.Round(2 / 3, 3)), CStr(Math.Round(1.5, 3))})
                                        ' A failed ratio marks the node returned for the second
                                        ' spiral with the STOP icon.
                                        IconaNodoErrore(nodoMaster, "STOP")
                                    End If

                                    ' The second and third spirals, which meet at the reversal,
                                    ' are paired on the second spiral's node.
                                    Check_Uso_Clotoidi(nodoMaster, scsscs.Spiral2.A, scsscs.Spiral3.A, sw, de)
                                    m_listaDati.Add(de)
                                End If
                                l_inext += 1

                                ' Terza clotoide
                                If tipoCalcolo <> "C" Then
                                    de = New datiEnt
                                    de.progressive = New Dictionary(Of String, String)
                                    de.verifiche = New Dictionary(Of String, List(Of String))
                                    de.editabili = New Dictionary(Of String, String)

                                    If scsscs.Spiral3.SpiralDefinition = SpiralType.Clothoid Then
                                        ' The third spiral is checked with V_op as the second
                                        ' spiral left it, since no speed is looked up over its own
                                        ' range.
                                        nodoMaster = Verifica_Clotoide(l_indice, "." & l_inext, scsscs.Spiral3, V_op, myPalette.TreeViewRisultati.Nodes, sw, de)
                                    Else
                                        Not_A_Clothoid(l_indice, "." & l_inext, scsscs.Spiral3, myPalette.TreeViewRisultati.Nodes, sw, de)
                                    End If

                                    m_listaDati.Add(de)
                                End If
                                l_inext += 1

                                ' Seconda curva
                                de = New datiEnt
                                de.progressive = New Dictionary(Of String, String)
                                de.verifiche = New Dictionary(Of String, List(Of String))
                                de.editabili = New Dictionary(Of String, String)

                                l_arco = scsscs.Arc2
                                Try
                                    l_VelProgetto = calcolaVelMax(l_arco.StartStation, l_arco.EndStation)
                                Catch
                                End Try
                                V_op = l_VelProgetto

                                If tipoCalcolo <> "C" Then
                                    nodoMaster = Verifica_Curva(l_indice, "." & l_inext, l_arco, myPalette.TreeViewRisultati.Nodes, sw, V_op, de, tipoCalcolo)
                                    ' The spirals on either side of the second curve are paired on
                                    ' that curve's node.
                                    Check_Uso_Clotoidi(nodoMaster, scsscs.Spiral3.A, scsscs.Spiral4.A, sw, de)
                                Else
                                    Verifica_Curva_ciclo(l_indice, "." & l_inext, l_arco, myPalette.TreeViewRisultati.Nodes, sw, V_op, de, m_DistAsseCiglio)
                                End If

                                m_listaDati.Add(de)
                                l_inext += 1

                                ' Quarta clotoide
                                If tipoCalcolo <> "C" Then
                                    de = New datiEnt
                                    de.progressive = New Dictionary(Of String, String)
                                    de.verifiche = New Dictionary(Of String, List(Of String))
                                    de.editabili = New Dictionary(Of String, String)

                                    If scsscs.Spiral4.SpiralDefinition = SpiralType.Clothoid Then
                                        Try
                                            l_VelProgetto = calcolaVelMax(scsscs.Spiral4.StartStation, scsscs.Spiral4.EndStation)
                                        Catch
                                        End Try
                                        V_op = l_VelProgetto
                                        nodoMaster = Verifica_Clotoide(l_indice, "." & l_inext, scsscs.Spiral4, V_op, myPalette.TreeViewRisultati.Nodes, sw, de)
                                    Else
                                        Not_A_Clothoid(l_indice, "." & l_inext, scsscs.Spiral4, myPalette.TreeViewRisultati.Nodes, sw, de)
                                    End If
                                End If

                                m_listaDati.Add(de)

                            ' Cycle-path checks skip this whole case. For the others, the element
                            ' is read as AlignmentSTS first and as AlignmentSCS if that cast
                            ' throws, and isSTS records which one worked for the middle part.
                            Case Autodesk.Civil.DatabaseServices.AlignmentEntityType.SpiralLineSpiral, Autodesk.Civil.DatabaseServices.AlignmentEntityType.SpiralSpiral

                                ' Verifica ultima clotoide e trova il parametro A per il secondo controllo
                                If tipoCalcolo <> "C" Then

                                    Dim sts As AlignmentSTS = Nothing
                                    Dim scs As AlignmentSCS = Nothing
                                    Dim isSTS As Boolean = True

                                    Dim l_inextelem As Integer
                                    Dim velIniziale As Double
                                    Dim sub_l_clot1 As AlignmentSubEntitySpiral
                                    Dim sub_l_clot2 As AlignmentSubEntitySpiral
                                    Dim V_op As Double

                                    Try
                                        ' Prendo l'elemento come STS
                                        sts = l_ent
                                        sub_l_clot1 = sts.SpiralIn
                                        sub_l_clot2 = sts.SpiralOut
                                        ' The exiting spiral's suffix equals the sub-entity count:
                                        ' a three-part STS gives .1 entering spiral, .2 middle
                                        ' part, .3 exiting spiral.
                                        l_inextelem = sts.SubEntityCount
                                        Try
                                            l_VelProgetto = l_CV.GetDesignSpeed(l_progIniziale).Value
                                        Catch
                                        End Try
                                        velIniziale = l_VelProgetto
                                        isSTS = True
                                    Catch ex As System.Exception
                                        ' Prendo l'elemento come SCS
                                        scs = l_ent
                                        sub_l_clot1 = scs.SpiralIn
                                        sub_l_clot2 = scs.SpiralOut
                                        l_inextelem = scs.SubEntityCount
                                        Try
                                            l_VelProgetto = l_CV.GetDesignSpeed(l_progIniziale).Value
                                        Catch
                                        End Try
                                        velIniziale = l_VelProgetto
                                        isSTS = False
                                    End Try

                                    ' The start-point speed is the default, replaced by the speed
                                    ' over the entering spiral's range when that spiral is a
                                    ' clothoid.
                                    V_op = velIniziale

                                    de = New datiEnt
                                    de.progressive = New Dictionary(Of String, String)
                                    de.verifiche = New Dictionary(Of String, List(Of String))
                                    de.editabili = New Dictionary(Of String, String)

                                    If sub_l_clot1.SpiralDefinition = SpiralType.Clothoid Then

                                        Try    ' Ricerca della massima velocità dell'elemento (che potrebbe essere diversa alla progressiva iniziale)
                                            l_VelProgetto = calcolaVelMax(sub_l_clot1.StartStation, sub_l_clot1.EndStation)
                                        Catch
                                        End Try
                                        V_op = l_VelProgetto

                                        nodoMaster = Verifica_Clotoide(l_indice, ".1", sub_l_clot1, V_op, myPalette.TreeViewRisultati.Nodes, sw, de)
                                        ' Entering and exiting A values are paired on the entering
                                        ' spiral's node, but only when that spiral is a clothoid.
                                        Check_Uso_Clotoidi(nodoMaster, sub_l_clot1.A, sub_l_clot2.A, sw, de)

                                    Else
                                        Not_A_Clothoid(l_indice, ".1", sub_l_clot1, myPalette.TreeViewRisultati.Nodes, sw, de)
                                    End If

                                    ' Inserisce in lista il nodo master
                                    m_listaDati.Add(de)

                                    ' Elemento centrale
                                    de = New datiEnt
                                    de.progressive = New Dictionary(Of String, String)
                                    de.verifiche = New Dictionary(Of String, List(Of String))
                                    de.editabili = New Dictionary(Of String, String)

                                    ' The middle part goes to the routine that fits the cast that
                                    ' succeeded, always with suffix .2.
                                    If isSTS Then
                                        Verifica_sTs2(l_indice, ".2", sts, myPalette.TreeViewRisultati.Nodes, sw, de)
                                    Else
                                        Verifica_sCs(l_indice, ".2", scs, myPalette.TreeViewRisultati.Nodes, sw, de)
                                    End If
                                    m_listaDati.Add(de)

                                    ' Clotoide uscente
                                    de = New datiEnt
                                    de.progressive = New Dictionary(Of String, String)
                                    de.verifiche = New Dictionary(Of String, List(Of String))
                                    de.editabili = New Dictionary(Of String, String)

                                    If sub_l_clot2.SpiralDefinition = SpiralType.Clothoid Then
                                        Try
                                            l_VelProgetto = calcolaVelMax(sub_l_clot2.StartStation, sub_l_clot2.EndStation)
                                        Catch
                                        End Try
                                        V_op = l_VelProgetto
                                        ' A non-clothoid exiting spiral does not update
                                        ' nodoMaster, so the lookahead below then attaches to the
                                        ' node from an earlier element.
                                        nodoMaster = Verifica_Clotoide(l_indice, "." & l_inextelem, sub_l_clot2, V_op, myPalette.TreeViewRisultati.Nodes, sw, de)
                                    Else
                                        Not_A_Clothoid(l_indice, "." & l_inextelem, sub_l_clot2, myPalette.TreeViewRisultati.Nodes, sw, de)
                                    End If

                                    Dim ent_next As AlignmentEntity = Nothing
                                    If l_indice + 1 < m_Alignment.Entities.Count Then
                                        ent_next = m_Alignment.Entities.GetEntityByOrder(l_indice + 1)
                                        ' The same lookahead as in the single-spiral case pairs
                                        ' the exiting spiral's A with the next spiral found one or
                                        ' two elements ahead.
                                        If (ent_next.EntityType = AlignmentEntityType.Spiral Or ent_next.EntityType = AlignmentEntityType.SpiralCurveSpiral Or ent_next.EntityType = AlignmentEntityType.SpiralLineSpiral Or ent_next.EntityType = AlignmentEntityType.SpiralCurve Or ent_next.EntityType = AlignmentEntityType.Arc) And ent_next.SubEntityCount > 0 Then
                                            If myPalette.TreeViewRisultati.Nodes.Find(l_indice + 1, False).Length() >= 1 Then
                                                Select Case ent_next.EntityType
                                                    ' A following spiral, or a shape that begins with
                                                    ' its entering spiral, holds that spiral at Item(0).
                                                    Case AlignmentEntityType.Spiral, AlignmentEntityType.SpiralCurveSpiral, AlignmentEntityType.SpiralLineSpiral, AlignmentEntityType.SpiralCurve
                                                        Dim ent_subent As AlignmentSubEntitySpiral = ent_next.Item(0)
                                                        Check_Uso_Clotoidi(nodoMaster, sub_l_clot2.A, ent_subent.A, sw, de)
                                                    Case AlignmentEntityType.SpiralSpiralCurve
                                                        Dim ent_subent As AlignmentSubEntitySpiral = ent_next.Item(0)
                                                        Check_Uso_Clotoidi(nodoMaster, sub_l_clot2.A, ent_subent.A, sw, de)
                                                    Case CType(281, AlignmentEntityType)
                                                        Dim ent_subent As AlignmentSubEntitySpiral = ent_next.Item(1)
                                                        Check_Uso_Clotoidi(nodoMaster, sub_l_clot2.A, ent_subent.A, sw, de)
                                                    Case AlignmentEntityType.Arc
                                                        If l_indice + 2 < m_Alignment.Entities.Count Then
                                                            Dim ent_next_next As AlignmentEntity = m_Alignment.Entities.GetEntityByOrder(l_indice + 2)
                                                            If ent_next_next.EntityType = AlignmentEntityType.Spiral Then
                                                                Dim ent_subsubent As AlignmentSubEntitySpiral = ent_next_next.Item(0)
                                                                Check_Uso_Clotoidi(nodoMaster, sub_l_clot2.A, ent_subsubent.A, sw, de)
                                                            ElseIf ent_next_next.EntityType = AlignmentEntityType.SpiralCurveSpiral Or ent_next_next.EntityType = AlignmentEntityType.SpiralLineSpiral Or ent_next_next.EntityType = AlignmentEntityType.SpiralCurve Or ent_next_next.EntityType = AlignmentEntityType.SpiralSpiral Then
                                                                Dim ent_subsubent As AlignmentSubEntitySpiral = ent_next_next.Item(0)
                                                                Check_Uso_Clotoidi(nodoMaster, sub_l_clot2.A, ent_subsubent.A, sw, de)
                                                            ElseIf ent_next_next.EntityType = AlignmentEntityType.CurveSpiral Or ent_next_next.EntityType = AlignmentEntityType.CurveSpiralSpiral Then
                                                                Dim ent_subsubent As AlignmentSubEntitySpiral = ent_next_next.Item(1)
                                                                Check_Uso_Clotoidi(nodoMaster, sub_l_clot2.A, ent_subsubent.A, sw, de)
                                                            End If
                                                        End If
                                                    Case Else
                                                End Select
                                            End If
                                        End If
                                    End If

                                    ' Inserisce in lista il nodo master
                                    m_listaDati.Add(de)

                                End If

                            ' The entering spiral is skipped for cycle paths, but the straight
                            ' part is still checked.
                            Case Autodesk.Civil.DatabaseServices.AlignmentEntityType.SpiralLine
                                Dim sts As AlignmentSTS = Nothing
                                Dim scs As AlignmentSCS = Nothing
                                Dim sub_l_clot1 As AlignmentSubEntitySpiral
                                Dim velIniziale As Double

                                ' Prendo l'elemento come STS
                                Dim isSTS As Boolean = True
                                Dim V_op As Double
                                Dim l_rettVerificato As Boolean

                                Try
                                    sts = l_ent
                                    sub_l_clot1 = sts.SpiralIn
                                    Dim l_inextsts As Integer = sts.SubEntityCount
                                    Try
                                        l_VelProgetto = l_CV.GetDesignSpeed(l_progIniziale).Value
                                    Catch
                                    End Try
                                    velIniziale = l_VelProgetto
                                    isSTS = True
                                Catch ex As System.Exception
                                    ' Prendo l'elemento come SCS
                                    scs = l_ent
                                    sub_l_clot1 = scs.SpiralIn
                                    Dim l_inextscs As Integer = scs.SubEntityCount
                                    Try
                                        l_VelProgetto = l_CV.GetDesignSpeed(l_progIniziale).Value
                                    Catch
                                    End Try
                                    velIniziale = l_VelProgetto
                                    isSTS = False
                                End Try

                                ' The start-point speed is used unless a clothoid's own range
                                ' yields a value.
                                V_op = velIniziale

                                ' Verifica ultima clotoide e trova il parametro A per il secondo controllo
                                If tipoCalcolo <> "C" Then

                                    de = New datiEnt
                                    de.progressive = New Dictionary(Of String, String)
                                    de.verifiche = New Dictionary(Of String, List(Of String))
                                    de.editabili = New Dictionary(Of String, String)

                                    If sub_l_clot1.SpiralDefinition = SpiralType.Clothoid Then

                                        Try    ' Ricerca della massima velocità dell'elemento (che potrebbe essere diversa alla progressiva iniziale)
                                            l_VelProgetto = calcolaVelMax(sub_l_clot1.StartStation, sub_l_clot1.EndStation)
                                        Catch
                                        End Try
                                        V_op = l_VelProgetto

                                        nodoMaster = Verifica_Clotoide(l_indice, ".1", sub_l_clot1, V_op, myPalette.TreeViewRisultati.Nodes, sw, de)

                                    Else
                                        Not_A_Clothoid(l_indice, ".1", sub_l_clot1, myPalette.TreeViewRisultati.Nodes, sw, de)
                                    End If

                                    ' Inserisce in lista il nodo master
                                    m_listaDati.Add(de)

                                End If

                                ' Rettifilo
                                de = New datiEnt
                                de.progressive = New Dictionary(Of String, String)
                                de.verifiche = New Dictionary(Of String, List(Of String))
                                de.editabili = New Dictionary(Of String, String)

                                l_rettVerificato = False
                                ' The straight part is checked with an empty suffix, like a
                                ' standalone line. When the cast to STS failed, the middle part is
                                ' checked as a curve with suffix .2 instead.
                                If isSTS Then
                                    Dim l_tangente As AlignmentSubEntityLine = sts.Tangent
                                    Try
                                        l_VelProgetto = calcolaVelMax(l_tangente.StartStation, l_tangente.EndStation)
                                    Catch
                                    End Try
                                    V_op = l_VelProgetto
                                    Verifica_Rettifilo(l_indice, "", l_tangente, V_op, myPalette.TreeViewRisultati.Nodes, sw, de, count_ent, tipoCalcolo)
                                    l_rettVerificato = True
                                Else
                                    Verifica_sCs(l_indice, ".2", scs, myPalette.TreeViewRisultati.Nodes, sw, de)
                                End If

                                ' The straight part's record is kept for every calculation type,
                                ' while the record from the curve check is kept only outside cycle
                                ' paths.
                                If tipoCalcolo <> "C" Or l_rettVerificato Then
                                    m_listaDati.Add(de)
                                End If

                            ' Any other entity type is reported but not checked, and it still gets
                            ' a record so it appears in the palette.
                            Case Else
                                de = New datiEnt
                                de.progressive = New Dictionary(Of String, String)
                                de.verifiche = New Dictionary(Of String, List(Of String))
                                de.editabili = New Dictionary(Of String, String)

                                ' The message carries the runtime type name and the numeric entity
                                ' type, so an unsupported shape can be identified from the report.
                                Dim l_msgTipo As String = " Elemento di tipo non supportato: [" & l_ent.GetType().ToString() & " (" & CInt(l_ent.EntityType) & ")]"
                                sw.WriteLine()
                                sw.WriteLine("ID=" & l_indice + 1 & l_msgTipo)

                                ' Unsupported elements are keyed and tagged with the one-based
                                ' index and get the STOP icon so they stand out in the palette.
                                nodoMaster = myPalette.TreeViewRisultati.Nodes.Add(Convert.ToString(l_indice + 1), Convert.ToString(l_indice + 1) & l_msgTipo)
                                nodoMaster.Tag = (l_indice + 1).ToString
                                IconaNodo(nodoMaster, "STOP")
                                de.pos = (l_indice + 1).ToString
                                de.tipo = l_msgTipo

                                ' The cast to AlignmentCurve supplies the stations and end points.
                                ' The length variable from the master record is reused here, after
                                ' its value has already been written.
                                Dim l_curva As AlignmentCurve = l_ent
                                m_Alignment_lunghezza = l_curva.EndStation - l_curva.StartStation
                                de.progressive.Add("Lunghezza", Math.Round(m_Alignment_lunghezza, 3) & "m")
                                ' The routine receives both end points, the record's station table
                                ' and the report writer.
                                ScriviPuntoInizialeFinale(l_curva.StartPoint, l_curva.EndPoint, de.progressive, sw)

                                m_listaDati.Add(de)

                        End Select

                    Next

                    ' Close file and save to disk
                    sw.Close()

                    ' Inserisco le variabili globali
                    myPalette.listadati = m_listaDati
                    ' The palette gets the full record list and the calculation type, so selecting
                    ' a node there can look up its record.
                    myPalette.tipoCalcolo = tipoCalcolo

                    ' Senza la condizione where estrae il primo assoluto
                    Dim de_master As datiEnt = m_listaDati.Find(Function(x) x.pos = "-1")
                    ' The three palette grids start out showing the whole-alignment record created
                    ' before the loop.
                    If de_master IsNot Nothing Then
                        myPalette.lblTipoEnt.Text = de_master.tipo
                        myPalette.compilaTabella(myPalette.dgProgressive, de_master.progressive)
                        myPalette.compilaTabellaVerifiche(myPalette.dgVerifiche, de_master.verifiche)
                        myPalette.compilaTabellaEdit(myPalette.dgEdit, de_master.editabili)
                    End If

                    ' Mostra palette
                    FormRisultatiAnalisi_Mostra()

                Catch ex As System.Exception
                    Dim mymessage As String
                    ' String.Compare here is case-sensitive, so only that exact message text shows
                    ' the advice to regenerate the speed diagram. Every other exception is shown
                    ' with its own message.
                    If String.Compare(ex.Message, "The design speed is not exist.") <> 0 Then
                        mymessage = "Errore di sistema - " & ex.Message
                    Else
                        mymessage = "ATTENZIONE: lanciare di nuovo la generazione del Diagramma delle Velocità"
                    End If

                    ' l_ID is zero-based, so the first entity appears as Segmento[0].
                    MsgBox("Segmento[" & l_ID & "] - " & mymessage, MsgBoxStyle.Critical, "Verifica normativa")

                    ' Chiudo il file e salvo su disco
                    sw.Close()

                    Exit Sub
                End Try

                ' Only a run that completes reaches this call, which discards the transaction
                ' opened for reading.
                l_Trans.Abort()

            End Using
        Else
            ' Reached when no alignment is stored in m_Alignment when the command runs.
            MsgBox("Nessun Tracciato Selezionato", MsgBoxStyle.Critical, "Verifica normativa")
        End If
    End Sub

    ''' <summary>
    ''' Reads R', the radius from which an arc needs no transition curves, for tipoStrada: the
    ''' rMax attribute of the MinimumRadiusTable with that name in the alignment's criteria file,
    ''' parsed with the current culture as verifica parses speeds and radii. With no value, every
    ''' arc is checked for transition curves.
    ''' </summary>
    Public Function leggeXMLRMax(ByVal tipoStrada As String) As Double
        ' The default stays in place when no table matches and when the catch below runs, so the
        ' caller always gets a number.
        leggeXMLRMax = Double.PositiveInfinity
        Try
            Dim doc As New XmlDocument()
            doc.Load(m_Alignment.CriteriaFileName)
            For Each tabella As XmlNode In doc.GetElementsByTagName("MinimumRadiusTable")
                ' Tables are scanned in document order, and the first one whose name exactly
                ' matches tipoStrada decides the result.
                If tabella.Attributes("name").InnerText = tipoStrada Then
                    ' A matching table without an rMax attribute makes Attributes return Nothing,
                    ' and the resulting exception goes to the catch. So does a value that does not
                    ' parse.
                    Return Convert.ToDouble(tabella.Attributes("rMax").InnerText)
                End If
            Next
        Catch ex As System.Exception
            ' A failure only warns, and the function still returns positive infinity.
            MsgBox("Lettura R' dal file XML - " & ex.Message, MsgBoxStyle.Exclamation, "Verifica normativa")
        End Try
    End Function

#End Region


End Class
