Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

Module AcadObjektuValdymas

#Region ":::->   SUSTATYMAI"
    ''' <summary>
    ''' An existing layer is only made current. Its color, linetype and lineweight are not changed.
    ''' </summary>
    Public Sub SetLayerCurrent(ByVal Ln As String, ByVal Lc As Integer, ByVal Llt As String, ByVal Llw As Integer)
        'Ln - layer name
        'Lc - layer color
        'Llt - layer line type
        'Llw - layer line weight

        Dim acCurDb As Database = Application.DocumentManager.MdiActiveDocument.Database
        'Start a transaction  
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

            ' Open the Layer table for read
            Dim acLyrTbl As LayerTable
            Dim acLinTypTbl As LinetypeTable
            Dim acLyrTblRec As LayerTableRecord

            acLyrTbl = acTrans.GetObject(acCurDb.LayerTableId, OpenMode.ForRead)
            acLinTypTbl = acTrans.GetObject(acCurDb.LinetypeTableId, OpenMode.ForRead)

            If Not acLyrTbl.Has(Ln) Then
                'Add Layer
                acLyrTblRec = New LayerTableRecord
                'Add color and linetype to it
                acLyrTblRec.Color =
                    Autodesk.AutoCAD.Colors.Color.FromColorIndex(
                    Autodesk.AutoCAD.Colors.ColorMethod.ByAci, Lc)
                ' Llw must be a LineWeight value, in hundredths of a millimetre (25 is 0.25 mm),
                ' or one of the By* values.
                acLyrTblRec.LineWeight = Llw
                'Add a name
                acLyrTblRec.Name = Ln
                ' Add the new layer to layer table  
                Try
                    ' If loading the linetype fails, the error is swallowed and the layer keeps
                    ' the default linetype.
                    If Not acLinTypTbl.Has(Llt) Then
                        acCurDb.LoadLineTypeFile(Llt, "acad.lin")
                    End If
                    acLyrTblRec.LinetypeObjectId = acLinTypTbl(Llt)
                Catch
                End Try
                ' The table was opened for read, so it must be upgraded before Add.
                acLyrTbl.UpgradeOpen()
                acLyrTbl.Add(acLyrTblRec)
                ' and to transaction
                acTrans.AddNewlyCreatedDBObject(acLyrTblRec, True)
            End If

            ' Make new layer active
            acCurDb.Clayer = acLyrTbl(Ln)
            ' Commit changes
            acTrans.Commit()
        End Using

    End Sub

    ''' <summary>
    ''' A failed load or lookup is ignored, and the current linetype stays as it was.
    ''' </summary>
    Private Sub SetLinetypeCurrent(ByVal ltype As String)
        'ltype - line type name

        Dim acCurDb As Database = Application.DocumentManager.MdiActiveDocument.Database
        'Start a transaction  
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

            ' Open the Linetype table for read
            Dim acLinTypTbl As LinetypeTable

            acLinTypTbl = acTrans.GetObject(acCurDb.LinetypeTableId, OpenMode.ForRead)

            Try
                If Not acLinTypTbl.Has(ltype) Then
                    acCurDb.LoadLineTypeFile(ltype, "zkada.lin")
                End If
                acCurDb.Celtype = acLinTypTbl(ltype)
            Catch
            End Try

            acTrans.Commit()
        End Using

    End Sub

    ''' <summary>
    ''' Makes the layer current with white color, then sets linetype, lineweight and color to
    ''' ByLayer, so new objects take the layer's settings.
    ''' </summary>
    Public Sub Braizymo_Nust()

        Dim acCurDb As Database = Application.DocumentManager.MdiActiveDocument.Database

        SetLayerCurrent(myCommands.SluoksnioVardas, 7, "Continuous", LineWeight.ByLineWeightDefault)
        SetLinetypeCurrent("ByLayer")

        acCurDb.Celweight = LineWeight.ByLayer
        ' ACI 256 means ByLayer.
        acCurDb.Cecolor = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, 256)

    End Sub

#End Region

#Region ":::->   BLOKAS"

    ''' <summary>
    ''' Creates the numbered marker block only when it is missing. An existing definition with that
    ''' name is kept as it is. At insertion scale 2, the circle radius becomes 1.2 and the text
    ''' height 5.
    ''' </summary>
    Public Sub Bloko_Nust()

        'samprata----->
        '   radius      - 0.6*Bloko_mastelis
        '   font height - 2.5*Bloko_mastelis

        Dim acCurDb As Database = Application.DocumentManager.MdiActiveDocument.Database

        'Start a transaction  
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

            ' Open the BlockTable for read
            Dim acBlkTbl As BlockTable
            Dim acTextStyleTable As TextStyleTable
            acBlkTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)
            acTextStyleTable = acTrans.GetObject(acCurDb.TextStyleTableId, OpenMode.ForRead)

            ' Check if the block not exist, and if it doesn't, make it.  
            If Not acBlkTbl.Has(myCommands.BlokoVardas) Then

                Dim acBlkTblRec As BlockTableRecord
                acBlkTblRec = New BlockTableRecord()
                acBlkTblRec.Name = myCommands.BlokoVardas

                ' Add the new block to the block table  
                acBlkTbl.UpgradeOpen()
                acBlkTbl.Add(acBlkTblRec)
                acTrans.AddNewlyCreatedDBObject(acBlkTblRec, True)

                'create circle boundary
                Dim acCirc As New Circle
                acCirc.Radius = 0.6
                acCirc.Normal = New Autodesk.AutoCAD.Geometry.Vector3d(0, 0, 1)
                acCirc.Center = New Autodesk.AutoCAD.Geometry.Point3d(0, 0, 0)
                acBlkTblRec.AppendEntity(acCirc)
                ' Layer "0" with ByBlock color, linetype and lineweight makes the circle take its
                ' properties from each inserted reference.
                acCirc.Layer = "0"
                acCirc.ColorIndex = 0
                acCirc.Linetype = "ByBlock"
                acCirc.LinetypeScale = 1
                acCirc.LineWeight = LineWeight.ByBlock

                'create attribute definition
                Dim acText As New AttributeDefinition(New Autodesk.AutoCAD.Geometry.Point3d(0, 0, 0), "", "NR", "", acTextStyleTable.Item("STANDARD"))
                acBlkTblRec.AppendEntity(acText)
                acText.Layer = "0"
                acText.ColorIndex = 0
                acText.Linetype = "ByBlock"
                acText.LinetypeScale = 1
                acText.LineWeight = LineWeight.ByBlock
                ' Annotative, so the number's plotted height follows the annotation scale as well
                ' as the insertion scale.
                acText.Annotative = AnnotativeStates.True
                acText.Justify = AttachmentPoint.BottomLeft
                acText.Height = 2.5
                acText.Rotation = 0
                acText.WidthFactor = 0.8
                acText.Oblique = 0
                acText.Preset = True
                acText.Invisible = False
                acText.Constant = False
                acText.Verifiable = False
                acText.LockPositionInBlock = False

                'add to transaction
                acTrans.AddNewlyCreatedDBObject(acCirc, True)
                acTrans.AddNewlyCreatedDBObject(acText, True)

            End If

            ' Commit the changes and dispose of the transaction  
            acTrans.Commit()

        End Using

    End Sub

#End Region


#Region ":::->   STILIAI"

    ''' <summary>
    ''' Settings are applied only when the style is created. An existing style of the same name is
    ''' made current without being changed.
    ''' </summary>
    Public Sub KTTableStyle()

        Dim acCurDb As Database = Application.DocumentManager.MdiActiveDocument.Database

        'create table style
        'Start a transaction  
        Dim styleName As String = My.Settings.TableStyleName
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
            ' Open the Table style dictionary for write
            Dim tableStyleDictionaryId As ObjectId = acCurDb.TableStyleDictionaryId
            Dim acTableStyleDict As DBDictionary
            Dim acTblStyle As TableStyle
            Dim TextSize, TextMargin As Single
            TextSize = My.Settings.TableTextHeight
            ' Margins are a third of the text height on every side, e.g. height 3 gives margin 1.
            TextMargin = TextSize / 3
            Dim acTextStyleTable As TextStyleTable
            acTableStyleDict = acTrans.GetObject(tableStyleDictionaryId, OpenMode.ForWrite)
            acTextStyleTable = acTrans.GetObject(acCurDb.TextStyleTableId, OpenMode.ForRead)

            ' GetAt throws when the name is absent, and that is the path that creates the style.
            Try
                ' Try to open the TableStyle
                acTblStyle = acTrans.GetObject(acTableStyleDict.GetAt(styleName), OpenMode.ForWrite)

            Catch

                ' Couldn't open the TableStyle so create a new one
                acTblStyle = New TableStyle()

                'Data
                acTblStyle.SetMargin(CellMargins.Bottom, TextMargin, "_DATA")
                acTblStyle.SetMargin(CellMargins.Left, TextMargin, "_DATA")
                acTblStyle.SetMargin(CellMargins.Right, TextMargin, "_DATA")
                acTblStyle.SetMargin(CellMargins.Top, TextMargin, "_DATA")
                acTblStyle.SetDataType(DataType.String, UnitType.Distance, RowType.DataRow)
                acTblStyle.SetAlignment(CellAlignment.MiddleCenter, RowType.DataRow)
                acTblStyle.SetTextStyle(acTextStyleTable("Standard"), RowType.DataRow)
                acTblStyle.SetTextHeight(TextSize, RowType.DataRow)
                'Header
                acTblStyle.SetMargin(CellMargins.Bottom, TextMargin, "_HEADER")
                acTblStyle.SetMargin(CellMargins.Left, TextMargin, "_HEADER")
                acTblStyle.SetMargin(CellMargins.Right, TextMargin, "_HEADER")
                acTblStyle.SetMargin(CellMargins.Top, TextMargin, "_HEADER")
                acTblStyle.SetDataType(DataType.String, UnitType.Distance, RowType.HeaderRow)
                acTblStyle.SetAlignment(CellAlignment.MiddleCenter, RowType.HeaderRow)
                acTblStyle.SetTextStyle(acTextStyleTable("Standard"), RowType.HeaderRow)
                acTblStyle.SetTextHeight(TextSize, RowType.HeaderRow)
                'Title
                acTblStyle.SetMargin(CellMargins.Bottom, TextMargin, "_TITLE")
                acTblStyle.SetMargin(CellMargins.Left, TextMargin, "_TITLE")
                acTblStyle.SetMargin(CellMargins.Right, TextMargin, "_TITLE")
                acTblStyle.SetMargin(CellMargins.Top, TextMargin, "_TITLE")
                acTblStyle.SetDataType(DataType.String, UnitType.Distance, RowType.TitleRow)
                acTblStyle.SetAlignment(CellAlignment.MiddleCenter, RowType.TitleRow)
                acTblStyle.SetTextStyle(acTextStyleTable("Standard"), RowType.TitleRow)
                acTblStyle.SetTextHeight(TextSize, RowType.TitleRow)

                ' Add the new style to the TableStyle dictionary and the transaction
                acTableStyleDict.SetAt(styleName, acTblStyle)
                acTrans.AddNewlyCreatedDBObject(acTblStyle, True)

            End Try

            ' Dispose of the tableStyle object since it is references
            acTblStyle.Dispose()
            acTableStyleDict.DowngradeOpen()
            acCurDb.Tablestyle = acTableStyleDict.GetAt(styleName)
            ' Dispose of the dictionary as we no longer need it
            acTableStyleDict.Dispose()

            ' Save the new objects to the database
            acTrans.Commit()
        End Using

    End Sub

#End Region

#Region ":::->   ITERPIMAI"

    ''' <summary>
    ''' Returns the last block reference in the drawing with this block name on this layer whose
    ''' atrtag attribute reads atrvalue. If none is found, it returns a null ObjectId.
    ''' </summary>
    Public Function get_blkref(ByVal blkname As String, ByVal atrtag As String, ByVal atrvalue As String, ByVal layname As String) As ObjectId
        Dim oid As New ObjectId
        Dim acCurDb As Database = HostApplicationServices.WorkingDatabase
        Dim acEd As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

            'create filter for selection
            Dim arr(1) As TypedValue
            ' Both entries must match, because a filter without operators ANDs its entries.
            arr.SetValue(New TypedValue(DxfCode.BlockName, blkname), 0)
            arr.SetValue(New TypedValue(DxfCode.LayerName, layname), 1)
            Dim filtras As SelectionFilter
            filtras = New SelectionFilter(arr)

            ' get block
            Dim selectionRes As PromptSelectionResult = acEd.SelectAll(filtras)

            If selectionRes.Status = PromptStatus.OK Then
                ' if selected items
                Dim sset As SelectionSet = selectionRes.Value 'selection set as nesting
                For Each sse As SelectedObject In sset
                    Dim acBlkRef As BlockReference
                    Dim acAttRef As AttributeReference
                    If Not IsDBNull(sse) Then
                        ' if is block
                        acBlkRef = acTrans.GetObject(sse.ObjectId, OpenMode.ForRead)
                        If Not IsDBNull(acBlkRef) Then
                            ' if is block attribute 
                            Dim atrId As ObjectId = blkrefattr(acBlkRef.ObjectId, atrtag)
                            acAttRef = If(atrId.IsNull, Nothing, acTrans.GetObject(atrId, OpenMode.ForRead))
                            If Not IsNothing(acAttRef) AndAlso acAttRef.TextString = atrvalue Then
                                ' block found
                                oid = acBlkRef.ObjectId
                            End If
                        End If
                    End If
                Next
            End If
            acTrans.Commit()
        End Using
        Return oid
    End Function

    ''' <summary>
    ''' Moves the reference by the vector from its current position to point3d. The attributes move
    ''' with it, while rotation and scale are left as they are.
    ''' </summary>
    Public Sub set_blkref_insertion_point(Oid As ObjectId, point3d As Autodesk.AutoCAD.Geometry.Point3d)
        Using acTrans As Transaction = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction()
            Dim acBlkRef As BlockReference = acTrans.GetObject(Oid, OpenMode.ForWrite)
            'calculate vector and move
            Dim vec3d As Autodesk.AutoCAD.Geometry.Vector3d
            vec3d = acBlkRef.Position.GetVectorTo(point3d)
            acBlkRef.TransformBy(Autodesk.AutoCAD.Geometry.Matrix3d.Displacement(vec3d))
            acTrans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Returns the atrtag text of each selected reference, in selection order. The result is an
    ''' empty array when no names are given or the user cancels.
    ''' </summary>
    Public Function select_acad_blkrefatr_toarray(ByVal blknames As String, ByVal atrtag As String, ByVal promt As String) As Array
        ' blknames - blokų pavadinimo iterpimas <kuris iresktas>
        ' atrtag - atributo kaip gali būti reikštas
        ' promt - komandinės eilutės užrašas
        '   naudojant atributo tekstą, susitvarko masyvą ir jame grąžina surastus atributų tekstus!

        '### paruošiamieji darbai
        Dim arrbn() As String 'iš pradžių ateina kaip tekstas vėliau paverčiamas į masyvą
        arrbn = funkcijos.txt_arr(blknames, ",")

        ' grįžtamo masyvo
        Dim retarr() As String = {} ' sukuria tuščią masyvą kouris kaip ir grąžinamasis

        If arrbn.Length > 0 Then

            ' filtro sukūrimas, pasirinkimui atlikti.
            Dim db As Database = HostApplicationServices.WorkingDatabase
            Dim acEd As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            ' Start a transaction  
            Using accTrans As Transaction = db.TransactionManager.StartTransaction()

                'Filtro sudarymas
                Dim ters As Integer = arrbn.GetUpperBound(0) ' <OR
                ' The filter wraps the names in <OR ... OR>. For "A,B", ters is 1 and btyps holds
                ' 4 entries: "<OR", "A", "B", "OR>".
                Dim btyps(ters + 2) As TypedValue
                btyps.SetValue(New TypedValue(DxfCode.Operator, "<OR"), 0)
                For loopX As Integer = 0 To ters
                    btyps.SetValue(New TypedValue(DxfCode.BlockName, arrbn(loopX)), loopX + 1)
                Next
                btyps.SetValue(New TypedValue(DxfCode.Operator, "OR>"), ters + 2)
                'sudarytas filtras pridedamasa prie "Filter" 
                Dim selfiltras As New SelectionFilter(btyps)
                'Objektų pasirinkimas
                Dim promptopt As New PromptSelectionOptions()
                promptopt.MessageForAdding = promt
                promptopt.AllowDuplicates = False
                promptopt.AllowSubSelections = True
                ' get block
                Dim selectionRes As PromptSelectionResult = acEd.GetSelection(promptopt, selfiltras)
                If selectionRes.Status = PromptStatus.OK Then
                    ' if selected items
                    Dim sset As SelectionSet = selectionRes.Value 'selection set as nesting
                    ' run through all selection set
                    For Each sse As SelectedObject In sset
                        Dim acBlkRef As BlockReference
                        Dim acAttRef As AttributeReference
                        If Not IsDBNull(sse) Then
                            ' if is block
                            acBlkRef = accTrans.GetObject(sse.ObjectId, OpenMode.ForRead)
                            If Not IsDBNull(acBlkRef) Then
                                ' if is block attribute 
                                Dim atrId As ObjectId = blkrefattr(acBlkRef.ObjectId, atrtag)
                                acAttRef = If(atrId.IsNull, Nothing, accTrans.GetObject(atrId, OpenMode.ForRead))
                                If Not IsNothing(acAttRef) Then
                                    ' block found
                                    ReDim Preserve retarr(UBound(retarr) + 1)
                                    retarr(UBound(retarr)) = acAttRef.TextString
                                End If
                            End If
                        End If
                    Next
                End If

                accTrans.Commit()

            End Using

        End If

        Return retarr

    End Function

    ''' <summary>
    ''' Returns the id of the first attribute whose Tag equals vardas. If none matches, or the
    ''' reference has no attributes, it returns a null ObjectId.
    ''' </summary>
    Public Function blkrefattr(ByVal oid As ObjectId, ByVal vardas As String) As ObjectId
        ' gražina atributo kreipinį iš pateikto ObjeduID

        Dim acCurDb As Database = Application.DocumentManager.MdiActiveDocument.Database

        'Start a transaction  
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

            Dim blkref As BlockReference = acTrans.GetObject(oid, OpenMode.ForRead)
            Dim atrcol As AttributeCollection = blkref.AttributeCollection
            Dim atrvar As ObjectId
            Dim rastas As ObjectId = ObjectId.Null
            Dim atrref As AttributeReference
            For Each atrvar In atrcol
                atrref = acTrans.GetObject(atrvar, OpenMode.ForRead)
                If atrref.Tag = vardas Then
                    rastas = atrvar
                    Exit For
                End If
            Next

            acTrans.Commit()
            Return rastas
        End Using
    End Function

    ''' <summary>
    ''' Tags and values are split on "\" and paired by index, so the Nth value goes to the Nth tag.
    ''' Tags not listed keep the definition's default text. If no block named blkname exists,
    ''' nothing is inserted and no error is raised.
    ''' </summary>
    Public Sub insert_blkref(ByVal blkname As String, ByVal atrtags As String, ByVal atrvalues As String, ByVal point3d As Autodesk.AutoCAD.Geometry.Point3d, ByVal scale As Double, ByVal CurrSpaceId As ObjectId)
        '## blkname - blokas kuris talpinamas
        '## atrtags - atributu slaptažodžiai ("\"-kabliataškiu atskirta)

        Dim acCurDb As Database = HostApplicationServices.WorkingDatabase
        'Start a transaction  
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
            ' Open the BlockTable for read
            Dim acBlkTbl As BlockTable = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)
            'nustyatymai
            Dim oid As ObjectId
            Dim acEnt As Entity
            Dim acBlkRef As BlockReference = Nothing
            Dim acBlkTblRec As BlockTableRecord

            ' Open the target space for write
            If CurrSpaceId.IsNull = False Then
                acBlkTblRec = acTrans.GetObject(CurrSpaceId, OpenMode.ForWrite)
            Else
                acBlkTblRec = acTrans.GetObject(acCurDb.CurrentSpaceId, OpenMode.ForWrite)
            End If


            'check if has block 
            If acBlkTbl.Has(blkname) Then
                'open block
                Dim acBlkTbR As BlockTableRecord = acTrans.GetObject(acBlkTbl.Item(blkname), OpenMode.ForRead)

                'Create the block reference and add it to the drawing 
                acBlkRef = New BlockReference(point3d, acBlkTbl.Item(blkname))
                acBlkRef.ScaleFactors = New Autodesk.AutoCAD.Geometry.Scale3d(scale)
                acBlkRef.SetDatabaseDefaults()
                acBlkTblRec.AppendEntity(acBlkRef)
                acTrans.AddNewlyCreatedDBObject(acBlkRef, True)

                Dim atrTagArr() As String = funkcijos.txt_arr(atrtags, "\")
                Dim atrValuesArr() As String = funkcijos.txt_arr(atrvalues, "\")
                'atributų sudėjimas
                For Each oid In acBlkTbR
                    ' oid is entity ID
                    acEnt = acTrans.GetObject(oid, OpenMode.ForRead, False)
                    ' is entity an attribute definition?
                    If TypeOf acEnt Is AttributeDefinition Then
                        Dim acAttDef As AttributeDefinition = acEnt
                        Dim acAttRef As New AttributeReference
                        ' BlockTransform already holds the insertion point and ScaleFactors, so
                        ' the attribute is placed and scaled with this reference. Scale must
                        ' therefore be set before this loop.
                        acAttRef.SetAttributeFromBlock(acAttDef, acBlkRef.BlockTransform)

                        For i As Integer = 0 To UBound(atrTagArr)
                            If acAttRef.Tag = atrTagArr(i) Then
                                ' A matching tag at an index past the end of atrValuesArr throws,
                                ' so atrvalues needs at least as many entries as atrtags. If a tag
                                ' is listed twice, the later value wins.
                                acAttRef.TextString = atrValuesArr(i)
                            End If
                        Next

                        acBlkRef.AttributeCollection.AppendAttribute(acAttRef)
                        acTrans.AddNewlyCreatedDBObject(acAttRef, True)
                    End If
                Next
            End If
            'uždarymas ir patvirtinimas
            acTrans.Commit()

        End Using
    End Sub

#End Region

End Module
