' Part of the mirafen class: sets the colours of the results palette for a dark or light theme,
' looks up embedded icons, zooms the drawing to a rectangle stored in a results tree, and runs the
' DefinizioneVelocita command. The command picks an alignment, lets the user edit its section
' type, normativa and speed limits in FormTratte, saves them through WriteObjectXDATA and then
' calls verificaTratte. verificaTratte reads those values back, fills in missing limits from the
' normativa, computes Rmin and Dmax for each design speed and for Vmax, and stores the results and
' the check formulas. The methods share m_Alignment, m_Database, m_tema and myPalette, so
' creaTratte must select an alignment before verificaTratte or compilaComboTratte can work on it.
Imports Autodesk.Civil.DatabaseServices
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices.Styles
Imports Autodesk.Civil.Settings
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Customization
Imports Autodesk.AutoCAD.PlottingServices
Imports Autodesk.AutoCAD.Internal
Imports Autodesk.AutoCAD.DatabaseServices.Filters
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.Windows.Data
Imports Autodesk.AutoCAD
Imports Autodesk.Civil.Runtime
Imports System.Math
Imports mirafen.mirafen
Imports Autodesk.Aec.DatabaseServices
Imports Autodesk.Aec.PropertyData.DatabaseServices
Imports System.Drawing
Imports System.IO

Partial Public Class mirafen
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication

    ''' <summary>
    ''' Pixel size used to centre the floating palette set on the primary screen; it does not resize
    ''' the palette.
    ''' </summary>
    Private Const FormRisultatiAnalisiSizeX As Integer = 1015
    Private Const FormRisultatiAnalisiSizeY As Integer = 845

    ''' <summary>
    ''' An m_tema of 0 gives the dark colours and any other value gives the light ones; afterwards
    ''' the palette set is undocked, centred and shown.
    ''' </summary>
    Public Sub FormRisultatiAnalisi_Mostra()
        If m_tema = 0 Then

            myPalette.BackColor = Color.FromArgb(33, 40, 48)
            myPalette.dgProgressive.EnableHeadersVisualStyles = False
            myPalette.dgProgressive.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(46, 52, 64)
            myPalette.dgProgressive.ColumnHeadersDefaultCellStyle.ForeColor = Color.FromArgb(255, 255, 255)

            myPalette.dgProgressive.DefaultCellStyle.BackColor = Color.FromArgb(59, 68, 83)
            myPalette.dgProgressive.DefaultCellStyle.ForeColor = Color.FromArgb(128, 128, 128)
            ' Body cells keep grey text while the first column is white, so the first column
            ' stands out in the dark theme.
            myPalette.dgProgressive.Columns(0).DefaultCellStyle.ForeColor = Color.FromArgb(255, 255, 255)

            myPalette.dgEdit.EnableHeadersVisualStyles = False
            myPalette.dgEdit.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(46, 52, 64)
            myPalette.dgEdit.ColumnHeadersDefaultCellStyle.ForeColor = Color.FromArgb(255, 255, 255)

            myPalette.dgEdit.DefaultCellStyle.BackColor = Color.FromArgb(59, 68, 83)
            myPalette.dgEdit.DefaultCellStyle.ForeColor = Color.FromArgb(255, 255, 255)

            myPalette.dgVerifiche.EnableHeadersVisualStyles = False
            myPalette.dgVerifiche.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(46, 52, 64)
            myPalette.dgVerifiche.ColumnHeadersDefaultCellStyle.ForeColor = Color.FromArgb(255, 255, 255)

            myPalette.dgVerifiche.DefaultCellStyle.BackColor = Color.FromArgb(59, 68, 83)
            myPalette.dgVerifiche.DefaultCellStyle.ForeColor = Color.FromArgb(128, 128, 128)
            myPalette.dgVerifiche.Columns(0).DefaultCellStyle.ForeColor = Color.FromArgb(255, 255, 255)


            myPalette.TreeViewRisultati.BackColor = Color.FromArgb(59, 68, 83)
            myPalette.TreeViewRisultati.ForeColor = Color.FromArgb(255, 255, 255)

            myPalette.lblTracciato.ForeColor = Color.FromArgb(255, 255, 255)
            myPalette.lblTratte.ForeColor = Color.FromArgb(255, 255, 255)
            myPalette.lblRanghi.ForeColor = Color.FromArgb(255, 255, 255)
            myPalette.lblTipoEnt.ForeColor = Color.FromArgb(255, 255, 255)
            myPalette.GroupBoxDatiGeometrici.ForeColor = Color.FromArgb(255, 255, 255)
            myPalette.GroupBoxDatiEditabili.ForeColor = Color.FromArgb(255, 255, 255)
            myPalette.GroupBoxVerifiche.ForeColor = Color.FromArgb(255, 255, 255)

            myPalette.TextBoxNomeTracciato.BackColor = Color.FromArgb(59, 68, 83)
            myPalette.TextBoxNomeTracciato.ForeColor = Color.FromArgb(255, 255, 255)

            myPalette.ComboRanghi.BackColor = Color.FromArgb(59, 68, 83)
            myPalette.ComboRanghi.ForeColor = Color.FromArgb(255, 255, 255)

            myPalette.ComboTratte.BackColor = Color.FromArgb(59, 68, 83)
            myPalette.ComboTratte.ForeColor = Color.FromArgb(255, 255, 255)

            myPalette.ButtonInsertTable.BackColor = Color.FromArgb(59, 68, 83)
            myPalette.ButtonInsertTable.ForeColor = Color.FromArgb(255, 255, 255)
            myPalette.ButtonOpenReport.BackColor = Color.FromArgb(59, 68, 83)
            myPalette.ButtonOpenReport.ForeColor = Color.FromArgb(255, 255, 255)
            myPalette.ButtonRefreshReport.BackColor = Color.FromArgb(59, 68, 83)
            myPalette.ButtonRefreshReport.ForeColor = Color.FromArgb(255, 255, 255)

        Else
            myPalette.BackColor = Color.FromArgb(245, 245, 245)
            myPalette.dgProgressive.EnableHeadersVisualStyles = False
            myPalette.dgProgressive.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(240, 240, 240)
            myPalette.dgProgressive.ColumnHeadersDefaultCellStyle.ForeColor = Color.FromArgb(0, 0, 0)


            myPalette.dgEdit.EnableHeadersVisualStyles = False
            myPalette.dgEdit.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(240, 240, 240)
            myPalette.dgEdit.ColumnHeadersDefaultCellStyle.ForeColor = Color.FromArgb(0, 0, 0)

            myPalette.dgEdit.DefaultCellStyle.BackColor = Color.FromArgb(255, 255, 255)
            myPalette.dgEdit.DefaultCellStyle.ForeColor = Color.FromArgb(0, 0, 0)

            myPalette.dgVerifiche.EnableHeadersVisualStyles = False
            myPalette.dgVerifiche.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(240, 240, 240)
            myPalette.dgVerifiche.ColumnHeadersDefaultCellStyle.ForeColor = Color.FromArgb(0, 0, 0)


            myPalette.TreeViewRisultati.BackColor = Color.FromArgb(255, 255, 255)
            myPalette.TreeViewRisultati.ForeColor = Color.FromArgb(0, 0, 0)

            myPalette.lblTracciato.ForeColor = Color.FromArgb(0, 0, 0)
            myPalette.lblTratte.ForeColor = Color.FromArgb(0, 0, 0)
            myPalette.lblRanghi.ForeColor = Color.FromArgb(0, 0, 0)
            myPalette.lblTipoEnt.ForeColor = Color.FromArgb(0, 0, 0)
            myPalette.GroupBoxDatiGeometrici.ForeColor = Color.FromArgb(0, 0, 0)
            myPalette.GroupBoxDatiEditabili.ForeColor = Color.FromArgb(0, 0, 0)
            myPalette.GroupBoxVerifiche.ForeColor = Color.FromArgb(0, 0, 0)


            myPalette.TextBoxNomeTracciato.BackColor = Color.FromArgb(255, 255, 255)
            myPalette.TextBoxNomeTracciato.ForeColor = Color.FromArgb(0, 0, 0)

            myPalette.ComboRanghi.BackColor = Color.FromArgb(255, 255, 255)
            myPalette.ComboRanghi.ForeColor = Color.FromArgb(0, 0, 0)

            myPalette.ComboTratte.BackColor = Color.FromArgb(255, 255, 255)
            myPalette.ComboTratte.ForeColor = Color.FromArgb(0, 0, 0)

            myPalette.ButtonInsertTable.BackColor = Color.FromArgb(245, 245, 245)
            myPalette.ButtonInsertTable.ForeColor = Color.FromArgb(0, 0, 0)
            myPalette.ButtonOpenReport.BackColor = Color.FromArgb(245, 245, 245)
            myPalette.ButtonOpenReport.ForeColor = Color.FromArgb(0, 0, 0)
            myPalette.ButtonRefreshReport.BackColor = Color.FromArgb(245, 245, 245)
            myPalette.ButtonRefreshReport.ForeColor = Color.FromArgb(0, 0, 0)
        End If

        ' Undocking with DockSides.None makes the palette float, which is needed for Location to
        ' place it.
        m_PaletteSet_ProfileCheck.Visible = True
        m_PaletteSet_ProfileCheck.Dock = DockSides.None
        ' The VB "/" gives a Double that is rounded half to even into an Integer. On a 1920x1080
        ' screen, X = (1920 - 1015) / 2 = 452.5, which becomes 452, and Y = (1080 - 845) / 2 =
        ' 117.5, which becomes 118.
        m_PaletteSet_ProfileCheck.Location = New System.Drawing.Point((Screen.PrimaryScreen.Bounds.Width - FormRisultatiAnalisiSizeX) / 2, (Screen.PrimaryScreen.Bounds.Height - FormRisultatiAnalisiSizeY) / 2)
        m_PaletteSet_ProfileCheck.Visible = True

    End Sub
    ''' <summary>
    ''' Returns the shared m_ReportFileName as it stands, with no check that it is set.
    ''' </summary>
    Public Shared Function ReportFileName() As String
        Return m_ReportFileName
    End Function

    ''' <summary>
    ''' Caches the executing assembly's simple name plus a dot on the first call; GetIcon uses it as
    ''' the prefix of embedded resource names.
    ''' </summary>
    Public Shared Function AssemblyName() As String
        If nomeAssembly Is Nothing Then _
            nomeAssembly = Reflection.Assembly.GetExecutingAssembly().GetName().Name & "."
        Return nomeAssembly
    End Function
    Private Shared nomeAssembly As String

    ''' <summary>
    ''' ".ico" is appended unless the lower-cased name already contains it. "Logo" is looked up as
    ''' "&lt;assembly&gt;.Logo.ico", while "Logo.ICO" is looked up as given. If no resource matches,
    ''' Nothing is returned.
    ''' </summary>
    Public Function GetIcon(ByVal IconName As String) As Icon
        Dim assem As System.Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
        Dim ico As Stream = assem.GetManifestResourceStream(AssemblyName() & If(InStr(IconName.ToLower, ".ico") > 0, IconName, IconName & ".ico"))
        If Not ico Is Nothing Then
            Return New Icon(ico)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Climbs to the root node from any node in the tree, then searches the whole root subtree for
    ''' nodes keyed "P1" and "P2". Their Tags must hold Point2d corners. The zoom runs only when
    ''' both nodes exist, and any exception, including one raised inside ZoomToWindow, is swallowed,
    ''' so the view stays as it was.
    ''' </summary>
    Public Shared Sub ZoomToSegment(nodo As TreeNode)
        Try
            Dim nodoRadice As TreeNode = nodo
            While nodoRadice.Level > 0
                nodoRadice = nodoRadice.Parent
            End While
            If Not nodoRadice.Nodes.Find("P1", True).FirstOrDefault Is Nothing And Not nodoRadice.Nodes.Find("P2", True).FirstOrDefault Is Nothing Then
                ' The Tag is converted to Point2d; a Tag of another type throws, and the Catch
                ' below absorbs it.
                Dim PointA As Autodesk.AutoCAD.Geometry.Point2d = nodoRadice.Nodes.Find("P1", True)(0).Tag

                Dim PointB As Autodesk.AutoCAD.Geometry.Point2d = nodoRadice.Nodes.Find("P2", True)(0).Tag

                ZoomToWindow(PointA, PointB)
            End If

        Catch ex As System.Exception

        End Try
    End Sub

    ' Set the View to show the criteria extents.
    Private Shared Sub ZoomToWindow(ByVal PointA As Autodesk.AutoCAD.Geometry.Point2d, ByVal PointB As Autodesk.AutoCAD.Geometry.Point2d)
        ' Only AutoCAD runtime exceptions are reported here; other exceptions go up to the caller,
        ' and ZoomToSegment's Catch swallows them.
        Try
            ' Get the document Editor
            Dim ed As Autodesk.AutoCAD.EditorInput.Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
            Dim db As Autodesk.AutoCAD.DatabaseServices.Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
            ' Get the current view and save as a copy for future modification
            Dim acView As Autodesk.AutoCAD.DatabaseServices.ViewTableRecord = ed.GetCurrentView()
            ' Start a transaction to modify the view
            Using acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = db.TransactionManager.StartTransaction()
                ' With the target at the origin, CenterPoint, which is measured from the target,
                ' can be given directly in drawing XY for a plan view.
                acView.Target = New Autodesk.AutoCAD.Geometry.Point3d(0, 0, 0)

                ' Create my new view width from the lengths from the corners
                acView.Width = Math.Abs(PointB.X - PointA.X)
                ' Abs makes the order of the corners irrelevant. With A=(100,50) and B=(40,80),
                ' the width is 60, the height is 30 and the centre is (40+30, 50+15) = (70,65).
                acView.Height = Math.Abs(PointB.Y - PointA.Y)

                ' Then set the Center Point
                acView.CenterPoint = New Autodesk.AutoCAD.Geometry.Point2d(Math.Min(PointA.X, PointB.X) + acView.Width / 2, Math.Min(PointA.Y, PointB.Y) + acView.Height / 2)

                ' Set the current View
                ed.SetCurrentView(acView)

                ' Commit all changes
                acTrans.Commit()
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message, vbExclamation, "ZOOMTO")
        End Try
    End Sub

    '######################## PARTE PER LA DEFINIZIONE DELLE VELOCITA' DEL TRACCIATO

    <Autodesk.AutoCAD.Runtime.CommandMethod("DefinizioneVelocita")>
    Public Sub creaTratte()
        ' m_LargCorsia is reset on every run. GetCivilObject runs before m_Database and m_doc are
        ' used on the next lines.
        m_LargCorsia = 0.0#

        GetCivilObject()
        m_Alignment = Nothing

        Try
            'Creazione delle Tratte
            Using myT = m_Database.TransactionManager.StartTransaction()

                ' With zero alignments the command stops. With more than one the user picks a name
                ' in a dialog. With exactly one, that alignment is used directly.
                Dim aliColl As ObjectIdCollection = m_doc.GetAlignmentIds()
                If aliColl.Count = 0 Then
                    MsgBox("Non è presente nessun tracciato da analizzare!", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "SELEZIONE TRACCIATO")
                    Exit Sub
                ElseIf aliColl.Count > 1 Then
                    Dim frm As New FormSelezioneTracciato
                    ' Each alignment is opened only to fill the combo; m_Alignment ends on the
                    ' last one and is replaced after the user's choice.
                    For Each aliId In aliColl
                        m_Alignment = myT.GetObject(aliId, OpenMode.ForRead)
                        frm.FormPopulateCombo(m_Alignment)
                    Next
                    frm.ComboTracciato.SelectedIndex = 0
                    frm.tema = m_tema
                    'showModal sospende il comando
                    Try
                        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(frm)
                        ' Cancelling or closing the dialog ends the command; leaving the Using
                        ' block disposes the transaction without saving anything.
                        If frm.DialogResult <> DialogResult.OK Then
                            MsgBox("Selezione del tracciato annullata", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "SELEZIONE TRACCIATO")
                            Exit Sub
                        End If
                    Catch ex As System.Exception
                        MsgBox("Selezione tracciato - " & ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "ERRORE")
                        Exit Sub
                    End Try

                    ' The match is by name against the combo text, and with duplicate names the
                    ' first one wins. If no name matches, m_Alignment stays on the last alignment
                    ' in the collection.
                    For Each aliId In aliColl
                        m_Alignment = myT.GetObject(aliId, OpenMode.ForRead)
                        If m_Alignment.Name = frm.ComboTracciato.Text Then Exit For
                    Next
                Else
                    m_Alignment = myT.GetObject(aliColl(0), OpenMode.ForRead)
                End If

                ' The transaction only read objects, so it is aborted; the alignment is reopened
                ' later by its ObjectId.
                myT.Abort()
            End Using


            If m_Alignment IsNot Nothing Then
                ' An empty string means no value has been stored yet, and the form keeps its own
                ' default selection.
                Dim tipo As String = ReadObjectXDATA("T")
                Dim NE As String = ReadObjectXDATA("NE")
                Dim FormTratte As New FormTratte
                FormTratte.tema = m_tema

                If tipo <> "" Then
                    FormTratte.cmbTipo.SelectedItem = tipo
                End If
                If NE <> "" Then
                    FormTratte.cmbNE.SelectedItem = NE
                End If
                ' The alignment is read again in a transaction of its own, since the one of the
                ' choice has ended.
                Using myT = m_Database.TransactionManager.StartTransaction()
                    m_Alignment = myT.GetObject(m_Alignment.ObjectId, OpenMode.ForRead)
                    FormTratte.txtNomeTracciato.Text = m_Alignment.Name

                    FormTratte.txtPrgStart.Text = Round(m_Alignment.StartingStation, 2).ToString
                    FormTratte.txtPrgEnd.Text = Round(m_Alignment.EndingStation, 2).ToString
                    ' An alignment shorter than 2000 drawing units is marked as a single section;
                    ' a longer one leaves trattaUnica at the form's default.
                    If m_Alignment.Length < 2000 Then
                        FormTratte.trattaUnica = True
                    End If
                End Using

                FormTratte.txtVmin.Text = ReadObjectXDATA("Vmin")
                FormTratte.txtVmax.Text = ReadObjectXDATA("Vmax")
                FormTratte.txtImax.Text = ReadObjectXDATA("Imax")
                FormTratte.txtEmax.Text = ReadObjectXDATA("Emax")

                ' Only OK saves anything. The result of writing "T" gates everything else: if it
                ' fails, no other value is written and verificaTratte is not run.
                If FormTratte.ShowDialog = DialogResult.OK Then
                    If WriteObjectXDATA("T", FormTratte.cmbTipo.SelectedItem) Then
                        WriteObjectXDATA("NE", FormTratte.cmbNE.SelectedItem)
                        WriteObjectXDATA("Vmin", FormTratte.txtVmin.Text)
                        WriteObjectXDATA("Vmax", FormTratte.txtVmax.Text)
                        WriteObjectXDATA("Imax", FormTratte.txtImax.Text)
                        WriteObjectXDATA("Emax", FormTratte.txtEmax.Text)

                        ' Works on the m_Alignment chosen above and on the values just written.
                        verificaTratte()
                    End If
                End If
            End If
        Catch ex As System.Exception
            MsgBox("ERRORE nella procedura di creazione tratte - " & ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Creazione Tratte")
        End Try

    End Sub

    ''' <summary>
    ''' "Tutte" is always item 0, and one "Tratta n" item follows per design speed, in collection
    ''' order. If m_Alignment is Nothing, the exception is swallowed and only "Tutte" remains. The
    ''' transaction is never committed because it only reads.
    ''' </summary>
    Public Sub compilaComboTratte()
        myPalette.ComboTratte.Items.Clear()
        myPalette.ComboTratte.Items.Add("Tutte")

        Try
            Using myT = m_Database.TransactionManager.StartTransaction()
                m_Alignment = myT.GetObject(m_Alignment.ObjectId, OpenMode.ForRead)
                Dim velocitaColl As Autodesk.Civil.DatabaseServices.DesignSpeedCollection = m_Alignment.DesignSpeeds
                For Each velocita As Autodesk.Civil.DatabaseServices.DesignSpeed In velocitaColl
                    myPalette.ComboTratte.Items.Add("Tratta " & velocita.SpeedNumber.ToString)
                Next
            End Using
        Catch ex As System.Exception

        End Try

    End Sub

    ''' <summary>
    ''' nomiRanghi must not be empty, since SelectedIndex = 0 throws on an empty combo.
    ''' </summary>
    Public Sub compilaComboRanghi()
        myPalette.ComboRanghi.Items.Clear()
        For Each ranghi As String In nomiRanghi
            myPalette.ComboRanghi.Items.Add(ranghi)
        Next
        myPalette.ComboRanghi.SelectedIndex = 0
    End Sub

    Public Sub verificaTratte()


        ' The method needs an alignment already chosen, normally by creaTratte.
        If m_Alignment IsNot Nothing Then

            GetCivilObject()

            Dim Rmin As Double = 0
            Dim Dmax As Double = 0

            Try

                Dim normativa As String = ReadObjectXDATA("NE")
                ' The stored strings are converted implicitly. An empty or non-numeric Vmin or
                ' Vmax throws, and the Catch below reports it. An empty Imax or Emax becomes 0,
                ' which means it is taken from the normativa.
                Dim Vmin As Double = ReadObjectXDATA("Vmin")
                Dim Vmax As Double = ReadObjectXDATA("Vmax")
                Dim Imax As Double = If(ReadObjectXDATA("Imax") <> "", ReadObjectXDATA("Imax"), 0)
                Dim Emax As Double = If(ReadObjectXDATA("Emax") <> "", ReadObjectXDATA("Emax"), 0)
                Dim Imax_calcolato As Double = 0
                ' A positive Imax is used as given. Otherwise the normativa value is chosen by
                ' Vmax band: up to 200 gives "v200", above 200 and up to 250 gives "v250", and
                ' above that gives "v500". For example, Vmax 220 selects "v250". The result is
                ' stored, so the next run treats it as given.
                If Imax > 0 Then
                    Imax_calcolato = Imax
                Else
                    'Calcolo Imax da Vmax
                    Select Case Vmax
                        Case <= 200
                            Imax_calcolato = leggeXML(normativa, "DEFINIZIONEVEL", "Insufficienza_sopraelevazione", "v200")
                        Case <= 250
                            Imax_calcolato = leggeXML(normativa, "DEFINIZIONEVEL", "Insufficienza_sopraelevazione", "v250")
                        Case Else
                            Imax_calcolato = leggeXML(normativa, "DEFINIZIONEVEL", "Insufficienza_sopraelevazione", "v500")
                    End Select
                    Imax = Imax_calcolato
                    WriteObjectXDATA("Imax", Imax)
                End If
                Dim Emax_calcolato As Double = 0
                If Emax > 0 Then
                    Emax_calcolato = Emax
                Else
                    ' Emax from the normativa is a single value that does not depend on the speed
                    ' band.
                    Emax_calcolato = leggeXML(normativa, "DEFINIZIONEVEL", "Eccesso_sopraelevazione", "")
                    Emax = Emax_calcolato
                    WriteObjectXDATA("Emax", Emax)
                End If

                ' Rmin and Dmax for the speed V: Vmax for the alignment, Vp for a design-speed section.
                Dim calcola = Sub(V As Double)
                                  ' Rmin and Dmax belong to the enclosing method, so each call
                                  ' overwrites them. For example, with V 120, Vmin 60, Emax 80 and
                                  ' Imax 100: 120² - 60² = 10800, Rmin = 11.8*10800/180 = 708, and
                                  ' Dmax = (100*3600 + 80*14400)/10800 = 140, before the cap
                                  ' below.
                                  Rmin = 11.8 * (V ^ 2 - Vmin ^ 2) / (Emax_calcolato + Imax_calcolato)
                                  Dmax = ((Imax_calcolato * (Vmin ^ 2) + Emax_calcolato * (V ^ 2)) / (V ^ 2 - Vmin ^ 2))

                                  ' Dmax is capped at the normativa's Dmax_massimo.
                                  If Dmax > leggeXML(normativa, "DEFINIZIONEVEL", "Dmax_massimo", "") Then
                                      Dmax = leggeXML(normativa, "DEFINIZIONEVEL", "Dmax_massimo", "")
                                  End If

                                  Rmin = Round(Rmin, 2)
                                  Dmax = Round(Dmax, 2)

                                  ' The normativa defaults are used when the rounded Rmin is zero, as with V equal to
                                  ' Vmin, where Dmax divides by zero.
                                  If Rmin = 0 Then
                                      Rmin = leggeXML(normativa, "DEFINIZIONEVEL", "Raggio_minimo", "")
                                      Dmax = leggeXML(normativa, "DEFINIZIONEVEL", "Dmax_massimo", "")
                                  End If
                              End Sub

                ' The numbers go into the section data and the formulas with a decimal point, whatever
                ' the culture.
                Dim n = Function(x As Double) x.ToString(Globalization.CultureInfo.InvariantCulture)
                ' Each section's "Vp,Rcalc,Dmax", read by VerificaSopraelevFerr. The speeds are read
                ' in an open transaction, committed with the writes made inside it.
                Using myT = m_Database.TransactionManager.StartTransaction()
                    m_Alignment = myT.GetObject(m_Alignment.ObjectId, OpenMode.ForRead)
                    ' One "Dati" key is written per design speed number. With the example numbers,
                    ' section 2 at 120 stores "Dati2" = "120,708,140".
                    For Each tratta As DesignSpeed In m_Alignment.DesignSpeeds
                        calcola(tratta.Value)
                        WriteObjectXDATA("Dati" & tratta.SpeedNumber, n(tratta.Value) & "," & n(Rmin) & "," & n(Dmax))
                    Next
                    myT.Commit()
                End Using
                ' Vmax is computed last so that the Rmin and Dmax left in the shared variables are
                ' the alignment's own values. They are stored below and used in the RFI formula;
                ' running this before the loop would leave the last section's values instead.
                calcola(Vmax)
                WriteObjectXDATA("Rmin", Rmin)
                WriteObjectXDATA("Dmax", Dmax)


                'SCRITTURA SUL CAMPO DELLE VELOCITA DELLE VARIE FORMULE
                'Omotachica
                scriveXML("Circolazione omotachica", "(11.8*" & n(Vmax) & "*" & n(Vmax) & "/{r})-" & n(Imax))
                ' "{r}" stays in the stored text as the radius placeholder. With Vmax 120 and Imax
                ' 100, the first formula reads "(11.8*120*120/{r})-100". The RFI formula keeps its
                ' IF: up to 150 it uses 7.5·V²/r, otherwise Dmax·Rmin/r, chosen when the formula
                ' is evaluated.
                scriveXML("Circolazione eterotachica - normativa RFI", "IF(" & n(Vmax) & "<=150,(7.5 * (" & n(Vmax) & " * " & n(Vmax) & ")/{r}),(" & n(Dmax) & " * " & n(Rmin) & " / {r}))")
                scriveXML("Circolazione eterotachica - Velocità massima con insufficienza di sopraelevazione", "(11.8*" & n(Vmax) & "*" & n(Vmax) & "/{r})-" & n(Imax))
                scriveXML("Circolazione eterotachica - Velocità minima con eccesso di sopraelevazione", "(11.8*" & n(Vmin) & "*" & n(Vmin) & "/{r})+" & n(Emax))

                ' Shown once every step has finished without an exception; the return values of
                ' these WriteObjectXDATA calls are not checked.
                MsgBox("Dati salvati correttamente", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Definizione velocità")
            Catch ex As System.Exception
                MsgBox("Errore di sistema - " & ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Definizione velocità")
            End Try
        Else
            ' Reached when no alignment has been chosen yet.
            MsgBox("Nessun Tracciato Selezionato", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Definizione velocità")
        End If
    End Sub

End Class
