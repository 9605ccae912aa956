' Works out a speed for the spirals of the current Civil 3D alignment from cant-transition data,
' and includes a helper that takes the smallest of four speeds rounded down to a step of 5.
' verificaCriteriRanghi walks the alignment entities in order. It keeps those whose design-speed
' range includes the requested section number and passes each clothoid spiral to calcolaVmax, or
' to calcolaVmaxM for the middle spiral of a compound curve, with a flag for which side of its arc
' the spiral lies on. calcolaVmax matches the spiral to a cant curve by station, derives a cant
' change and a cant-deficiency change, and turns them into a speed using coef and the spiral
' length. The alignment is shared through m_Alignment and m_Database, GetCivilObject is called
' before the transaction opens, and the transaction is only read from and then aborted.
Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices

Imports acad = Autodesk.AutoCAD.ApplicationServices.Application
Imports acCore = Autodesk.AutoCAD.Internal.Utils
Imports acDoc = Autodesk.AutoCAD.ApplicationServices.Document
Imports acDocMgr = Autodesk.AutoCAD.ApplicationServices.DocumentCollection
Imports acEd = Autodesk.AutoCAD.EditorInput

Imports OutCmnt = Autodesk.AutoCAD.Internal.OutputHelper
Imports System.Runtime.InteropServices.Marshal
Imports Autodesk.Civil

Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.VisualBasic.Devices
Imports System.Windows.Forms
Partial Public Class mirafen
	Implements Autodesk.AutoCAD.Runtime.IExtensionApplication


	''' <summary>
	''' Takes the smallest of the four values and floors it to a multiple of 5 by scanning the bands
	''' [0,5), [5,10) … [1000,1005); e.g. 87.3, 92, 110 and 95 give 85. A minimum below 0, at or
	''' above 1005, or NaN fits no band and is returned unchanged.
	''' </summary>
	Public Function vminRango(v1 As Double, v2 As Double, v3 As Double, v4 As Double) As Double
		Dim v As Double = v1
		If v2 < v Then v = v2
		If v3 < v Then v = v3
		If v4 < v Then v = v4
		For i = 0 To 1000 Step 5
			If v >= i And v < i + 5 Then
				v = i
				Exit For
			End If
		Next
		vminRango = v
	End Function
	''' <summary>
	''' Returns the lowest speed computed over the clothoid spirals that belong to section
	''' numTratta. The value stays 9999 when m_Alignment is Nothing, when either XDATA value is
	''' empty, when no spiral qualifies, or when an error stops the scan before any spiral is
	''' checked. coef and DI go unchanged to the speed formulas.
	''' </summary>
	Public Function verificaCriteriRanghi(numTratta As String, coef As Double, DI As String) As Double
		verificaCriteriRanghi = 9999
		If m_Alignment <> Nothing Then
			GetCivilObject()
			Using tr As Transaction = m_Database.TransactionManager.StartTransaction()
				' Reopens the alignment through this transaction so that its entities, design
				' speeds and cant curves are read through it.
				m_Alignment = tr.GetObject(m_Alignment.ObjectId, OpenMode.ForRead)
				Dim n As Integer = 0

				Try
					Dim lastSegment = m_Alignment.Entities.Count - 1
					Dim ds As DesignSpeedCollection = m_Alignment.DesignSpeeds
					Dim tipologiaStrada As String = ReadObjectXDATA("T")
					' The 'Tratta' + numTratta entry is the comma-separated parameter list that
					' calcolaVmax parses. The 'T' entry decides whether the 1.11 factor applies.
					Dim tipoTratta As String = ReadObjectXDATA("Tratta" & numTratta)

					If tipologiaStrada <> "" And tipoTratta <> "" Then
						For i = 0 To lastSegment Step 1
							' n keeps the current entity index so the error message can name the
							' segment that failed.
							n = i
							'Proprietà comuni a tutti gli elementi di tracciato...
							Dim aee As AlignmentEntity = m_Alignment.Entities.GetEntityByOrder(i)
							Dim vmax As Double
							Dim staInizio As Double = aee(0).StartStation
							Try
								vmax = ds.GetDesignSpeed(staInizio).Value
							Catch
							End Try

							'...e proprietà specifiche del singolo elemento in base al tipo
							Select Case aee.EntityType

								' A standalone spiral is checked as an exit ('f') when the entity
								' before it is an arc, otherwise as an entry ('i') when the entity
								' after it is an arc. With no adjacent arc it is skipped.
								Case AlignmentEntityType.Spiral
									Dim aeSubCurve As AlignmentSCS = Nothing
									Dim aeSC As AlignmentSpiral = Nothing
									Dim ppdNumStart As Integer = 0
									Dim ppdNumEnd As Integer = 0

									' If the entity cannot be cast to AlignmentSpiral, the cast
									' throws and the station lookup runs on it as an AlignmentSCS
									' instead.
									Try
										aeSC = CType(aee, AlignmentSpiral)

										' Finds the design-speed interval ds(k)..ds(k+1) that
										' holds each end. E.g. speeds at stations 0 (#1), 500 (#2)
										' and 1200 (#3) with a spiral from 450 to 620 give start
										' #1 and end #2. A start exactly on a speed station takes
										' the later interval because the loop continues, while the
										' end takes the first match and exits.
										For k = 0 To ds.Count - 2
											If aeSC.StartStation >= ds(k).Station And aeSC.StartStation <= ds(k + 1).Station Then
												ppdNumStart = ds(k).SpeedNumber
											End If
											If aeSC.EndStation >= ds(k).Station And aeSC.EndStation <= ds(k + 1).Station Then
												ppdNumEnd = ds(k).SpeedNumber
												Exit For
											End If
										Next

									Catch
										aeSubCurve = CType(aee, AlignmentSCS)

										For kj = 0 To ds.Count - 2
											If aeSubCurve.StartStation >= ds(kj).Station And aeSubCurve.StartStation <= ds(kj + 1).Station Then
												ppdNumStart = ds(kj).SpeedNumber
											End If
											If aeSubCurve.EndStation >= ds(kj).Station And aeSubCurve.EndStation <= ds(kj + 1).Station Then
												ppdNumEnd = ds(kj).SpeedNumber
												Exit For
											End If
										Next
									End Try

									' An end past the last design-speed station fits no interval,
									' so it falls back to the last speed number. With a single
									' design speed the loop does not run and both ends take that
									' speed.
									If ppdNumStart = 0 Then ppdNumStart = ds.Last.SpeedNumber
									If ppdNumEnd = 0 Then ppdNumEnd = ds.Last.SpeedNumber
									' Work is done only when numTratta equals one of the speed
									' numbers the entity spans. ds(kk - 1) requires speed numbers
									' that start at 1 and follow collection order.
									For kk = ppdNumStart To ppdNumEnd
										If numTratta = kk.ToString Then
											Dim Vmaxstrada = ds(kk - 1).Value
											' For this road type the section's design speed is
											' raised by 11% before it is passed on, e.g. 100
											' becomes 111.
											If tipologiaStrada = "Circolazione Eterotachica" Then Vmaxstrada *= 1.11


											If i > 0 AndAlso m_Alignment.Entities.GetEntityByOrder(i - 1).EntityType = AlignmentEntityType.Arc Then
												Dim vmaxClotoide = calcolaVmax(aeSC, Vmaxstrada, coef, DI, "f", tipoTratta)
												If vmaxClotoide < verificaCriteriRanghi Then verificaCriteriRanghi = vmaxClotoide
											ElseIf i < lastSegment AndAlso m_Alignment.Entities.GetEntityByOrder(i + 1).EntityType = AlignmentEntityType.Arc Then
												Dim vmaxClotoide = calcolaVmax(aeSC, Vmaxstrada, coef, DI, "i", tipoTratta)
												If vmaxClotoide < verificaCriteriRanghi Then verificaCriteriRanghi = vmaxClotoide
											End If
										End If
									Next
								' SpiralIn exists for SCS and SC and is checked as an entry ('i').
								' SpiralOut exists for SCS and CS and is checked as an exit ('f').
								' Only clothoid spirals are evaluated.
								Case AlignmentEntityType.SpiralCurveSpiral, AlignmentEntityType.SpiralCurve, AlignmentEntityType.CurveSpiral

									Dim ae As AlignmentSCS = CType(aee, AlignmentSCS)
									Dim ppdNumStart As Integer = 0
									Dim ppdNumEnd As Integer = 0


									For k = 0 To ds.Count - 2
										If ae.StartStation >= ds(k).Station And ae.StartStation <= ds(k + 1).Station Then
											ppdNumStart = ds(k).SpeedNumber
										End If
										If ae.EndStation >= ds(k).Station And ae.EndStation <= ds(k + 1).Station Then
											ppdNumEnd = ds(k).SpeedNumber
											Exit For
										End If
									Next
									If ppdNumStart = 0 Then ppdNumStart = ds.Last.SpeedNumber
									If ppdNumEnd = 0 Then ppdNumEnd = ds.Last.SpeedNumber

									For kk = ppdNumStart To ppdNumEnd
										If numTratta = kk.ToString Then
											Dim Vmaxstrada = ds(kk - 1).Value
											If tipologiaStrada = "Circolazione Eterotachica" Then Vmaxstrada *= 1.11

											If aee.EntityType = AlignmentEntityType.SpiralCurveSpiral Or aee.EntityType = AlignmentEntityType.SpiralCurve Then
												Dim Spir As AlignmentSubEntitySpiral = ae.SpiralIn
												If ae.SpiralIn.SpiralDefinition = SpiralType.Clothoid Then
													Dim vmaxClothoid = calcolaVmax(Spir, Vmaxstrada, coef, DI, "i", tipoTratta)
													If vmaxClothoid < verificaCriteriRanghi Then verificaCriteriRanghi = vmaxClothoid
												End If
											End If
											If aee.EntityType = AlignmentEntityType.SpiralCurveSpiral Or aee.EntityType = AlignmentEntityType.CurveSpiral Then
												Dim Spir As AlignmentSubEntitySpiral = ae.SpiralOut
												If ae.SpiralOut.SpiralDefinition = SpiralType.Clothoid Then
													Dim vmaxClothoid = calcolaVmax(Spir, Vmaxstrada, coef, DI, "f", tipoTratta)
													If vmaxClothoid < verificaCriteriRanghi Then verificaCriteriRanghi = vmaxClothoid
												End If
											End If
										End If
									Next

								' With two arcs and four spirals, spirals 1 and 3 lead into an arc
								' and use 'i', while spirals 2 and 4 lead out of an arc and use
								' 'f'.
								Case AlignmentEntityType.SpiralCurveSpiralSpiralCurveSpiral

									Dim ae As AlignmentSCSSCS = CType(aee, AlignmentSCSSCS)
									Dim ppdNumStart As Integer = 0
									Dim ppdNumEnd As Integer = 0

									For k = 0 To ds.Count - 2
										If ae.StartStation >= ds(k).Station And ae.StartStation <= ds(k + 1).Station Then
											ppdNumStart = ds(k).SpeedNumber
										End If
										If ae.EndStation >= ds(k).Station And ae.EndStation <= ds(k + 1).Station Then
											ppdNumEnd = ds(k).SpeedNumber
											Exit For
										End If
									Next
									If ppdNumStart = 0 Then ppdNumStart = ds.Last.SpeedNumber
									If ppdNumEnd = 0 Then ppdNumEnd = ds.Last.SpeedNumber

									For kk = ppdNumStart To ppdNumEnd
										If numTratta = kk.ToString Then
											Dim Vmaxstrada = ds(kk - 1).Value
											If tipologiaStrada = "Circolazione Eterotachica" Then Vmaxstrada *= 1.11
											Dim Spir As AlignmentSubEntitySpiral = ae.Spiral1
											If ae.Spiral1.SpiralDefinition = SpiralType.Clothoid Then
												Dim vmaxClothoid = calcolaVmax(Spir, Vmaxstrada, coef, DI, "i", tipoTratta)
												If vmaxClothoid < verificaCriteriRanghi Then verificaCriteriRanghi = vmaxClothoid
											End If
											Spir = ae.Spiral2
											If ae.Spiral2.SpiralDefinition = SpiralType.Clothoid Then
												Dim vmaxClothoid = calcolaVmax(Spir, Vmaxstrada, coef, DI, "f", tipoTratta)
												If vmaxClothoid < verificaCriteriRanghi Then verificaCriteriRanghi = vmaxClothoid
											End If
											Spir = ae.Spiral3
											If ae.Spiral3.SpiralDefinition = SpiralType.Clothoid Then
												Dim vmaxClothoid = calcolaVmax(Spir, Vmaxstrada, coef, DI, "i", tipoTratta)
												If vmaxClothoid < verificaCriteriRanghi Then verificaCriteriRanghi = vmaxClothoid
											End If
											Spir = ae.Spiral4
											If ae.Spiral4.SpiralDefinition = SpiralType.Clothoid Then
												Dim vmaxClothoid = calcolaVmax(Spir, Vmaxstrada, coef, DI, "f", tipoTratta)
												If vmaxClothoid < verificaCriteriRanghi Then verificaCriteriRanghi = vmaxClothoid
											End If

										End If
									Next

								' In a compound curve the outer spirals use 'i' and 'f', while the
								' spiral between the two arcs goes to calcolaVmaxM, which takes no
								' side flag.
								Case AlignmentEntityType.SpiralCurveSpiralCurveSpiral

									Dim ae As AlignmentSCSCS = CType(aee, AlignmentSCSCS)
									Dim ppdNumStart As Integer = 0
									Dim ppdNumEnd As Integer = 0

									For k = 0 To ds.Count - 2
										If ae.StartStation >= ds(k).Station And ae.StartStation <= ds(k + 1).Station Then
											ppdNumStart = ds(k).SpeedNumber
										End If
										If ae.EndStation >= ds(k).Station And ae.EndStation <= ds(k + 1).Station Then
											ppdNumEnd = ds(k).SpeedNumber
											Exit For
										End If
									Next
									If ppdNumStart = 0 Then ppdNumStart = ds.Last.SpeedNumber
									If ppdNumEnd = 0 Then ppdNumEnd = ds.Last.SpeedNumber

									For kk = ppdNumStart To ppdNumEnd
										If numTratta = kk.ToString Then
											Dim Vmaxstrada = ds(kk - 1).Value
											If tipologiaStrada = "Circolazione Eterotachica" Then Vmaxstrada *= 1.11
											Dim Spir As AlignmentSubEntitySpiral = ae.Spiral1
											If ae.Spiral1.SpiralDefinition = SpiralType.Clothoid Then
												Dim vmaxClothoid = calcolaVmax(Spir, Vmaxstrada, coef, DI, "i", tipoTratta)
												If vmaxClothoid < verificaCriteriRanghi Then verificaCriteriRanghi = vmaxClothoid
											End If
											Spir = ae.Spiral2
											If ae.Spiral2.SpiralDefinition = SpiralType.Clothoid Then
												Dim vmaxClothoid = calcolaVmaxM(Spir, Vmaxstrada, coef, DI, tipoTratta)
												If vmaxClothoid < verificaCriteriRanghi Then verificaCriteriRanghi = vmaxClothoid
											End If
											Spir = ae.Spiral3
											If ae.Spiral3.SpiralDefinition = SpiralType.Clothoid Then
												Dim vmaxClothoid = calcolaVmax(Spir, Vmaxstrada, coef, DI, "f", tipoTratta)
												If vmaxClothoid < verificaCriteriRanghi Then verificaCriteriRanghi = vmaxClothoid
											End If
										End If
									Next
								' Spiral-tangent-spiral groups follow the same SpiralIn/SpiralOut
								' rule as the curve groups above.
								Case AlignmentEntityType.SpiralLineSpiral, AlignmentEntityType.SpiralLine, AlignmentEntityType.LineSpiral

									Dim ae As AlignmentSTS = Nothing
									ae = CType(aee, AlignmentSTS)
									Dim ppdNumStart As Integer = 0
									Dim ppdNumEnd As Integer = 0


									For k = 0 To ds.Count - 2
										If ae.StartStation >= ds(k).Station And ae.StartStation <= ds(k + 1).Station Then
											ppdNumStart = ds(k).SpeedNumber
										End If
										If ae.EndStation >= ds(k).Station And ae.EndStation <= ds(k + 1).Station Then
											ppdNumEnd = ds(k).SpeedNumber
											Exit For
										End If
									Next
									If ppdNumStart = 0 Then ppdNumStart = ds.Last.SpeedNumber
									If ppdNumEnd = 0 Then ppdNumEnd = ds.Last.SpeedNumber

									For kk = ppdNumStart To ppdNumEnd
										If numTratta = kk.ToString Then
											Dim Vmaxstrada = ds(kk - 1).Value
											If tipologiaStrada = "Circolazione Eterotachica" Then Vmaxstrada *= 1.11

											If aee.EntityType = AlignmentEntityType.SpiralLineSpiral Or aee.EntityType = AlignmentEntityType.SpiralLine Then
												Dim Spir As AlignmentSubEntitySpiral = ae.SpiralIn
												If ae.SpiralIn.SpiralDefinition = SpiralType.Clothoid Then
													Dim vmaxClothoid = calcolaVmax(Spir, Vmaxstrada, coef, DI, "i", tipoTratta)
													If vmaxClothoid < verificaCriteriRanghi Then verificaCriteriRanghi = vmaxClothoid
												End If
											End If
											If aee.EntityType = AlignmentEntityType.SpiralLineSpiral Or aee.EntityType = AlignmentEntityType.LineSpiral Then

												Dim Spir As AlignmentSubEntitySpiral = ae.SpiralOut
												If ae.SpiralOut.SpiralDefinition = SpiralType.Clothoid Then
													Dim vmaxClothoid = calcolaVmax(Spir, Vmaxstrada, coef, DI, "f", tipoTratta)
													If vmaxClothoid < verificaCriteriRanghi Then verificaCriteriRanghi = vmaxClothoid
												End If
											End If
										End If
									Next


								Case Else
									Dim msg As String = " Elemento di tipo non supportato: [" & aee.GetType().ToString & " (" & aee.EntityType & ")]"
							End Select
						Next
					End If


				Catch ex As System.Exception

					' Any exception ends the whole scan: the user sees the failing entity index,
					' and the function returns the lowest speed found before the failure, or 9999.
					MsgBox("Segmento[" & n & "] - Errore di sistema - " & ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Verifica normativa")

				End Try
				' Nothing was written, so the transaction is discarded instead of committed.
				tr.Abort()

			End Using

		End If

	End Function
	''' <summary>
	''' Computes a speed for one spiral from the cant curve attached to it. dati must hold at least
	''' four comma-separated numbers, which CDbl parses under the current culture, and dh_max (the
	''' third) feeds Vk. posIF 'i' pairs the spiral with a cant curve that starts within 0.1 of the
	''' spiral's end station; any other value pairs it with one that ends within 0.1 of its start
	''' station.
	''' </summary>
	Public Function calcolaVmax(oC As AlignmentSpiral, speedFiancata As Double, coef As Double, DI As String, posIF As String, dati As String) As Double

		Dim lC As Double = oC.Length
		Dim Di1 As Double = 0
		Dim Delta_i As Double = 0
		' A missing field throws IndexOutOfRangeException and a non-numeric one throws
		' InvalidCastException; when called from verificaCriteriRanghi, either one reaches its
		' message box.
		Dim stringaProprieta = dati.Split(",")
		Dim dh = CDbl(stringaProprieta(0))
		Dim dh_min = CDbl(stringaProprieta(1))
		Dim dh_max = CDbl(stringaProprieta(2))
		Dim Dh_Range = CDbl(stringaProprieta(3))

		' Only the first cant curve that matches by station is used. Exit For leaves the loop even
		' when that curve lacks the critical stations, so Di1 and Delta_i then stay 0.
		For Each cantcurve As CANTCurve In m_Alignment.CANTCurves
			If posIF = "i" Then
				If Math.Abs(cantcurve.StartStation - oC.EndStation) < 0.1 Then
					Dim sF As Double

					Dim crs1 = cantcurve.CANTCriticalStations.Where(Function(x) x.StationType = SuperelevationCriticalStationType.BeginFullCant).FirstOrDefault
					Dim crs2 = cantcurve.CANTCriticalStations.Where(Function(x) x.StationType = SuperelevationCriticalStationType.EndLevelRail).FirstOrDefault

					If crs1 IsNot Nothing And crs2 IsNot Nothing Then
						' The cant change across the transition, times 1000; e.g. applied cants
						' 0.12 and 0 give 120.
						Di1 = (crs1.AppliedCANT - crs2.AppliedCANT) * 1000
						' One speed Vk for both ends: the highest that keeps the cant deficiency
						' within dh_max on each finite radius (crs2 lies at the spiral's start,
						' crs1 at its end).
						Dim Vk As Double = Math.Min(Math.Sqrt((crs2.AppliedCANT * 1000 + dh_max) * (oC.RadiusIn / 11.8)), Math.Sqrt((crs1.AppliedCANT * 1000 + dh_max) * (oC.RadiusOut / 11.8)))
						' An infinite radius makes its square-root term infinite, so Math.Min
						' takes Vk from the curved end.
						Dim dfI = oC.RadiusIn
						Dim sfI As Double = 0
						If Not Double.IsInfinity(dfI) Then
							Dim sI As Double = crs2.AppliedCANT * 1000
							' The cant deficiency at Vk; it stays 0 on a straight (infinite
							' radius) end.
							sfI = 11.8 * (Vk ^ 2 / dfI) - sI
						End If
						' Example: In end with cant 100 on radius 500, Out end with cant 60 on
						' radius 800, dh_max 80. Vk = min(√(180·500/11.8), √(140·800/11.8)) =
						' min(87.33, 97.42) = 87.33, so sfI = 80, sfF = 112.5 − 60 = 52.5 and
						' Delta_i = 27.5.
						Dim dfF = oC.RadiusOut
						Dim sfF As Double = 0
						If Not Double.IsInfinity(dfF) Then
							sF = crs1.AppliedCANT * 1000
							sfF = 11.8 * (Vk ^ 2 / dfF) - sF
						End If
						' So Delta_i is dh_max when exactly one end of the spiral is straight, the
						' change of deficiency between the arcs when both radii are finite, and 0
						' when no cant curve matches.
						Delta_i = Math.Abs(sfI - sfF)
					End If
					Exit For
				End If
			Else
				' For an exit the roles swap: EndFullCant (crs1) is paired with RadiusIn and
				' BeginLevelRail (crs2) with RadiusOut. The same Vk and deficiency steps follow.
				If Math.Abs(cantcurve.EndStation - oC.StartStation) < 0.1 Then
					Dim sF As Double

					Dim crs1 = cantcurve.CANTCriticalStations.Where(Function(x) x.StationType = SuperelevationCriticalStationType.EndFullCant).FirstOrDefault
					Dim crs2 = cantcurve.CANTCriticalStations.Where(Function(x) x.StationType = SuperelevationCriticalStationType.BeginLevelRail).FirstOrDefault

					If crs1 IsNot Nothing And crs2 IsNot Nothing Then
						Di1 = (crs1.AppliedCANT - crs2.AppliedCANT) * 1000
						Dim Vk As Double = Math.Min(Math.Sqrt((crs1.AppliedCANT * 1000 + dh_max) * (oC.RadiusIn / 11.8)), Math.Sqrt((crs2.AppliedCANT * 1000 + dh_max) * (oC.RadiusOut / 11.8)))
						Dim dfI = oC.RadiusIn
						Dim sfI As Double = 0
						If Not Double.IsInfinity(dfI) Then
							Dim sI As Double = crs1.AppliedCANT * 1000
							sfI = 11.8 * (Vk ^ 2 / dfI) - sI
						End If
						Dim dfF = oC.RadiusOut
						Dim sfF As Double = 0
						If Not Double.IsInfinity(dfF) Then
							sF = crs2.AppliedCANT * 1000
							sfF = 11.8 * (Vk ^ 2 / dfF) - sF
						End If
						Delta_i = Math.Abs(sfI - sfF)
					End If
					Exit For
				End If
			End If
		Next
		Dim Vx = 0.0
		' DI 'I' uses the deficiency change, Vx = coef·3.6·lC/Delta_i; e.g. coef 1, lC 60 and
		' Delta_i 27.5 give 7.85. Any other DI uses the cant change, Vx = coef·lC/Di1; e.g. coef
		' 1, lC 60 and Di1 120 give 0.5.
		If DI = "I" Then
			' When Delta_i or Di1 is 0, Double division gives Infinity for a positive coef, and
			' that value never lowers the minimum kept by verificaCriteriRanghi.
			Vx = coef * 3.6 * lC * (1 / Delta_i)
		Else
			Vx = coef / (Di1 / lC)
		End If

		Return Vx

	End Function
End Class
