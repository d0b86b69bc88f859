Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataAccessObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation

Namespace BusinessLayer
Partial Public Class CLS_gMaestraBAL


	''' <summary>
	''' Builds the field template for the book, with one CLS_Template_Fields per entry. A new
	''' collection and new entries are created on every call, so a caller may change the result
	''' without affecting later calls. The method is Overridable and GetBookStructure calls it
	''' through Me, so an override also changes the template that GetBookStructure returns.
	''' </summary>
	Public Overridable Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
		' Everything from creating the collection to the final Return sits inside one Try. A
		' failure on any entry, whether from a constructor, a property setter or an Add, therefore
		' abandons the whole build, and the caller never receives a partly filled template from
		' this method.
		Try
			' This collection is the only object returned. Fifty-one Add calls fill it below, one
			' per With block: 22 for entries with Hide True and 29 for entries with Hide False.
			' Adding, removing or changing a template entry means editing one With block together
			' with its Add line.
			Dim objCollection As New CLS_Template_Field_Collection
			Dim objfields As New CLS_Template_Fields

			' Each entry gets its own New instance held in its own variable, and each variable is
			' passed to Add exactly once. A block copied to make a new entry needs its own New and
			' its own variable to keep that pattern.
			Dim objFieldItem As New CLS_Template_Fields
			' Every entry below follows the same pattern: FieldName equals Description,
			' SectionType is "E" and Read_Only is False. Only position, type, visibility, length,
			' tab order and Letter vary. Coordinates fall into two columns, X 0 (or 5) and X
			' 305/306. For example, a 170-wide entry at X 0 ends at 170, which leaves 135 before
			' the right column starts.
			With objFieldItem
				' Only three entries use X 5: codEmpresa, codPeriodo and codModulo, and all three
				' are hidden. Every other left-column entry uses X 0.
				.Coord_X = 5
				.Coord_Y = 5
				.Description = "codEmpresa"
				.FieldName = "codEmpresa"
				.FieldType = UDTs.EnumFieldType.FTypeN
				.Hide = True
				' Length and Width are set independently, and neither is derived from the other.
				' Here Length is 100 and Width is 112, while txtNomProve pairs Length 300 with
				' Width 420 and lngListaCredito pairs Length 5000 with Width 112.
				.Length = 100
				' "" is the same value as the String.Empty used in the other entries.
				.Letter = ""
				.Read_Only = False
				.SectionType = "E"
				' TabIndex runs from 1 to 47 and is not unique. Value 1 appears twice, 15 nine
				' times, 16 six times, 20 twice and 25 three times. Any code that orders entries
				' by TabIndex alone therefore has ties to break.
				.TabIndex = 1
				.Width = 112
			End With
			' The Add calls run in source order, and that order does not follow TabIndex:
			' lngTPrefijo (TabIndex 25) is added before lngCierrePP (TabIndex 16).
			objCollection.Add(objFieldItem)

			Dim objFieldItem1 As New CLS_Template_Fields
			With objFieldItem1
				.Coord_X = 5
				.Coord_Y = 5
				.Description = "codPeriodo"
				.FieldName = "codPeriodo"
				.FieldType = UDTs.EnumFieldType.FTypeS
				.Hide = True
				.Length = 255
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				' codPeriodo shares TabIndex 1 and position (5, 5) with codEmpresa. Both are
				' hidden, so only FieldName, FieldType and Length tell them apart.
				.TabIndex = 1
				.Width = 112
			End With
			objCollection.Add(objFieldItem1)


			Dim objFieldItem2 As New CLS_Template_Fields
			With objFieldItem2
				' lngControl at (305, 23) is the first visible entry and the top of the right
				' column. Every visible entry at X 305 or 306 sits at Y 23, 95, 118, 141 or 300.
				.Coord_X = 305
				.Coord_Y = 23
				.Description = "lngControl"
				.FieldName = "lngControl"
				' Six entries use FTypeL, and lngControl is the only one of them with Hide False.
				' The other five, btRegistro001, lngTPrefijo, lngCierrePP, codtVehiculo and
				' codVehiculo, are all hidden.
				.FieldType = UDTs.EnumFieldType.FTypeL
				.Hide = False
				.Length = 100
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 2
				.Width = 112
			End With
			objCollection.Add(objFieldItem2)

			Dim objFieldItem3 As New CLS_Template_Fields
			With objFieldItem3
				' Tab order does not follow vertical position. txtNumero has TabIndex 3 at Y 95,
				' while txtImporte with TabIndex 6 sits higher at Y 25, and txtCodigo with
				' TabIndex 9 sits at Y 47.
				.Coord_X = 0
				.Coord_Y = 95
				.Description = "txtNumero"
				.FieldName = "txtNumero"
				.FieldType = UDTs.EnumFieldType.FTypeS
				.Hide = False
				.Length = 100
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 3
				.Width = 112
			End With
			objCollection.Add(objFieldItem3)

			Dim objFieldItem4 As New CLS_Template_Fields
			With objFieldItem4
				.Coord_X = 5
				.Coord_Y = 65
				.Description = "codModulo"
				.FieldName = "codModulo"
				.FieldType = UDTs.EnumFieldType.FTypeN
				.Hide = True
				.Length = 100
				' Letter is set on only four entries: "TE" here, "CF" on txtMoneda, "TF" on
				' lngNumero and "TD" on codtTipoDoc. Every other entry leaves it empty. "TE" also
				' matches the book Name and the template Description set in GetBookStructure.
				.Letter = "TE"
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 4
				.Width = 112
			End With
			objCollection.Add(objFieldItem4)

			Dim objFieldItem5 As New CLS_Template_Fields
			With objFieldItem5
				' The right column uses X 306 here and on lngNumero and codtTipoDoc, but X 305 on
				' lngControl, codtMoneda and txtMonedaDoc. The two groups of right-column entries
				' are therefore offset by one unit.
				.Coord_X = 306
				.Coord_Y = 118
				.Description = "txtMoneda"
				.FieldName = "txtMoneda"
				.FieldType = UDTs.EnumFieldType.FTypeN
				.Hide = False
				.Length = 100
				.Letter = "CF"
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 5
				.Width = 112
			End With
			objCollection.Add(objFieldItem5)

			Dim objFieldItem6 As New CLS_Template_Fields
			With objFieldItem6
				.Coord_X = 0
				' The visible left-column entries near the top run down at Y 25, 47, 71, 95 and
				' 117, in steps of 22 to 24. The next visible left entry, txtNomProve, starts much
				' lower at Y 180.
				.Coord_Y = 25
				.Description = "txtImporte"
				.FieldName = "txtImporte"
				.FieldType = UDTs.EnumFieldType.FTypeS
				.Hide = False
				.Length = 100
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 6
				.Width = 112
			End With
			objCollection.Add(objFieldItem6)

			Dim objFieldItem7 As New CLS_Template_Fields
			With objFieldItem7
				' codtMoneda and txtMonedaDoc are both visible and share position (305, 300),
				' Width 250, Length 255 and FieldType. Only FieldName and TabIndex (7 and 8) tell
				' them apart. Starting at X 305, each reaches X 555 (305 + 250), the furthest
				' right edge of any entry.
				.Coord_X = 305
				.Coord_Y = 300
				.Description = "codtMoneda"
				.FieldName = "codtMoneda"
				.FieldType = UDTs.EnumFieldType.FTypeS
				.Hide = False
				' Length takes only seven distinct values across the whole template: 50, 100, 255,
				' 300, 500, 4000 and 5000.
				.Length = 255
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 7
				' Width takes only five distinct values: 112, 150, 170, 250 and 420. Only
				' codtMoneda and txtMonedaDoc use 250.
				.Width = 250
			End With
			objCollection.Add(objFieldItem7)

			Dim objFieldItem8 As New CLS_Template_Fields
			With objFieldItem8
				.Coord_X = 305
				.Coord_Y = 300
				.Description = "txtMonedaDoc"
				.FieldName = "txtMonedaDoc"
				.FieldType = UDTs.EnumFieldType.FTypeS
				.Hide = False
				.Length = 255
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 8
				.Width = 250
			End With
			objCollection.Add(objFieldItem8)


			Dim objFieldItem9 As New CLS_Template_Fields
			With objFieldItem9
				.Coord_X = 0
				.Coord_Y = 47
				.Description = "txtCodigo"
				.FieldName = "txtCodigo"
				.FieldType = UDTs.EnumFieldType.FTypeS
				.Hide = False
				.Length = 300
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 9
				.Width = 170
			End With
			objCollection.Add(objFieldItem9)

			Dim objFieldItem10 As New CLS_Template_Fields
			With objFieldItem10
				.Coord_X = 0
				' txtNIT repeats the X, Length 300 and Width 170 of txtCodigo, 24 units lower (Y
				' 47 to 71), with TabIndex one higher.
				.Coord_Y = 71
				.Description = "txtNIT"
				.FieldName = "txtNIT"
				.FieldType = UDTs.EnumFieldType.FTypeS
				.Hide = False
				.Length = 300
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 10
				.Width = 170
			End With
			objCollection.Add(objFieldItem10)


			Dim objFieldItem11 As New CLS_Template_Fields
			With objFieldItem11
				.Coord_X = 0
				.Coord_Y = 117
				.Description = "lngTipoNumero"
				.FieldName = "lngTipoNumero"
				.FieldType = UDTs.EnumFieldType.FTypeS
				.Hide = False
				.Length = 100
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				' No entry uses TabIndex 11, so the sequence goes straight from 10 on txtNIT to 12
				' here. Values 21 to 24, 26 to 29 and 31 to 34 are also unused.
				.TabIndex = 12
				.Width = 112
			End With
			objCollection.Add(objFieldItem11)

			Dim objFieldItem12 As New CLS_Template_Fields
			With objFieldItem12
				.Coord_X = 306
				.Coord_Y = 95
				.Description = "lngNumero"
				.FieldName = "lngNumero"
				.FieldType = UDTs.EnumFieldType.FTypeN
				.Hide = False
				.Length = 100
				.Letter = "TF"
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 13
				.Width = 112
			End With
			objCollection.Add(objFieldItem12)


			Dim objFieldItem13 As New CLS_Template_Fields
			With objFieldItem13
				.Coord_X = 306
				.Coord_Y = 141
				.Description = "codtTipoDoc"
				.FieldName = "codtTipoDoc"
				.FieldType = UDTs.EnumFieldType.FTypeN
				.Hide = False
				.Length = 100
				.Letter = "TD"
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 14
				.Width = 112
			End With
			objCollection.Add(objFieldItem13)


			Dim objFieldItem14 As New CLS_Template_Fields
			With objFieldItem14
				' txtNomProve starts at X 0 with Width 420, so it ends at X 420, past the X 305
				' where the right column starts. That makes it the only visible entry spanning
				' both columns. Its Y 180 places it below codtTipoDoc, which sits at Y 141.
				.Coord_X = 0
				.Coord_Y = 180
				.Description = "txtNomProve"
				.FieldName = "txtNomProve"
				.FieldType = UDTs.EnumFieldType.FTypeS
				.Hide = False
				.Length = 300
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 15
				.Width = 420
			End With
			objCollection.Add(objFieldItem14)

			Dim objFieldItem15 As New CLS_Template_Fields
			With objFieldItem15
				' introTextoDia repeats the position (0, 180), Width 420 and TabIndex 15 of
				' txtNomProve. It differs only in being hidden, in its name and in Length 4000
				' instead of 300.
				.Coord_X = 0
				.Coord_Y = 180
				.Description = "introTextoDia"
				.FieldName = "introTextoDia"
				.FieldType = UDTs.EnumFieldType.FTypeS
				' From here on, several hidden entries sit at Coord_X 0, Coord_Y 200 and share
				' TabIndex 15 or 16. Position and TabIndex therefore do not tell them apart;
				' FieldName does.
				.Hide = True
				' Length ranges from 50 to 5000 in this template. introTextoDia, introTextoMes and
				' lngPrefijoP take 4000, and lngListaCNxM and lngListaCredito take the largest
				' value, 5000.
				.Length = 4000
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 15
				.Width = 420
			End With
			objCollection.Add(objFieldItem15)

			Dim objFieldItem16 As New CLS_Template_Fields
			With objFieldItem16
				.Coord_X = 0
				.Coord_Y = 200
				.Description = "txtdia"
				.FieldName = "txtdia"
				' txtdia opens a run of seven hidden entries that all sit at (0, 200) with Width
				' 150 and TabIndex 15. All have Length 255 except introTextoMes, which has 4000.
				' Their FieldType alternates N, S, N, S, N, S, N from txtdia through txtMes.
				.FieldType = UDTs.EnumFieldType.FTypeN
				.Hide = True
				.Length = 255
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 15
				.Width = 150
			End With
			objCollection.Add(objFieldItem16)

			Dim objFieldItem16a As New CLS_Template_Fields
			With objFieldItem16a
				.Coord_X = 0
				.Coord_Y = 200
				.Description = "dirtxtDia"
				.FieldName = "dirtxtDia"
				.FieldType = UDTs.EnumFieldType.FTypeS
				.Hide = True
				.Length = 255
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 15
				.Width = 150
			End With
			objCollection.Add(objFieldItem16a)

			Dim objFieldItem16b As New CLS_Template_Fields
			With objFieldItem16b
				.Coord_X = 0
				.Coord_Y = 200
				.Description = "mestxtDia"
				.FieldName = "mestxtDia"
				.FieldType = UDTs.EnumFieldType.FTypeN
				.Hide = True
				.Length = 255
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 15
				.Width = 150
			End With
			objCollection.Add(objFieldItem16b)

			Dim objFieldItem17 As New CLS_Template_Fields
			With objFieldItem17
				.Coord_X = 0
				.Coord_Y = 200
				.Description = "anotxtDia"
				.FieldName = "anotxtDia"
				.FieldType = UDTs.EnumFieldType.FTypeS
				.Hide = True
				.Length = 255
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 15
				.Width = 150
			End With
			objCollection.Add(objFieldItem17)

			Dim objFieldItem18 As New CLS_Template_Fields
			With objFieldItem18
				.Coord_X = 0
				.Coord_Y = 200
				.Description = "interTextoAno"
				.FieldName = "interTextoAno"
				.FieldType = UDTs.EnumFieldType.FTypeN
				.Hide = True
				.Length = 255
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 15
				.Width = 150
			End With
			objCollection.Add(objFieldItem18)

			Dim objFieldItem19 As New CLS_Template_Fields
			With objFieldItem19
				.Coord_X = 0
				.Coord_Y = 200
				.Description = "introTextoMes"
				.FieldName = "introTextoMes"
				.FieldType = UDTs.EnumFieldType.FTypeS
				.Hide = True
				.Length = 4000
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 15
				.Width = 150
			End With
			objCollection.Add(objFieldItem19)

			Dim objFieldItem19a As New CLS_Template_Fields
			With objFieldItem19a
				.Coord_X = 0
				.Coord_Y = 200
				.Description = "txtMes"
				.FieldName = "txtMes"
				.FieldType = UDTs.EnumFieldType.FTypeN
				.Hide = True
				.Length = 255
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 15
				.Width = 150
			End With
			objCollection.Add(objFieldItem19a)

			Dim objFieldItem20 As New CLS_Template_Fields
			With objFieldItem20
				.Coord_X = 0
				.Coord_Y = 200
				.Description = "txtRegistro001"
				.FieldName = "txtRegistro001"
				.FieldType = UDTs.EnumFieldType.FTypeS
				.Hide = True
				.Length = 300
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				' txtRegistro001 opens the TabIndex 16 group. Its four consecutive entries share
				' (0, 200), Length 300 and Width 150, and lngCierrePP and codtTipoDocP, added
				' later, repeat all of these values.
				.TabIndex = 16
				.Width = 150
			End With
			objCollection.Add(objFieldItem20)

			Dim objFieldItem21 As New CLS_Template_Fields
			With objFieldItem21
				.Coord_X = 0
				.Coord_Y = 200
				.Description = "txtRegistro001Corto"
				.FieldName = "txtRegistro001Corto"
				.FieldType = UDTs.EnumFieldType.FTypeS
				.Hide = True
				.Length = 300
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 16
				.Width = 150
			End With
			objCollection.Add(objFieldItem21)

			Dim objFieldItem22 As New CLS_Template_Fields
			With objFieldItem22
				.Coord_X = 0
				.Coord_Y = 200
				.Description = "txtMevDocCorto"
				.FieldName = "txtMevDocCorto"
				.FieldType = UDTs.EnumFieldType.FTypeS
				.Hide = True
				.Length = 300
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 16
				.Width = 150
			End With
			objCollection.Add(objFieldItem22)

			Dim objFieldItem23 As New CLS_Template_Fields
			With objFieldItem23
				.Coord_X = 0
				.Coord_Y = 200
				.Description = "btRegistro001"
				.FieldName = "btRegistro001"
				.FieldType = UDTs.EnumFieldType.FTypeL
				.Hide = True
				.Length = 300
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 16
				.Width = 150
			End With
			objCollection.Add(objFieldItem23)


			Dim objFieldItem24 As New CLS_Template_Fields
			With objFieldItem24
				.Coord_X = 0
				.Coord_Y = 220
				.Description = "txtPrefijo"
				.FieldName = "txtPrefijo"
				' txtPrefijo is the only entry typed FTypeI. It shares TabIndex 20 with the
				' visible TipoFactura and shares position (0, 220) with the hidden lngPrefijoP.
				.FieldType = UDTs.EnumFieldType.FTypeI
				.Hide = True
				.Length = 50
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 20
				.Width = 112
			End With
			objCollection.Add(objFieldItem24)

			Dim objFieldItem25 As New CLS_Template_Fields
			With objFieldItem25
				.Coord_X = 0
				.Coord_Y = 240
				' lngTPrefijo differs from the later lngTPreFijo only in the case of one letter.
				' The two entries also differ in FieldType (FTypeL and FTypeN), Hide, Y (240 and
				' 260) and TabIndex (25 and 19).
				.Description = "lngTPrefijo"
				.FieldName = "lngTPrefijo"
				.FieldType = UDTs.EnumFieldType.FTypeL
				.Hide = True
				.Length = 50
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 25
				.Width = 112
			End With
			objCollection.Add(objFieldItem25)

			Dim objFieldItem27 As New CLS_Template_Fields
			With objFieldItem27
				.Coord_X = 0
				.Coord_Y = 200
				.Description = "lngCierrePP"
				.FieldName = "lngCierrePP"
				.FieldType = UDTs.EnumFieldType.FTypeL
				.Hide = True
				' lngCierrePP is added out of position, after lngTPrefijo, yet takes the same (0,
				' 200) position, Length 300, Width 150 and TabIndex 16 as the txtRegistro001
				' group.
				.Length = 300
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 16
				.Width = 150
			End With
			objCollection.Add(objFieldItem27)

			Dim objFieldItem28 As New CLS_Template_Fields
			With objFieldItem28
				.Coord_X = 0
				.Coord_Y = 200
				.Description = "codtTipoDocP"
				.FieldName = "codtTipoDocP"
				.FieldType = UDTs.EnumFieldType.FTypeN
				.Hide = True
				.Length = 300
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 16
				.Width = 150
			End With
			objCollection.Add(objFieldItem28)


			Dim objFieldItem31 As New CLS_Template_Fields
			With objFieldItem31
				.Coord_X = 0
				.Coord_Y = 220
				.Description = "lngPrefijoP"
				.FieldName = "lngPrefijoP"
				.FieldType = UDTs.EnumFieldType.FTypeS
				.Hide = True
				.Length = 4000
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				' lngPrefijoP begins a run of four entries with TabIndex 17, 18, 19 and 20:
				' lngPrefijoP, lngRPp, lngTPreFijo and TipoFactura. Each sits 20 units below the
				' last, at Y 220, 240, 260 and 280.
				.TabIndex = 17
				.Width = 420
			End With
			objCollection.Add(objFieldItem31)

			Dim objFieldItem32 As New CLS_Template_Fields
			With objFieldItem32
				.Coord_X = 0
				' lngRPp is visible at (0, 240), the same position as the hidden lngTPrefijo. Its
				' Length and Width of 100 and 112 differ from that entry's 50 and 112.
				.Coord_Y = 240
				.Description = "lngRPp"
				.FieldName = "lngRPp"
				.FieldType = UDTs.EnumFieldType.FTypeN
				.Hide = False
				.Length = 100
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 18
				.Width = 112
			End With
			objCollection.Add(objFieldItem32)

			Dim objFieldItem32a As New CLS_Template_Fields
			With objFieldItem32a
				.Coord_X = 0
				.Coord_Y = 260
				.Description = "lngTPreFijo"
				.FieldName = "lngTPreFijo"
				.FieldType = UDTs.EnumFieldType.FTypeN
				.Hide = False
				.Length = 100
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 19
				.Width = 112
			End With
			objCollection.Add(objFieldItem32a)

			Dim objFieldItem32aa As New CLS_Template_Fields
			With objFieldItem32aa
				.Coord_X = 0
				.Coord_Y = 280
				.Description = "TipoFactura"
				.FieldName = "TipoFactura"
				.FieldType = UDTs.EnumFieldType.FTypeN
				.Hide = False
				.Length = 100
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 20
				.Width = 112
			End With
			objCollection.Add(objFieldItem32aa)

			Dim objFieldItem33 As New CLS_Template_Fields
			With objFieldItem33
				.Coord_X = 0
				' codPeriodoReferencia at Y 300 sits on the same row as codtMoneda and
				' txtMonedaDoc at X 305. It shares TabIndex 25 with PrefijoPeriodoReferencia and
				' with the hidden lngTPrefijo.
				.Coord_Y = 300
				.Description = "codPeriodoReferencia"
				.FieldName = "codPeriodoReferencia"
				.FieldType = UDTs.EnumFieldType.FTypeN
				.Hide = False
				.Length = 50
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 25
				.Width = 112
			End With
			objCollection.Add(objFieldItem33)

			Dim objFieldItem33a As New CLS_Template_Fields
			With objFieldItem33a
				.Coord_X = 0
				.Coord_Y = 320
				.Description = "PrefijoPeriodoReferencia"
				.FieldName = "PrefijoPeriodoReferencia"
				.FieldType = UDTs.EnumFieldType.FTypeS
				.Hide = False
				.Length = 50
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 25
				.Width = 112
			End With
			objCollection.Add(objFieldItem33a)

			Dim objFieldItem33b As New CLS_Template_Fields
			With objFieldItem33b
				.Coord_X = 0
				' From Y 260 down, most steps are 20 units. The exceptions are 320 to 341 and 341
				' to 362, which are steps of 21, and 362 to 380, a step of 18 that puts the
				' following entries back on 20-unit rows: 400, 420 and so on up to 600.
				.Coord_Y = 341
				.Description = "NroPeriodoReferencia"
				.FieldName = "NroPeriodoReferencia"
				.FieldType = UDTs.EnumFieldType.FTypeS
				.Hide = False
				.Length = 50
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				' TabIndex jumps by 5 here, from 25 to 30 and then to 35. From lngCODtFactura at
				' 36 it rises by exactly one per entry up to 47 on codUsuario.
				.TabIndex = 30
				.Width = 112
			End With
			objCollection.Add(objFieldItem33b)

			Dim objFieldItem33c As New CLS_Template_Fields
			With objFieldItem33c
				.Coord_X = 0
				.Coord_Y = 362
				.Description = "FechaPeriodoReferencia"
				.FieldName = "FechaPeriodoReferencia"
				.FieldType = UDTs.EnumFieldType.FTypeS
				.Hide = False
				.Length = 50
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 35
				.Width = 112
			End With
			objCollection.Add(objFieldItem33c)

			Dim objFieldItem34 As New CLS_Template_Fields
			With objFieldItem34
				.Coord_X = 0
				.Coord_Y = 380
				.Description = "lngCODtFactura"
				.FieldName = "lngCODtFactura"
				' lngCODtFactura, lngNumeroFectura and txtFechaFactura share FTypeS, Length 50,
				' Width 112 and Hide False. Only name, Y and TabIndex set them apart.
				.FieldType = UDTs.EnumFieldType.FTypeS
				.Hide = False
				.Length = 50
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 36
				.Width = 112
			End With
			objCollection.Add(objFieldItem34)

			Dim objFieldItem35 As New CLS_Template_Fields
			With objFieldItem35
				.Coord_X = 0
				.Coord_Y = 400
				.Description = "lngNumeroFectura"
				.FieldName = "lngNumeroFectura"
				.FieldType = UDTs.EnumFieldType.FTypeS
				.Hide = False
				.Length = 50
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 37
				.Width = 112
			End With
			objCollection.Add(objFieldItem35)

			Dim objFieldItem36 As New CLS_Template_Fields
			With objFieldItem36
				.Coord_X = 0
				.Coord_Y = 420
				.Description = "txtFechaFactura"
				.FieldName = "txtFechaFactura"
				.FieldType = UDTs.EnumFieldType.FTypeS
				.Hide = False
				.Length = 50
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 38
				.Width = 112
			End With
			objCollection.Add(objFieldItem36)

			Dim objFieldItem37 As New CLS_Template_Fields
			With objFieldItem37
				.Coord_X = 0
				.Coord_Y = 440
				.Description = "codTipoFecha"
				.FieldName = "codTipoFecha"
				.FieldType = UDTs.EnumFieldType.FTypeN
				.Hide = False
				.Length = 50
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 39
				.Width = 112
			End With
			objCollection.Add(objFieldItem37)

			Dim objFieldItem38 As New CLS_Template_Fields
			With objFieldItem38
				.Coord_X = 0
				.Coord_Y = 460
				.Description = "codtVehiculo"
				.FieldName = "codtVehiculo"
				.FieldType = UDTs.EnumFieldType.FTypeL
				' codtVehiculo and codVehiculo are the only hidden entries after lngPrefijoP.
				' Unlike the hidden entries stacked at Y 200, each has its own row (460 and 480)
				' and its own TabIndex (40 and 41).
				.Hide = True
				.Length = 300
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 40
				.Width = 150
			End With
			objCollection.Add(objFieldItem38)

			Dim objFieldItem39 As New CLS_Template_Fields
			With objFieldItem39
				.Coord_X = 0
				.Coord_Y = 480
				.Description = "codVehiculo"
				.FieldName = "codVehiculo"
				.FieldType = UDTs.EnumFieldType.FTypeL
				.Hide = True
				.Length = 300
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 41
				.Width = 150
			End With
			objCollection.Add(objFieldItem39)

			Dim objFieldItem40 As New CLS_Template_Fields
			With objFieldItem40
				.Coord_X = 0
				.Coord_Y = 500
				.Description = "introtextoEntrada"
				.FieldName = "introtextoEntrada"
				.FieldType = UDTs.EnumFieldType.FTypeS
				.Hide = False
				' Length 500 is used by exactly four visible entries: introtextoEntrada,
				' introTextoFinal, txtReferencia and codUsuario. All four keep Width 112.
				.Length = 500
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 42
				.Width = 112
			End With
			objCollection.Add(objFieldItem40)

			Dim objFieldItem41 As New CLS_Template_Fields
			With objFieldItem41
				.Coord_X = 0
				.Coord_Y = 520
				.Description = "lngListaCNxM"
				.FieldName = "lngListaCNxM"
				.FieldType = UDTs.EnumFieldType.FTypeS
				.Hide = False
				.Length = 5000
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 43
				.Width = 112
			End With
			objCollection.Add(objFieldItem41)

			Dim objFieldItem42 As New CLS_Template_Fields
			With objFieldItem42
				.Coord_X = 0
				.Coord_Y = 540
				.Description = "lngListaCredito"
				.FieldName = "lngListaCredito"
				.FieldType = UDTs.EnumFieldType.FTypeS
				.Hide = False
				.Length = 5000
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 44
				.Width = 112
			End With
			objCollection.Add(objFieldItem42)

			Dim objFieldItem43 As New CLS_Template_Fields
			With objFieldItem43
				.Coord_X = 0
				.Coord_Y = 560
				.Description = "introTextoFinal"
				.FieldName = "introTextoFinal"
				.FieldType = UDTs.EnumFieldType.FTypeS
				.Hide = False
				.Length = 500
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 45
				.Width = 112
			End With
			objCollection.Add(objFieldItem43)

			Dim objFieldItem44 As New CLS_Template_Fields
			With objFieldItem44
				.Coord_X = 0
				.Coord_Y = 580
				.Description = "txtReferencia"
				.FieldName = "txtReferencia"
				.FieldType = UDTs.EnumFieldType.FTypeS
				.Hide = False
				.Length = 500
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 46
				.Width = 112
			End With
			objCollection.Add(objFieldItem44)

			Dim objFieldItem45 As New CLS_Template_Fields
			With objFieldItem45
				.Coord_X = 0
				' codUsuario is the last entry added. It has both the largest Y in the template
				' (600) and the largest TabIndex (47).
				.Coord_Y = 600
				.Description = "codUsuario"
				.FieldName = "codUsuario"
				.FieldType = UDTs.EnumFieldType.FTypeS
				.Hide = False
				.Length = 500
				.Letter = String.Empty
				.Read_Only = False
				.SectionType = "E"
				.TabIndex = 47
				.Width = 112
			End With
			objCollection.Add(objFieldItem45)

			' Returns every entry added above. Nothing is filtered by Hide, so hidden entries are
			' part of the template as well.
			Return objCollection
		Catch ex As Exception
			' Any failure while building the collection is rethrown as a plain Exception carrying
			' only the message. The original exception type is not carried, so callers cannot
			' catch a more specific type from this method.
			Throw New Exception(ex.Message)
		End Try
	End Function

	''' <summary>
	''' Describes the book for the given assembly: book info, template and the name "gMaestra".
	''' AssemblyName is passed to CLS_BookStructure unchanged, with no check here for Nothing or an
	''' empty string.
	''' </summary>
	Public Overridable Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
		' The Try covers the book info, the template and the constructor call. A failure in any of
		' the three, including one already wrapped by GetTemplateFieldCollection, reaches the
		' single Catch below.
		Try
			' The book info and the template are filled independently of each other. They are
			' brought together only in the CLS_BookStructure constructor on the return line.
			Dim objBook As New CLS_BookInfo
			With objBook
				' "gMaestra" is used both as the book Description and as the third
				' CLS_BookStructure argument. Renaming one without the other makes the two differ.
				.Description = "gMaestra"
				' IsForModule is set to True on every call, and no parameter of this method
				' changes it.
				.IsForModule = True
				' "TE" is also the template Description and the Letter on the codModulo entry.
				.Name = "TE"
			End With

			' The template's Description and Version are fixed literals. Only the field list comes
			' from another method, GetTemplateFieldCollection.
			Dim objTemplate As New CLS_Template
			With objTemplate
				.Description = "TE"
				' The template receives a field collection that is built anew on each call to this
				' method.
				.Fields = GetTemplateFieldCollection()
				' Version is the string "1", not a number.
				.Version = "1"
			End With

			' The constructor receives its arguments in this order: AssemblyName, book info, the
			' literal "gMaestra", then the template. Each call builds a new CLS_BookStructure
			' around new book info and template objects, so two calls with the same AssemblyName
			' share none of these objects.
			Return New CLS_BookStructure(AssemblyName, objBook, "gMaestra", objTemplate)
		Catch ex As Exception
			' Unlike GetTemplateFieldCollection, this wrapper keeps the caught exception as
			' InnerException and adds a prefix to its message. A failure while building the fields
			' therefore arrives wrapped twice, and the inner exception is a plain Exception
			' holding the original message.
			Throw New Exception(String.Format("Error al obtener la estructura del libro: {0}", ex.Message), ex)
		End Try

	End Function

End Class
End Namespace
