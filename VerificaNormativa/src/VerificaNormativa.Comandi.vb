' Registers three AutoCAD commands that run the same check on a Civil 3D alignment and differ only
' in the one-letter mode they pass through EseguiVerifica to verifica. EseguiVerifica stops on
' product versions up to 7.5 and prints the assembly version. It then picks the alignment directly
' when the drawing has only one, or through a modal selection form when it has several. The chosen
' alignment is stored in the shared field m_Alignment before verifica is called. The file also
' holds lookup functions that map a road category label or a speed to a minimum radius value.
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil.DatabaseServices
Imports AppAutoCAD = Autodesk.AutoCAD.ApplicationServices

Partial Public Class VerificaNormativa
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication

    ''' <summary>
    ''' Compares the label with each of the twelve listed strings. Any other text returns -1, which
    ''' no listed radius equals, so callers can tell an unknown category from a valid one.
    ''' </summary>
    Private Function RaggioMinimo(ByVal TipoStrada As String) As Double
        Select Case TipoStrada
            Case "Cat. A (Autostrada Extraurbana)"
                Return 339
            Case "Cat. A (Autostrada Extraurbana di Servizio)"
                Return 45
            Case "Cat. A (Autostrada Urbana)"
                Return 252
            Case "Cat. A (Autostrada Urbana di Servizio)"
                Return 51
            Case "Cat. B (Extraurbana Principale)"
                Return 178
            Case "Cat. B (Extraurbana di Servizio)"
                Return 45
            Case "Cat. C (Extraurbana Secondaria)"
                Return 118
            Case "Cat. D (Urbana Scorrimento)"
                Return 77
            Case "Cat. D (Urbana di Servizio)"
                Return 19
            Case "Cat. E (Urbana di Quartiere)"
                Return 51
            Case "Cat. F (Locale Extraurbana)"
                Return 45
            Case "Cat. F (Locale Urbana)"
                Return 19
            Case Else
                Return -1
        End Select

    End Function

    ''' <summary>
    ''' Each branch tests vel &lt;= step, so a speed between two integers takes the radius of the
    ''' next integer up: 30.5 fails &lt;= 30 and passes &lt;= 31, giving 28. Integer steps stop at
    ''' 90; any speed above 90 up to 100 gives 437, and anything above 100 gives 667.
    ''' </summary>
    Private Function RaggioMinimoRampe(ByVal vel As Double) As Double
        If vel <= 30 Then
            Return 25
        ElseIf vel <= 31 Then
            Return 28
        ElseIf vel <= 32 Then
            Return 30
        ElseIf vel <= 33 Then
            Return 31
        ElseIf vel <= 34 Then
            Return 33
        ElseIf vel <= 35 Then
            Return 35
        ElseIf vel <= 36 Then
            Return 37
        ElseIf vel <= 37 Then
            Return 39
        ElseIf vel <= 38 Then
            Return 41
        ElseIf vel <= 39 Then
            Return 43
        ElseIf vel <= 40 Then
            Return 45
        ElseIf vel <= 41 Then
            Return 48
        ElseIf vel <= 42 Then
            Return 50
        ElseIf vel <= 43 Then
            Return 53
        ElseIf vel <= 44 Then
            Return 56
        ElseIf vel <= 45 Then
            Return 59
        ElseIf vel <= 46 Then
            Return 62
        ElseIf vel <= 47 Then
            Return 65
        ElseIf vel <= 48 Then
            Return 68
        ElseIf vel <= 49 Then
            Return 72
        ElseIf vel <= 50 Then
            Return 75
        ElseIf vel <= 51 Then
            Return 79
        ElseIf vel <= 52 Then
            Return 83
        ElseIf vel <= 53 Then
            Return 87
        ElseIf vel <= 54 Then
            Return 91
        ElseIf vel <= 55 Then
            Return 95
        ElseIf vel <= 56 Then
            Return 99
        ElseIf vel <= 57 Then
            Return 104
        ElseIf vel <= 58 Then
            Return 109
        ElseIf vel <= 59 Then
            Return 114
        ElseIf vel <= 60 Then
            Return 120
        ElseIf vel <= 61 Then
            Return 124
        ElseIf vel <= 62 Then
            Return 129
        ElseIf vel <= 63 Then
            Return 135
        ElseIf vel <= 64 Then
            Return 140
        ElseIf vel <= 65 Then
            Return 146
        ElseIf vel <= 66 Then
            Return 152
        ElseIf vel <= 67 Then
            Return 158
        ElseIf vel <= 68 Then
            Return 165
        ElseIf vel <= 69 Then
            Return 171
        ElseIf vel <= 70 Then
            Return 180
        ElseIf vel <= 71 Then
            Return 185
        ElseIf vel <= 72 Then
            Return 192
        ElseIf vel <= 73 Then
            Return 199
        ElseIf vel <= 74 Then
            Return 206
        ElseIf vel <= 75 Then
            Return 213
        ElseIf vel <= 76 Then
            Return 221
        ElseIf vel <= 77 Then
            Return 229
        ElseIf vel <= 78 Then
            Return 236
        ElseIf vel <= 79 Then
            Return 244
        ElseIf vel <= 80 Then
            Return 250
        ElseIf vel <= 81 Then
            Return 261
        ElseIf vel <= 82 Then
            Return 269
        ElseIf vel <= 83 Then
            Return 278
        ElseIf vel <= 84 Then
            Return 286
        ElseIf vel <= 85 Then
            Return 295
        ElseIf vel <= 86 Then
            Return 304
        ElseIf vel <= 87 Then
            Return 313
        ElseIf vel <= 88 Then
            Return 322
        ElseIf vel <= 89 Then
            Return 331
        ElseIf vel <= 90 Then
            Return 340
        ElseIf vel <= 100 Then
            Return 437
        ElseIf vel > 100 Then
            Return 667
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Uses the same stepping rule in steps of ten up to 80, then 100, then above 100. For NaN no
    ''' branch returns, so the function yields the Double default of 0.
    ''' </summary>
    Private Function RaggioMinimoRampeOLD(ByVal vel As Double) As Double
        If vel <= 30 Then
            Return 25
        ElseIf vel <= 40 Then
            Return 45
        ElseIf vel <= 50 Then
            Return 75
        ElseIf vel <= 60 Then
            Return 120
        ElseIf vel <= 70 Then
            Return 180
        ElseIf vel <= 80 Then
            Return 250
        ElseIf vel <= 100 Then
            Return 437
        ElseIf vel > 100 Then
            Return 667
        End If

    End Function

    ''' <summary>
    ''' The three commands pass the modes S, R and C respectively.
    ''' </summary>
    <CommandMethod("VerificaNormativa")> _
    Public Sub VerificaNormativaS()
        EseguiVerifica("S")
    End Sub

    <CommandMethod("VerificaNormativaRampe")> _
    Public Sub VerificaNormativaR()
        EseguiVerifica("R")
    End Sub

    <CommandMethod("VerificaNormativaCiclo")> _
    Public Sub VerificaNormativaC()
        EseguiVerifica("C")
    End Sub

    ''' <summary>
    ''' tipoCalcolo is not examined here; it is handed unchanged to verifica once an alignment is
    ''' chosen.
    ''' </summary>
    Public Sub EseguiVerifica(ByVal tipoCalcolo As String)
        'azzeramento della larghezza
        m_LargCorsia = 0

        Dim datacorrente As DateTime = DateTime.Today
        Dim dt As Date = New System.DateTime(2014, 3, 1)
        'check versione
        If Autodesk.Aec.ProductInformation.VersionIdAsDouble <= 7.5 Then
            ScriviMsgRigaComando("Versione di C3D non supportata")
            Exit Sub
        End If

        ScriviMsgRigaComando("Verifica Normativa Zentrix v." & _
                             System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString)

        ' Called before m_Database and m_doc are read in the transaction below.
        GetCivilObject()

        ' Cleared so that the Nothing check after the transaction only sees an alignment chosen in
        ' this run.
        m_Alignment = Nothing
        Try

            Using tr As Transaction = m_Database.TransactionManager.StartTransaction()

                Dim Aliobjs As ObjectIdCollection
                Aliobjs = m_doc.GetAlignmentIds()
                ' With no alignments the method returns at once, and the Using block still
                ' disposes the transaction.
                If Aliobjs.Count = 0 Then
                    MsgBox("Non è presente nessun tracciato da analizzare!", MsgBoxStyle.Exclamation, "Verifica normativa")
                    Exit Sub
                End If

                If Aliobjs.Count > 1 Then
                    Using frmTracciato As New FormSelezioneTracciato
                    ' Opens each alignment read-only to fill the combo. This leaves m_Alignment on
                    ' the last one, which the second loop below replaces with the user's choice.
                    For Each obj In Aliobjs
                        m_Alignment = tr.GetObject(obj, OpenMode.ForRead)
                        frmTracciato.FormPopulateCombo(m_Alignment)
                    Next
                    ' Preselects the first entry, so the form opens with an alignment already
                    ' chosen.
                    frmTracciato.ComboTracciato.SelectedIndex = 0
                    frmTracciato.tema = m_tema
                    Try
                        ' Cancelling the dialog or any exception from it ends the command, and the
                        ' enclosing Using blocks dispose the form and the transaction.
                        AppAutoCAD.Application.ShowModalDialog(frmTracciato)
                        If frmTracciato.DialogResult <> DialogResult.OK Then
                            MsgBox("Selezione del tracciato annullata", MsgBoxStyle.Exclamation, "Verifica normativa")
                            Exit Sub
                        End If
                    Catch ex As System.Exception
                        MsgBox("Selezione tracciato - " & ex.Message, MsgBoxStyle.Exclamation, "Verifica normativa")
                        Exit Sub
                    End Try

                    ' Finds the chosen alignment by comparing each name with the combo text. If no
                    ' name matches, the loop ends with m_Alignment on the last alignment in the
                    ' collection.
                    For Each obj In Aliobjs
                        m_Alignment = tr.GetObject(obj, OpenMode.ForRead)
                        If m_Alignment.Name = frmTracciato.ComboTracciato.Text Then
                            Exit For
                        End If
                    Next
                    End Using
                Else
                    'solo un tracciato
                    m_Alignment = tr.GetObject(Aliobjs.Item(0), OpenMode.ForRead)
                End If

                ' Nothing was opened for write, so aborting only closes the transaction; verifica
                ' runs afterwards, outside it.
                tr.Abort()
            End Using

            If m_Alignment <> Nothing Then
                verifica(tipoCalcolo)
            End If
        Catch ex As System.Exception
            MsgBox("ERRORE GENERALE - " & ex.Message, MsgBoxStyle.Critical, "Verifica normativa")
        End Try

    End Sub

End Class
