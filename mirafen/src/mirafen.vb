' Adds the "VerificaRanghi" Civil 3D command, which picks an alignment in the active drawing, lets
' the user edit the settings stored as XDATA on it, and then runs a rank check shown on a shared
' palette. GetCivilObject must run first, since it fills the document, editor and database fields
' that everything after it uses. The alignment is chosen in one read-only transaction that is then
' aborted. It is reopened in a second transaction to fill the form. The shared fields m_Alignment
' and myPalette carry the choice and the report setup from the command into the check.
Imports System.Math

Imports System.Runtime.InteropServices

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Imports Autodesk.Civil.Settings
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices

Imports Autodesk.AutoCAD.Windows
Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Core.Application

Partial Public Class mirafen
    Implements IExtensionApplication

    ''' <summary>
    ''' Filled by GetCivilObject from the active document. If that call fails, these fields keep
    ''' whatever they held before.
    ''' </summary>
    Private m_docCol As DocumentCollection
    Private m_doc As CivilDocument = Nothing

    Private m_Database As Database = Nothing

    ''' <summary>
    ''' Overwritten from the COLORTHEME system variable in GetCivilObject and passed to each form
    ''' through its tema property.
    ''' </summary>
    Private m_tema As Integer = 1 '0 scuro, 1 chiaro

    Public m_listaDati As List(Of datiEnt)

    Public Input_tipo_strada As String = Nothing
    Public Input_max_speed As Double = 0

    Public m_LargCorsia As Double
    Public m_DistAsseCiglio As Double
    Public m_RMax As Double

    Private myImages As ImageList = Nothing

    Const N_Rettilineo_No_Curva_Prec As Integer = 1
    Const N_Rettilineo_No_Curva_Succ As Integer = 2
    Const N_Rettilineo_No_Curva_2_Prec As Integer = 3
    Const N_Rettilineo_No_Curva_2_Succ As Integer = 4
    Const N_Rettilineo_Connesso_direttamente_a_Curva As Integer = 5

    ''' <summary>
    ''' Parallel to l_min: the entry at index i of each array belongs to the same speed, e.g. index
    ''' 8 pairs 80 with 90, and -1 marks speeds that have no value.
    ''' </summary>
    Public l_min_vel() As Integer = {0, 10, 20, 30, 40, 50, 60, 70, 80, 90, 100, 110, 120, 130, 140, 150}
    Public l_min() As Integer = {-1, -1, -1, -1, 30, 40, 50, 65, 90, 115, 150, 190, 250, 300, 360, -1}

    ''' <summary>
    ''' Split gives four rank names; "A", the first, is the rank the command checks first.
    ''' </summary>
    Private nomiRanghi() As String = "A,B,C,P".Split(",")

    Public TABLE_PROFILECHECK_STYLE_NAME As String = "Tabella Verifica Altimetrica"

    Const Entita_Prec As Integer = -1
    Const Entita_Succ As Integer = 1

    Const TrovataSpirale As Integer = 1
    Const NonTrovataSpirale As Integer = 0
    Const NonSoCosaHoTrovato As Integer = -1

    '----------------------------------------
    '-- Profile
    '----------------------------------------

    Private Shared m_Editor As Editor = Nothing
    Private Shared m_Alignment As Alignment = Nothing
    Private Shared m_Profile As Profile = Nothing

    ''' <summary>
    ''' Shared and created once when the type loads, so the palette and its form keep their settings
    ''' from one run of the command to the next.
    ''' </summary>
    Private Shared m_PaletteSet_ProfileCheck As PaletteSet = New PaletteSet("LanreNor - Verifica Ferroviaria")
    Private Shared myPalette As FormMostraRisultatiAnalisi = New FormMostraRisultatiAnalisi()

    Private Shared m_ReportFileName As String = Nothing

    Public Sub Initialize() Implements IExtensionApplication.Initialize

    End Sub

    Public Sub Terminate() Implements IExtensionApplication.Terminate

    End Sub

    ''' <summary>
    ''' Any failure is caught and reported only by a message box, so callers carry on with the
    ''' fields as they were.
    ''' </summary>
    Public Sub GetCivilObject()

        Try
            m_docCol = Application.DocumentManager
            m_tema = CInt(Application.GetSystemVariable("COLORTHEME"))

            m_Editor = m_docCol.MdiActiveDocument.Editor

            m_doc = CivilApplication.ActiveDocument

            m_Database = m_docCol.MdiActiveDocument.Database

        Catch ex As System.Exception

            MsgBox("Error getting Civil 3D objects")

        End Try

    End Sub


    <CommandMethod("VerificaRanghi")>
    Public Sub Ranghi()

        ' -----------------

        m_LargCorsia = 0

        Dim myDateNow = DateTime.Today
        Dim myDateSEC As New Date(2014, 3, 1)


        ' Writes the running assembly's version to the command line before any work starts.
        ScriviMsgRigaComando("Verifica Normativa TORRILIX v." & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString)


        Call GetCivilObject()

        ' Cleared so that an alignment from an earlier run is never reused if no choice is made.
        m_Alignment = Nothing

        Try
            Using m_Tx As Transaction = m_Database.TransactionManager.StartTransaction()

                Dim allAlignIds As ObjectIdCollection = m_doc.GetAlignmentIds()


                If allAlignIds.Count = 0 Then
                    MsgBox("Non è presente nessun tracciato da analizzare!",
                         MsgBoxStyle.Exclamation,
                         "SELEZIONE TRACCIATO")
                    ' Leaving here disposes the transaction through Using.
                    Exit Sub
                    '---------------------------
                End If

                ' With more than one alignment, each one is opened once to fill the dialog's
                ' combo, and the first entry is preselected.
                If allAlignIds.Count > 1 Then
                    Dim f As New FormSelezioneTracciato
                    For Each Id In allAlignIds

                        m_Alignment = m_Tx.GetObject(Id, OpenMode.ForRead)
                        f.FormPopulateCombo(m_Alignment)
                    Next

                    f.ComboTracciato.SelectedIndex = 0
                    f.tema = m_tema

                    Try
                        Application.ShowModalDialog(f)
                        If f.DialogResult <> DialogResult.OK Then
                            MsgBox("Selezione del tracciato annullata",
                MsgBoxStyle.Exclamation,
                "SELEZIONE TRACCIATO")
                            Exit Sub

                        End If
                    Catch ex As System.Exception
                        MsgBox("Selezione tracciato - " & ex.Message, MsgBoxStyle.Critical, "ERRORE")
                        Exit Sub
                    End Try

                    ' Finds the first alignment whose name matches the chosen text; if none
                    ' matches, m_Alignment is left on the last one opened.
                    For Each Id In allAlignIds

                        m_Alignment = m_Tx.GetObject(Id, OpenMode.ForRead)
                        If m_Alignment.Name = f.ComboTracciato.Text Then
                            Exit For
                        End If
                    Next
                Else
                    m_Alignment = m_Tx.GetObject(allAlignIds.Item(0), OpenMode.ForRead)

                End If

                ' Aborted because nothing was changed. This also ends the transaction before the
                ' XDATA is read and the second form opens.
                m_Tx.Abort()

            End Using


            '================================================

            If m_Alignment IsNot Nothing Then
                ' Reads the type, NE and speed limits from the alignment's XDATA to prefill the
                ' form.
                Dim tipoStrada As String = ReadObjectXDATA("T")
                Dim NE As String = ReadObjectXDATA("NE")
                Dim VMin_Extraurb As String = ReadObjectXDATA("Vmin")
                Dim VMax_Extraurb As String = ReadObjectXDATA("Vmax")

                ' Only the stored type "Circolazione Omotachica" skips the form. Any other value,
                ' including an empty one, opens it.
                If tipoStrada <> "Circolazione Omotachica" Then
                    Dim fForm As New FormRanghi
                    fForm.tema = m_tema
                    ' An empty stored value leaves the combo's default selection in place.
                    If tipoStrada <> "" Then fForm.cmbTipo.SelectedItem = tipoStrada
                    If NE <> "" Then fForm.cmbNE.SelectedItem = NE

                    ' The alignment is read again in a transaction of its own, since the one of the
                    ' choice has ended.
                    Using m_Tx As Transaction = m_Database.TransactionManager.StartTransaction()
                        ' Reopened by ObjectId, because the object from the aborted transaction
                        ' must not be used after that transaction has ended.
                        m_Alignment = m_Tx.GetObject(m_Alignment.ObjectId, OpenMode.ForRead)
                        fForm.txtNomeTracciato.Text = m_Alignment.Name

                        fForm.txtPrgStart.Text = Math.Round(m_Alignment.StartingStation, 2).ToString
                        fForm.txtPrgEnd.Text = Math.Round(m_Alignment.EndingStation, 2).ToString

                        fForm.txtVmin.Text = VMin_Extraurb
                        fForm.txtVmax.Text = VMax_Extraurb

                        ' trattaUnica
                        If m_Alignment.Length < 2000 Then
                            fForm.trattaUnica = True
                        End If


                        leggeTratte(fForm.lstTratte)
                    End Using


                    ' Only on OK are the type, NE and sections written back, and the palette set
                    ' up for report type "R" with the section and rank combos shown.
                    If fForm.ShowDialog() = DialogResult.OK Then

                        WriteObjectXDATA("T", fForm.cmbTipo.SelectedItem)
                        WriteObjectXDATA("NE", fForm.cmbNE.SelectedItem)
                        scriveTratte(fForm.lstTratte)


                        myPalette.tipoReport = "R"
                        myPalette.lblTratte.Visible = True
                        myPalette.ComboTratte.Visible = True

                        myPalette.lblRanghi.Visible = True
                        myPalette.ComboRanghi.Visible = True
                        ' Set to False before the combos are filled, then the first check runs
                        ' with "Tutte" and rank "A".
                        myPalette.caricamentoCompleto = False

                        compilaComboTratte()

                        compilaComboRanghi()

                        verificaRanghi("Tutte", "A")

                    End If
                Else
                    MsgBox("Circolazione omotachica: non è necessario verificare le velocità di rango",
                                MsgBoxStyle.OkOnly,
                                "Verifica ranghi")

                End If

            End If
            '=================================================

        Catch Excp As System.Exception
            ' Any exception in the choice, the form or the check ends the command with this
            ' message.
            MsgBox("ERRORE nella procedura di verifica - " & Excp.Message, MsgBoxStyle.Critical, "Verifica ranghi")
            Exit Sub

        End Try

    End Sub


End Class
