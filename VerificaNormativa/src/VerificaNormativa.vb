' Provides a Civil 3D extension class that reads the active drawing, tests points against a fixed
' polygon zone, formats station values and writes check results to entities as XData. It also
' hosts a results form in a palette set and can zoom to, or edit, the elements of an alignment.
' GetCivilObject fills the document, database, editor and theme fields. The shared alignment field
' must be set before the palette, zoom and edit routines run, since each of them reads it. The
' palette set and its form are shared, so FormRisultatiAnalisi_Prepara builds them once and
' FormRisultatiAnalisi_Mostra then styles and shows them. Element tags take the 1-based form "n"
' or "n.m".
Imports System.ComponentModel
Imports System.Globalization
Imports Autodesk.Aec.PropertyData.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Aec.Land.DatabaseServices
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Settings
Imports System.Reflection
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Rebar
Imports System.Windows.Forms


<System.Runtime.Versioning.SupportedOSPlatform("windows")>
Partial Public Class VerificaNormativa
  Implements IExtensionApplication

  Private m_docCol As DocumentCollection
  Private m_doc As CivilDocument = Nothing
  Private m_Database As Autodesk.AutoCAD.DatabaseServices.Database = Nothing
  Private Shared m_Editor As Editor = Nothing
  ''' <summary>
  ''' Shared so that the Shared ZoomToSegment can read it. It must hold the alignment under check
  ''' before FormRisultatiAnalisi_Prepara, FormRisultatiAnalisi_Mostra, ZoomToSegment or
  ''' modificaElemento runs, since each of them reads it.
  ''' </summary>
  Private Shared m_Alignment As Alignment = Nothing
  Public Input_tipo_strada As String = Nothing
  Public Input_max_speed As Double = 0

  ''' <summary>
  ''' The palette set and the form are Shared, so they outlive any one instance of the class.
  ''' FormRisultatiAnalisi_Prepara fills the set only while its Count is 0.
  ''' </summary>
  Private Shared m_PaletteSet_ProfileCheck As New PaletteSet("CK Italia - Verifica Planimetrica")
  Private Shared myPalette As New FormMostraRisultatiAnalisi
  Private Shared m_ReportFileName As String = Nothing
  Public m_LargCorsia As Double
  Public m_DistAsseCiglio As Double
  Public m_RMax As Double
  ''' <summary>
  ''' Stays 1 until GetCivilObject copies COLORTHEME into it. FormRisultatiAnalisi_Mostra applies
  ''' the dark colours only when it is 0; any other value gives the light scheme.
  ''' </summary>
  Public m_tema As Integer = 1
  Public m_listaDati As List(Of datiEnt)

  Private myImages As ImageList = Nothing


  ' indica la tipologia di entita' già identificata

  Const N_Rettilineo_No_Curva_Prec As Int32 = 1 'indica un tratto rettilineo senza curva precedente
  Const N_Rettilineo_No_Curva_Succ As Int32 = 2 'indica un tratto rettilineo senza curva successiva
  Const N_Rettilineo_No_Curva_2_Prec As Int32 = 3 'indica un tratto rettilineo senza curva al successivo +- precedente
  Const N_Rettilineo_No_Curva_2_Succ As Int32 = 4 'indica un tratto rettilineo senza curva al successivo +-  successivo
  Const N_Rettilineo_Connesso_direttamente_a_Curva As Int32 = 5
  ''' <summary>
  ''' Used as the minimum size of both the form and the palette set, and also to centre the set on
  ''' the primary screen.
  ''' </summary>
  Const FormRisultatiAnalisiSizeX As Int32 = 1007
  Const FormRisultatiAnalisiSizeY As Int32 = 838

  ''' <summary>
  ''' Parallel to l_min: the entry at index i of l_min belongs to the speed at index i here, so 80
  ''' pairs with 90. A value of -1 marks speeds that have no entry.
  ''' </summary>
  Public l_min_vel() As Integer = {0, 10, 20, 30, 40, 50, 60, 70, 80, 90, 100, 110, 120, 130, 140, 150}
  Public l_min() As Integer = {-1, -1, -1, -1, 30, 40, 50, 65, 90, 115, 150, 190, 250, 300, 360, -1}
  Public m_ProfiloVel As Profile = Nothing

  ''' <summary>
  ''' Closed ring of (X, Y) rows; InZonaEvitare_v2 joins the last row back to the first through its
  ''' Mod. InZonaEvitare declares a local table with the same rows, so an edit here does not reach
  ''' it.
  ''' </summary>
  Private PolygonZonaEvitare(,) As Double = {
  {11.970094, 0.000000},
  {12.549140, 0.540012},
  {13.203733, 1.144929},
  {15.207928, 3.004634},
  {17.659319, 5.266858},
  {20.363310, 7.764897},
  {22.226334, 9.518006},
  {22.954591, 10.195485},
  {24.949310, 11.839216},
  {27.787250, 14.125694},
  {28.501475, 14.692205},
  {29.619608, 15.534583},
  {31.096629, 16.521714},
  {32.778033, 17.631187},
  {34.171273, 18.542474},
  {36.324107, 19.892565},
  {42.669924, 23.271384},
  {52.757211, 29.253119},
  {56.278785, 31.529376},
  {61.100273, 35.117909},
  {66.651453, 39.206879},
  {73.593216, 43.417990},
  {76.112426, 44.728713},
  {81.035756, 47.080432},
  {82.228499, 47.607749},
  {85.517539, 48.998266},
  {93.205709, 51.534071},
  {100.000000, 53.179788},
  {100.000000, 0.000000}}

  Private Const Entita_Prec As Integer = -1
  Private Const Entita_Succ As Integer = 1

  Private Const TrovataSpirale As Integer = 1
  Private Const NonTrovataSpirale As Integer = 0
  Private Const NonSoCosaHoTrovato As Integer = -1

  Public Sub Initialize() Implements IExtensionApplication.Initialize

  End Sub

  Public Sub Terminate() Implements IExtensionApplication.Terminate

  End Sub


  ''' <summary>
  ''' Copies the active document collection, COLORTHEME, the editor, the Civil document and the
  ''' database into the fields, in that order. On any failure it shows one message; fields assigned
  ''' before the failing call keep their new values and the rest keep their old ones.
  ''' </summary>
  Public Sub GetCivilObject()
    Try
      m_docCol = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager() ' current Document Collection
      m_tema = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("COLORTHEME")
      m_Editor = m_docCol.MdiActiveDocument.Editor
      m_doc = CivilApplication.ActiveDocument
      m_Database = m_docCol.MdiActiveDocument.Database
    Catch
      MsgBox("Error getting Civil 3D objects", vbCritical, "Verifica normativa")
    End Try
  End Sub

  ''' <summary>
  ''' Runs InZonaEvitare_v2 on the point and discards the result.
  ''' </summary>
  Public Sub test(ByVal X As Double, ByVal Y As Double)

    Dim y_n As Boolean

    y_n = InZonaEvitare_v2(X, Y)

  End Sub

  Public Structure SimplePoint
    Public X As Double
    Public Y As Double
  End Structure

  ''' <summary>
  ''' Winding test: each edge is shifted so that the point sits at the origin, and the signed angle
  ''' the edge subtends is summed. The sum is near 0 for a point outside and near plus or minus 2π
  ''' for a point inside, so comparing its magnitude with π separates the two cases. The result is
  ''' the same whichever way the ring runs.
  ''' </summary>
  Public Function InZonaEvitare_v2(ByVal ptX As Double, ByVal ptY As Double) As Boolean

    Dim i, j As Integer
    Dim angolotot As Double
    Dim p1, p2, pt As SimplePoint

    angolotot = 0

    pt.X = ptX
    pt.Y = ptY

    'Estraggo gli estremi
    i = PolygonZonaEvitare.GetUpperBound(0)

    ' The expression (j + 1) Mod (i + 1) turns the index after the last row into 0, so the closing
    ' edge from the last vertex back to the first is included in the sum.
    For j = 0 To i
      p1.X = PolygonZonaEvitare(j, 0) - pt.X
      p1.Y = PolygonZonaEvitare(j, 1) - pt.Y
      p2.X = PolygonZonaEvitare((j + 1) Mod (i + 1), 0) - pt.X
      p2.Y = PolygonZonaEvitare((j + 1) Mod (i + 1), 1) - pt.Y
      angolotot = angolotot + Angle2D_v2(p1.X, p1.Y, p2.X, p2.Y)
    Next j

    ' Vedo se il punto è dentro o fuori dal poligono
    If (System.Math.Abs(angolotot) < System.Math.PI) Then
      InZonaEvitare_v2 = False
    Else
      InZonaEvitare_v2 = True
    End If

  End Function

  ''' <summary>
  ''' Signed angle from vector (x1, y1) to vector (x2, y2), brought into the range -π to π so that
  ''' each edge contributes its short turn rather than the long way round.
  ''' </summary>
  Public Function Angle2D_v2(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double

    Dim anglediff As Double

    anglediff = System.Math.Atan2(y1, x1)

    Angle2D_v2 = System.Math.Atan2(y2, x2) - anglediff

    While (Angle2D_v2 > System.Math.PI)
      Angle2D_v2 -= 2 * System.Math.PI
    End While

    ' Example: going from 170° to -170° gives a raw difference of -340°; adding 360° gives +20°,
    ' the short turn across the negative X axis.
    While (Angle2D_v2 < -System.Math.PI)
      Angle2D_v2 += 2 * System.Math.PI
    End While

  End Function

  ''' <summary>
  ''' Same winding test as InZonaEvitare_v2, run on a local copy of the ring, returning 1 for inside
  ''' and 0 for outside. A point whose Y exceeds its X is first reflected across the line y = x, so
  ''' the zone tested is the ring together with its mirror image across that line.
  ''' </summary>
  Public Function InZonaEvitare(ByVal pt_X As Double, ByVal pt_Y As Double) As Integer

    Dim i, j As Integer
    Dim angolotot As Double
    Dim p1x, p2x, p1y, p2y As Double

    Dim PolygonZonaEvitare(,) As Double = {
  {11.970094, 0.000000},
  {12.549140, 0.540012},
  {13.203733, 1.144929},
  {15.207928, 3.004634},
  {17.659319, 5.266858},
  {20.363310, 7.764897},
  {22.226334, 9.518006},
  {22.954591, 10.195485},
  {24.949310, 11.839216},
  {27.787250, 14.125694},
  {28.501475, 14.692205},
  {29.619608, 15.534583},
  {31.096629, 16.521714},
  {32.778033, 17.631187},
  {34.171273, 18.542474},
  {36.324107, 19.892565},
  {42.669924, 23.271384},
  {52.757211, 29.253119},
  {56.278785, 31.529376},
  {61.100273, 35.117909},
  {66.651453, 39.206879},
  {73.593216, 43.417990},
  {76.112426, 44.728713},
  {81.035756, 47.080432},
  {82.228499, 47.607749},
  {85.517539, 48.998266},
  {93.205709, 51.534071},
  {100.000000, 53.179788},
  {100.000000, 0.000000}}

    'Estraggo gli estremi
    i = PolygonZonaEvitare.GetUpperBound(0)

    angolotot = 0

    ' Example: the point (5, 30) is tested as (30, 5).
    If pt_Y > pt_X Then
      Dim tmp As Double = pt_X
      pt_X = pt_Y
      pt_Y = tmp
    End If

    ' The ring here runs over rows 0 to i and wraps back to row 0 through Mod (i + 1), as in
    ' InZonaEvitare_v2.
    For j = 0 To i
      p1x = PolygonZonaEvitare(j, 0) - pt_X
      p1y = PolygonZonaEvitare(j, 1) - pt_Y
      p2x = PolygonZonaEvitare((j + 1) Mod (i + 1), 0) - pt_X
      p2y = PolygonZonaEvitare((j + 1) Mod (i + 1), 1) - pt_Y

      ' A vertex coinciding exactly with the point returns 1 (inside) immediately. Atan2 already
      ' gives the angle of a vertex straight above or below the point.
      If (p1x = 0 And p1y = 0) Or (p2x = 0 And p2y = 0) Then
        InZonaEvitare = 1
        Exit Function
      End If

      angolotot = angolotot + Angle2D(p1x, p1y, p2x, p2y)
    Next j

    ' Vedo se il punto è dentro o fuori dal poligono
    If (System.Math.Abs(angolotot) < System.Math.PI) Then
      InZonaEvitare = 0
    Else
      InZonaEvitare = 1
    End If

  End Function

  ''' <summary>
  ''' Same normalisation as Angle2D_v2, written with a local variable and Return; InZonaEvitare
  ''' calls this one.
  ''' </summary>
  Public Function Angle2D(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double

    Dim anglediff As Double
    Dim angolo As Double

    anglediff = System.Math.Atan2(y1, x1)
    angolo = System.Math.Atan2(y2, x2) - anglediff

    While (angolo > System.Math.PI)
      angolo -= 2 * System.Math.PI
    End While
    While (angolo < -System.Math.PI)
      angolo += 2 * System.Math.PI
    End While
    Return angolo

  End Function

  Public Shared Function ReportFileName() As String
    Return m_ReportFileName
  End Function
  ''' <summary>
  ''' Stores the data under the application name C3DCKIT as a 1001 group followed by two 1000
  ''' strings: "T=" plus tipo, and "V=" plus vel rounded to a whole number, so 49.6 is stored as
  ''' V=50. Assigning XData replaces any earlier C3DCKIT group on the entity. Nothing is caught
  ''' here, so an error reaches the caller.
  ''' </summary>
  Public Function WriteObjectXDATA(ByVal id As ObjectId, ByVal tipo As String, ByVal vel As Double) As Boolean

    Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
    Dim db As Autodesk.AutoCAD.DatabaseServices.Database = doc.Database


    'usa una transazione attiva
    Using doc.LockDocument()

      ' Commit runs before Return. An exception leaves the Using block without Commit, and the
      ' transaction is rolled back.
      Using tx As Transaction = db.TransactionManager.StartTransaction()

        'Accede alla tabella REGAPPTABLERECORD e aggiunge l'applicazione se non esiste
        Dim rat As RegAppTable = tx.GetObject(db.RegAppTableId, OpenMode.ForWrite)

        'Se non contiene i dati della verifica, crea il record per l'applicazione
        If Not rat.Has("C3DCKIT") Then
          ' AutoCAD accepts XData only under a registered application name, so the name is added
          ' to the RegApp table the first time it is needed.
          Dim ratr As New RegAppTableRecord With {
            .Name = "C3DCKIT"
          }
          rat.Add(ratr)
          ' Registers the new record with the transaction so that it is committed together with
          ' the table.
          tx.AddNewlyCreatedDBObject(ratr, True)
        End If

        'Preleva l'entita'
        Dim ent As Autodesk.AutoCAD.DatabaseServices.Entity = tx.GetObject(id, OpenMode.ForWrite)

        'controlla se l'entita' ha XDATA
        Dim xdata As ResultBuffer = ent.GetXDataForApplication("C3DCKIT")

        'formatta l'xdata
        Dim xdataitem() As TypedValue = {
          New TypedValue(1001, "C3DCKIT"),
          New TypedValue(1000, "T=" & tipo),
          New TypedValue(1000, "V=" & vel.ToString("F0"))
        }

        'Aggiunge l'xdata formattato all'entita'
        ent.XData = New ResultBuffer(xdataitem)

        'Commit della transazione
        tx.Commit()
        Return True
      End Using
    End Using

  End Function

  ''' <summary>
  ''' Writes msg to the command line on a new line, locking the document so the write also works
  ''' outside a command.
  ''' </summary>
  Private Sub ScriviMsgRigaComando(ByVal msg As String)


    Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
    Dim ed As Editor = doc.Editor

    Using doc.LockDocument()
      ed.WriteMessage(vbCrLf + msg)
    End Using

  End Sub

  ''' <summary>
  ''' Formats p as thousands, "+", then three digits, a dot and two more digits, truncating rather
  ''' than rounding. Example: 1234.567 gives k = 1.234567; its fraction digits 234567 are padded to
  ''' 23456700000, giving 1+234.56. A value of -500 gives -0+500.00.
  ''' </summary>
  Public Function ScriviProgressiva(ByVal p As Double) As String

    Dim k As Double
    Dim parteDec As String

    k = p / 1000
    ' InvariantCulture guarantees a "." separator, so the "0." prefix strip on the next line
    ' also works under an Italian culture that writes "0,5". The fixed-point format keeps a small
    ' fraction such as 0.00005 out of exponent notation.
    parteDec = System.Math.Abs(k - System.Math.Truncate(k)).ToString("0.###############", CultureInfo.InvariantCulture)
    ' Removing the leading "0." leaves only the fraction digits. The five zeros make the five
    ' characters read below always present: a zero fraction gives "000000", so 1000 formats as
    ' 1+000.00.
    parteDec = parteDec.Replace("0.", "") + "00000"

    ' Both branches use the absolute integer part and add the sign by hand. That is why values
    ' between -1000 and 0 still show as -0+...
    If p >= 0 Then
      Return System.Convert.ToString(System.Math.Abs(System.Math.Truncate(k))) + "+" + parteDec.Substring(0, 3) + "." + parteDec.Substring(3, 2)
    Else
      Return "-" + System.Convert.ToString(System.Math.Abs(System.Math.Truncate(k))) + "+" + parteDec.Substring(0, 3) + "." + parteDec.Substring(3, 2)
    End If

  End Function


#Region "Analisi profili"

  ''' <summary>
  ''' On first use it builds the image list, configures the palette set, adds the form and returns
  ''' False. Later calls only clear the result tree and return True. m_Alignment must be set
  ''' beforehand, since its name fills the text box.
  ''' </summary>
  Public Function FormRisultatiAnalisi_Prepara() As Boolean

    Dim Paletta_Presente As Boolean = False

    If m_PaletteSet_ProfileCheck.Count > 0 Then
      Paletta_Presente = True
    End If

    If (Not Paletta_Presente) Then
      myPalette.MinimumSize = New Size(FormRisultatiAnalisiSizeX, FormRisultatiAnalisiSizeY)
      myImages = New ImageList

      ' The keys are names that tree nodes can use through ImageKey. Each icon comes from an
      ' embedded resource through GetIcon.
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
      myPalette.TreeViewRisultati.ImageList = myImages

      myPalette.TextBoxNomeTracciato.Text = m_Alignment.Name

      m_PaletteSet_ProfileCheck.Icon = GetIcon("italia.ico")
      m_PaletteSet_ProfileCheck.Dock = DockSides.None
      ' Flag values are combined with +, which gives the same result as Or here because each flag
      ' is a distinct bit.
      m_PaletteSet_ProfileCheck.DockEnabled = DockSides.Left + DockSides.Right
      m_PaletteSet_ProfileCheck.Size = New Size(600, 550)
      m_PaletteSet_ProfileCheck.Style = PaletteSetStyles.ShowPropertiesMenu + PaletteSetStyles.ShowAutoHideButton + PaletteSetStyles.ShowCloseButton
      m_PaletteSet_ProfileCheck.Opacity = 100
      m_PaletteSet_ProfileCheck.MinimumSize = New Size(FormRisultatiAnalisiSizeX, FormRisultatiAnalisiSizeY)
      m_PaletteSet_ProfileCheck.Add("Verifica Normativa", myPalette)

    Else
      myPalette.TreeViewRisultati.Nodes.Clear()
    End If
    Return Paletta_Presente

  End Function

  ''' <summary>
  ''' Applies the dark scheme when m_tema is 0 and the light scheme otherwise, refreshes the
  ''' alignment name, then shows the set undocked and centred on the primary screen.
  ''' </summary>
  Public Sub FormRisultatiAnalisi_Mostra()

    If m_tema = 0 Then

      myPalette.BackColor = Color.FromArgb(33, 40, 48)

      myPalette.dgProgressive.EnableHeadersVisualStyles = False
      myPalette.dgProgressive.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(46, 52, 64)
      myPalette.dgProgressive.ColumnHeadersDefaultCellStyle.ForeColor = Color.FromArgb(255, 255, 255)
      myPalette.dgProgressive.DefaultCellStyle.BackColor = Color.FromArgb(59, 68, 83)
      myPalette.dgProgressive.DefaultCellStyle.ForeColor = Color.FromArgb(128, 128, 128)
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
      myPalette.lblTipoEnt.ForeColor = Color.FromArgb(255, 255, 255)
      myPalette.GroupBoxDatiGeometrici.ForeColor = Color.FromArgb(255, 255, 255)
      myPalette.GroupBoxDatiEditabili.ForeColor = Color.FromArgb(255, 255, 255)
      myPalette.GroupBoxVerifiche.ForeColor = Color.FromArgb(255, 255, 255)
      myPalette.TextBoxNomeTracciato.BackColor = Color.FromArgb(59, 68, 83)
      myPalette.TextBoxNomeTracciato.ForeColor = Color.FromArgb(255, 255, 255)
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
      myPalette.lblTipoEnt.ForeColor = Color.FromArgb(0, 0, 0)
      myPalette.GroupBoxDatiGeometrici.ForeColor = Color.FromArgb(0, 0, 0)
      myPalette.GroupBoxDatiEditabili.ForeColor = Color.FromArgb(0, 0, 0)
      myPalette.GroupBoxVerifiche.ForeColor = Color.FromArgb(0, 0, 0)
      myPalette.TextBoxNomeTracciato.BackColor = Color.FromArgb(255, 255, 255)
      myPalette.TextBoxNomeTracciato.ForeColor = Color.FromArgb(0, 0, 0)
      myPalette.ButtonOpenReport.BackColor = Color.FromArgb(245, 245, 245)
      myPalette.ButtonOpenReport.ForeColor = Color.FromArgb(0, 0, 0)
      myPalette.ButtonRefreshReport.BackColor = Color.FromArgb(245, 245, 245)
      myPalette.ButtonRefreshReport.ForeColor = Color.FromArgb(0, 0, 0)

    End If

    myPalette.TextBoxNomeTracciato.Text = m_Alignment.Name

    ' Show the PaletteSet
    m_PaletteSet_ProfileCheck.Visible = True
    m_PaletteSet_ProfileCheck.Dock = DockSides.None


    Dim screenWorkingAreaSize As Point2d = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("SCREENSIZE")

    ' The offsets are Doubles converted to Integers with banker's rounding. On a 1920 by 1080
    ' screen, (1920 - 1007) / 2 = 456.5 becomes 456, and (1080 - 838) / 2 gives 121.
    m_PaletteSet_ProfileCheck.Location = New Point((Screen.PrimaryScreen.Bounds.Width - FormRisultatiAnalisiSizeX) / 2,
                                                   (Screen.PrimaryScreen.Bounds.Height -
                                                    FormRisultatiAnalisiSizeY) / 2)


    m_PaletteSet_ProfileCheck.Visible = True


  End Sub


  ''' <summary>
  ''' Cached with its trailing dot so that GetIcon can put it directly in front of a resource file
  ''' name.
  ''' </summary>
  Private Shared nomeAssembly As String
  Public Shared Function AssemblyName() As String
    If nomeAssembly Is Nothing Then
      nomeAssembly = [Assembly].GetExecutingAssembly().GetName().Name & "."
    End If
    Return nomeAssembly
  End Function
  ''' <summary>
  ''' Loads an icon from the embedded resource named by the assembly name, a dot and the file name.
  ''' ".ico" is appended when the name lacks it, checked case-insensitively, so "italia" and
  ''' "italia.ico" find the same resource. Returns Nothing when no such resource exists.
  ''' </summary>
  Public Function GetIcon(ByVal IconName As String) As System.Drawing.Icon

    Dim myAssembly As Assembly = [Assembly].GetExecutingAssembly()
    Dim iconFile As String = IconName
    If InStr(iconFile.ToLower(), ".ico") <= 0 Then
      iconFile = iconFile & ".ico"
    End If
    Dim name As String = AssemblyName() + iconFile
    Dim stream As System.IO.Stream = myAssembly.GetManifestResourceStream(name)
    If stream IsNot Nothing Then
      Return New System.Drawing.Icon(stream)
    End If
    Return Nothing
  End Function


  ''' <summary>
  ''' Zooms to the element tagged idx, converting the 1-based parts to indexes: "3.2" takes the
  ''' entity of order 2 and its sub-entity at index 1. Any exception, such as one from a non-numeric
  ''' tag, is swallowed and the view stays as it was.
  ''' </summary>
  Public Shared Sub ZoomToSegment(ByVal idx As String)

    Dim elemento As AlignmentCurve
    elemento = Nothing
    Dim alignSubEnt As AlignmentSubEntity


    Try
      If idx.Contains(".") = True Then

        elemento = m_Alignment.Entities.GetEntityByOrder(CInt(idx.Substring(0, idx.IndexOf("."))) - 1)
        If Not elemento Is Nothing Then
          alignSubEnt = elemento(CInt(idx.Substring(idx.IndexOf(".") + 1)) - 1)
          If Not (alignSubEnt Is Nothing) Then
            ZoomToWindow(alignSubEnt.StartPoint, alignSubEnt.EndPoint)
          End If
        End If
      Else
        elemento = m_Alignment.Entities.GetEntityByOrder(CInt(idx) - 1)
        If Not elemento Is Nothing Then
          ZoomToWindow(elemento.StartPoint, elemento.EndPoint)
        End If
      End If

    Catch ex As System.Exception
    End Try

  End Sub

  ''' <summary>
  ''' Sets the radius of the arc tagged pos, "n" for the n-th entity or "n.m" for its m-th
  ''' sub-entity, 1-based as in ZoomToSegment. valore is parsed with the current culture, as the
  ''' palette wrote it.
  ''' </summary>
  Public Sub modificaRaggio(ByVal pos As String, ByVal valore As String)
    modificaElemento(pos, Sub(el) el.Radius = CDbl(valore))
  End Sub

  ''' <summary>
  ''' Sets the parameter A of the spiral tagged pos, as modificaRaggio does for arcs. For a
  ''' clothoid the radius it joins is kept, so its length becomes A²/R.
  ''' </summary>
  Public Sub modificaParA(ByVal pos As String, ByVal valore As String)
    modificaElemento(pos, Sub(el) el.A = CDbl(valore))
  End Sub

  ''' <summary>
  ''' Applies the change, late bound, to the element tagged pos and commits it. Any failure, a
  ''' tag whose element lacks the property included, changes nothing.
  ''' </summary>
  Private Sub modificaElemento(ByVal pos As String, ByVal modifica As Action(Of Object))
    Try
      Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
      Dim tag() As String = pos.Split("."c)
      ' The palette runs outside a command, so the document is locked for the change.
      Using doc.LockDocument()
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
          ' The alignment is reopened for write inside this transaction through the ObjectId of
          ' the shared field.
          Dim tracciato As Alignment = tr.GetObject(m_Alignment.ObjectId, OpenMode.ForWrite)
          Dim ent As AlignmentEntity = tracciato.Entities.GetEntityByOrder(CInt(tag(0)) - 1)
          ' With a second part the lambda receives that sub-entity, so "2.3" passes the third
          ' sub-entity of the second entity; otherwise it receives the entity itself.
          modifica(If(tag.Length > 1, ent(CInt(tag(1)) - 1), ent))
          tr.Commit()
        End Using
      End Using
    Catch ex As System.Exception
      MsgBox("Soluzione impossibile", MsgBoxStyle.Exclamation, "Verifica normativa")
    End Try
  End Sub

  ''' <summary>
  ''' Sets the view to the axis-aligned box spanned by the two points: A(100, 50) and B(40, 90) give
  ''' width 60, height 40 and centre (70, 70). Only AutoCAD runtime exceptions are reported here;
  ''' any other exception reaches the caller.
  ''' </summary>
  Private Shared Sub ZoomToWindow(ByVal PointA As Point2d, ByVal PointB As Point2d)

    Try
      Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
      Dim db As Autodesk.AutoCAD.DatabaseServices.Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
      Dim vista As ViewTableRecord = ed.GetCurrentView
      Using trans As Transaction = db.TransactionManager.StartTransaction
        ' Moving the target to the origin makes the centre point, given in view coordinates, match
        ' the drawing coordinates for a plan view.
        vista.Target = New Point3d(0, 0, 0)
        vista.Width = Math.Abs(PointB.X - PointA.X)
        vista.Height = Math.Abs(PointB.Y - PointA.Y)
        vista.CenterPoint = New Point2d(Math.Min(PointA.X, PointB.X) + vista.Width / 2,
                                        Math.Min(PointA.Y, PointB.Y) + vista.Height / 2)
        ed.SetCurrentView(vista)

        trans.Commit()
      End Using
    Catch ex As Autodesk.AutoCAD.Runtime.Exception
      MsgBox(ex.Message, MsgBoxStyle.Exclamation, "ZOOMTO")
    End Try


  End Sub

#End Region

End Class
