' Helpers that prepare and query the active drawing. They create and make current a layer,
' linetype and table style, define a block holding a circle and an NR attribute, and find, insert
' and move block references by attribute value. Every routine opens and commits its own
' transaction, and the creating routines build a named record only when it is missing, leaving an
' existing one untouched. The selection and search functions call blkrefattr for each block
' reference while their own outer transaction is still open.
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports Teigha.Colors
Imports Teigha.Geometry

Module AcadObjektuValdymas
    ''' <summary>
    ''' Makes layer Ln current and creates it first if it is missing. An existing layer keeps its
    ''' own colour, linetype and lineweight, so Lc, Llt and Llw apply only on creation.
    ''' </summary>
    Sub SetLayerCurrent(ByVal Ln As String, ByVal Lc As Integer, ByVal Llt As String, ByVal Llw As Integer)
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using lokTrans As Transaction = db.TransactionManager.StartTransaction
            Dim layerTbl As LayerTable = lokTrans.GetObject(db.LayerTableId, OpenMode.ForRead)
            Dim linetypeTbl As LinetypeTable = lokTrans.GetObject(db.LinetypeTableId, OpenMode.ForRead)
            If Not layerTbl.Has(Ln) Then
                Dim ltr As New LayerTableRecord
                ltr.Color = Teigha.Colors.Color.FromColorIndex(ColorMethod.ByAci, Lc)
                ltr.LineWeight = Llw
                ltr.Name = Ln
                ' Any failure in loading or looking up the linetype is swallowed, so the new layer
                ' is still created with its default linetype.
                Try
                    If Not linetypeTbl.Has(Llt) Then
                        db.LoadLineTypeFile(Llt, "acad.lin")
                    End If
                    ltr.LinetypeObjectId = linetypeTbl.Item(Llt)
                Catch
                End Try
                ' The table was opened for read, so it must be upgraded before Add; the new record
                ' is then registered with the transaction so it is committed with it.
                layerTbl.UpgradeOpen()
                layerTbl.Add(ltr)
                lokTrans.AddNewlyCreatedDBObject(ltr, True)
            End If
            ' Reached for both the new and the existing layer, because it looks up the name in the
            ' table either way.
            db.Clayer = layerTbl.Item(Ln)
            lokTrans.Commit()
        End Using
    End Sub
    ''' <summary>
    ''' Sets the current entity linetype, loading it from zkada.lin when the table lacks it. Errors
    ''' are swallowed, so an unknown name leaves Celtype unchanged.
    ''' </summary>
    Private Sub SetLinetypeCurrent(ByVal ltype As String)
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using lokTrans As Transaction = db.TransactionManager.StartTransaction
            Dim linetypeTbl As LinetypeTable = lokTrans.GetObject(db.LinetypeTableId, OpenMode.ForRead)
            Try
                If Not linetypeTbl.Has(ltype) Then
                    db.LoadLineTypeFile(ltype, "zkada.lin")
                End If
                db.Celtype = linetypeTbl.Item(ltype)
            Catch
            End Try
            lokTrans.Commit()
        End Using
    End Sub
    ''' <summary>
    ''' Resets drawing defaults: the layer named by myCommands.SluoksnioVardas becomes current
    ''' (white, Continuous if new), and entity linetype and lineweight follow the layer.
    ''' </summary>
    Public Sub Braizymo_Nust()
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        SetLayerCurrent(myCommands.SluoksnioVardas, 7, "Continuous", LineWeight.ByLineWeightDefault)
        SetLinetypeCurrent("ByLayer")
        db.Celweight = Teigha.DatabaseServices.LineWeight.ByLayer
        ' ACI 256 means ByLayer, so new entities take their colour from the current layer.
        db.Cecolor = Teigha.Colors.Color.FromColorIndex(ColorMethod.ByAci, 256)
    End Sub
    ''' <summary>
    ''' Defines the block named by myCommands.BlokoVardas once, as a 0.6-radius circle at the origin
    ''' plus an NR attribute; an existing definition is left as is.
    ''' </summary>
    Public Sub Bloko_Nust()
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using lokTrans As Transaction = db.TransactionManager.StartTransaction
            Dim bt As BlockTable = lokTrans.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim acTextStyleTbl As TextStyleTable = lokTrans.GetObject(db.TextStyleTableId, OpenMode.ForRead)
            If Not bt.Has(myCommands.BlokoVardas) Then
                Dim btr As New BlockTableRecord
                btr.Name = myCommands.BlokoVardas
                ' The new record is added and registered before any entities are appended to it.
                bt.UpgradeOpen()
                bt.Add(btr)
                lokTrans.AddNewlyCreatedDBObject(btr, True)
                Dim circle1 As Circle = New Circle
                circle1.Radius = 0.6
                circle1.Normal = New Vector3d(0, 0, 1.0)
                circle1.Center = New Point3d(0, 0, 0.0)
                btr.AppendEntity(circle1)
                circle1.Layer = "0"
                ' Colour index 0 and the ByBlock linetype and lineweight on layer 0 let each
                ' inserted reference show its own colour, linetype and weight.
                circle1.ColorIndex = 0
                circle1.Linetype = "ByBlock"
                circle1.LinetypeScale = 1
                circle1.LineWeight = LineWeight.ByBlock
                ' The attribute uses text style STANDARD, which must exist or Item fails; it has
                ' tag NR with empty prompt and default.
                Dim attDef1 As AttributeDefinition = New AttributeDefinition(New Point3d(0.0, 0.0, 0.0), "", "NR", "", acTextStyleTbl.Item("STANDARD"))
                btr.AppendEntity(attDef1)
                attDef1.Layer = "0"
                attDef1.ColorIndex = 0
                attDef1.Linetype = "ByBlock"
                attDef1.LinetypeScale = 1
                attDef1.LineWeight = LineWeight.ByBlock
                ' With annotative text, the 2.5 height is a paper height scaled by the annotation
                ' scale.
                attDef1.Annotative = AnnotativeStates.True
                attDef1.Justify = AttachmentPoint.BottomLeft
                attDef1.Height = 2.5
                attDef1.Rotation = 0
                attDef1.WidthFactor = 0.8
                attDef1.Oblique = 0
                attDef1.Preset = True
                attDef1.Invisible = False
                attDef1.Constant = False
                attDef1.Verifiable = False
                attDef1.LockPositionInBlock = False
                ' Both entities are registered only after they were appended and configured, all
                ' within the same transaction.
                lokTrans.AddNewlyCreatedDBObject(circle1, True)
                lokTrans.AddNewlyCreatedDBObject(attDef1, True)
            End If
            lokTrans.Commit()
        End Using
    End Sub
    ''' <summary>
    ''' Makes the table style named in My.Settings.TableStyleName current, building it if absent. An
    ''' existing style is reused without changing its margins or heights.
    ''' </summary>
    Public Sub KTTableStyle()
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim TabStName As String = My.Settings.TableStyleName
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            'if table style does not exist create it
            Dim tblStyleDict As DBDictionary = tr.GetObject(db.TableStyleDictionaryId, OpenMode.ForWrite)
            Dim tblStyle As TableStyle
            'Text height set
            Dim th As Single = My.Settings.TableTextHeight
            ' Cell margins are one third of the text height; for example, a height of 2.5 gives
            ' margins of about 0.833.
            Dim hm As Single = th / 3
            Dim acTextStyleTbl As TextStyleTable = tr.GetObject(db.TextStyleTableId, OpenMode.ForRead)
            ' GetAt throws when the name is absent, and the Catch branch then builds the style, so
            ' that exception is the only sign of a missing style.
            Try
                tblStyle = tr.GetObject(tblStyleDict.GetAt(TabStName), OpenMode.ForWrite)
            Catch
                ' Data, header and title rows get identical settings: centred string cells in the
                ' Standard text style at height th.
                tblStyle = New TableStyle
                tblStyle.SetMargin(CellMargins.Bottom, hm, "_DATA")
                tblStyle.SetMargin(CellMargins.Left, hm, "_DATA")
                tblStyle.SetMargin(CellMargins.Right, hm, "_DATA")
                tblStyle.SetMargin(CellMargins.Top, hm, "_DATA")
                tblStyle.SetDataType(DataType.String, UnitType.Distance, RowType.DataRow)
                tblStyle.SetAlignment(CellAlignment.MiddleCenter, RowType.DataRow)
                tblStyle.SetTextStyle(acTextStyleTbl.Item("Standard"), RowType.DataRow)
                tblStyle.SetTextHeight(th, RowType.DataRow)
                tblStyle.SetMargin(CellMargins.Bottom, hm, "_HEADER")
                tblStyle.SetMargin(CellMargins.Left, hm, "_HEADER")
                tblStyle.SetMargin(CellMargins.Right, hm, "_HEADER")
                tblStyle.SetMargin(CellMargins.Top, hm, "_HEADER")
                tblStyle.SetDataType(DataType.String, UnitType.Distance, RowType.HeaderRow)
                tblStyle.SetAlignment(CellAlignment.MiddleCenter, RowType.HeaderRow)
                tblStyle.SetTextStyle(acTextStyleTbl.Item("Standard"), RowType.HeaderRow)
                tblStyle.SetTextHeight(th, RowType.HeaderRow)
                tblStyle.SetMargin(CellMargins.Bottom, hm, "_TITLE")
                tblStyle.SetMargin(CellMargins.Left, hm, "_TITLE")
                tblStyle.SetMargin(CellMargins.Right, hm, "_TITLE")
                tblStyle.SetMargin(CellMargins.Top, hm, "_TITLE")
                tblStyle.SetDataType(DataType.String, UnitType.Distance, RowType.TitleRow)
                tblStyle.SetAlignment(CellAlignment.MiddleCenter, RowType.TitleRow)
                tblStyle.SetTextStyle(acTextStyleTbl.Item("Standard"), RowType.TitleRow)
                tblStyle.SetTextHeight(th, RowType.TitleRow)
                ' The style is stored in the dictionary under the settings name before it is
                ' registered with the transaction.
                tblStyleDict.SetAt(TabStName, tblStyle)
                tr.AddNewlyCreatedDBObject(tblStyle, True)
            End Try
            tblStyle.Dispose()
            ' The dictionary is opened for write at the start and downgraded here once any
            ' addition is done, before its id is read back.
            tblStyleDict.DowngradeOpen()
            'Set CurrentTableStyle to created style.
            db.Tablestyle = tblStyleDict.GetAt(TabStName)
            'Dispose of the unmanaged resource object.
            tblStyleDict.Dispose()
            tr.Commit()
        End Using
    End Sub
    ''' <summary>
    ''' Returns the id of the first attribute reference whose tag equals vardas exactly
    ''' (case-sensitive string comparison). It opens its own transaction, which nests inside a
    ''' caller's open one.
    ''' </summary>
    Function blkrefattr(ByVal oid As ObjectId, ByVal vardas As String) As ObjectId
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        blkrefattr = Nothing
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim br As BlockReference = tr.GetObject(oid, OpenMode.ForRead)
            Dim attcol As AttributeCollection = br.AttributeCollection
            ' With no matching tag, or no attributes, ObjectId.Null is returned.
            For Each objid As ObjectId In attcol
                Dim attref As AttributeReference = tr.GetObject(objid, OpenMode.ForRead)
                If attref.Tag = vardas Then
                    blkrefattr = objid
                    Exit For
                End If
            Next
            tr.Commit()
        End Using
    End Function
    ''' <summary>
    ''' Prompts the user to pick block references whose names appear in the comma-separated blknames
    ''' and returns the atrtag attribute text of each pick that has one. The result is an empty
    ''' array when no names are given, the prompt is cancelled or nothing matches.
    ''' </summary>
    Function select_acad_blkrefatr_toarray(ByVal blknames As String, ByVal atrtag As String,
                                           ByVal promt As String) As Array
        Dim arr_blknam() As String = funkcijos.txt_arr(blknames, ",")
        ' A zero-length array, grown by one slot per attribute found.
        Dim arrfrom(-1) As String
        If arr_blknam.Length > 0 Then
            Dim db As Database = HostApplicationServices.WorkingDatabase
            Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim ar_si As Integer = UBound(arr_blknam)
                ' The filter needs one slot per name plus the two OR brackets. For two names A and
                ' B, ar_si is 1, so four slots hold <OR, A, B and OR>.
                Dim ar_filter(ar_si + 2) As TypedValue
                ar_filter.SetValue(New TypedValue(DxfCode.Operator, "<OR"), 0)
                For indx As Integer = 0 To ar_si
                    ar_filter.SetValue(New TypedValue(DxfCode.BlockName, arr_blknam(indx)), indx + 1)
                Next
                ar_filter.SetValue(New TypedValue(DxfCode.Operator, "OR>"), ar_si + 2)
                Dim flt As New SelectionFilter(ar_filter)
                Dim opt As New PromptSelectionOptions
                opt.MessageForAdding = promt
                opt.AllowDuplicates = False
                opt.AllowSubSelections = True
                ' The filter lets only references to the listed blocks into the selection, so each
                ' picked id can be opened as a BlockReference.
                Dim rez As PromptSelectionResult = ed.GetSelection(opt, flt)
                If rez.Status = PromptStatus.OK Then
                    Dim sSet As SelectionSet = rez.Value
                    For Each ste As SelectedObject In sSet
                        If Not IsDBNull(ste) Then
                            Dim br As BlockReference = tr.GetObject(ste.ObjectId, OpenMode.ForRead)
                            If Not IsDBNull(br) Then
                                Dim atrId As ObjectId = blkrefattr(br.ObjectId, atrtag)
                                Dim ar As AttributeReference = If(atrId.IsNull, Nothing, tr.GetObject(atrId, OpenMode.ForRead))
                                If Not IsNothing(ar) Then
                                    ' ReDim Preserve copies the array on each hit, keeping values
                                    ' in selection-set order.
                                    ReDim Preserve arrfrom(UBound(arrfrom) + 1)
                                    arrfrom(UBound(arrfrom)) = ar.TextString
                                End If
                            End If
                        End If
                    Next
                End If
                tr.Commit()
            End Using
        End If
        select_acad_blkrefatr_toarray = arrfrom
    End Function
    ''' <summary>
    ''' Searches the whole drawing for references to blkname on layer layname whose atrtag attribute
    ''' equals atrvalue. With no Exit For, the last match in the selection set wins, and
    ''' ObjectId.Null comes back when nothing matches.
    ''' </summary>
    Function get_blkref(ByVal blkname As String, ByVal atrtag As String,
                        ByVal atrvalue As String, ByVal layname As String) As ObjectId
        get_blkref = Nothing
        Dim db As Database = HostApplicationServices.WorkingDatabase
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim ar_filter(1) As TypedValue
            ar_filter.SetValue(New TypedValue(DxfCode.BlockName, blkname), 0)
            ' Two plain filter entries are combined with AND, so both the block name and the layer
            ' must match.
            ar_filter.SetValue(New TypedValue(DxfCode.LayerName, layname), 1)
            Dim flt As New SelectionFilter(ar_filter)
            Dim ret = ed.SelectAll(flt)
            If ret.Status = PromptStatus.OK Then
                Dim sSet As SelectionSet = ret.Value
                For Each ste As SelectedObject In sSet
                    If Not IsDBNull(ste) Then
                        Dim br As BlockReference = tr.GetObject(ste.ObjectId, OpenMode.ForRead)
                        If Not IsDBNull(br) Then
                            Dim atrId As ObjectId = blkrefattr(br.ObjectId, atrtag)
                            Dim ar As AttributeReference = If(atrId.IsNull, Nothing, tr.GetObject(atrId, OpenMode.ForRead))
                            If Not IsNothing(ar) AndAlso ar.TextString = atrvalue Then
                                get_blkref = br.ObjectId
                            End If
                        End If
                    End If
                Next
            End If
            tr.Commit()
        End Using
    End Function
    ''' <summary>
    ''' Moves a block reference so its insertion point lands on point3d.
    ''' </summary>
    Public Sub set_blkref_insertion_point(Oid As ObjectId, point3d As Point3d)
        Dim db As Database = HostApplicationServices.WorkingDatabase
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim br As BlockReference = tr.GetObject(Oid, OpenMode.ForWrite)
            ' The vector from the current position to the target is applied as a displacement; for
            ' example, moving from (1,2,0) to (4,6,0) is a shift of (3,4,0).
            Dim displacement As Vector3d = br.Position.GetVectorTo(point3d)
            br.TransformBy(Matrix3d.Displacement(displacement))
            tr.Commit()
        End Using
    End Sub
    ''' <summary>
    ''' Inserts blkname at point3d with uniform scale into the given space, or into the current
    ''' space when CurrSpaceId is null. Nothing is inserted if the block is not defined.
    ''' </summary>
    Public Sub insert_blkref(ByVal blkname As String, ByVal atrtags As String,
                             ByVal atrvalues As String, ByVal point3d As Point3d, ByVal scale As Double, ByVal CurrSpaceId As ObjectId)
        Dim db As Database = HostApplicationServices.WorkingDatabase
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim blockTbl As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim objId As ObjectId
            Dim br As BlockReference = Nothing
            Dim ent As Entity
            Dim attDef As AttributeDefinition
            Dim block As BlockTableRecord
            Dim currspace As BlockTableRecord
            If CurrSpaceId.IsNull Then
                currspace = tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite)
            Else
                currspace = tr.GetObject(CurrSpaceId, OpenMode.ForWrite)
            End If
            If blockTbl.Has(blkname) Then
                block = tr.GetObject(blockTbl.Item(blkname), OpenMode.ForRead)
                ' SetDatabaseDefaults after the scale gives the reference the current layer,
                ' colour and linetype; the reference is appended and registered before attributes
                ' are attached.
                br = New BlockReference(point3d, blockTbl.Item(blkname))
                br.ScaleFactors = New Scale3d(scale)
                br.SetDatabaseDefaults()
                currspace.AppendEntity(br)
                tr.AddNewlyCreatedDBObject(br, True)
                ' Tags and values are split on backslash and paired by position; for example, tags
                ' NR\X with values 5\Y set NR to 5 and X to Y.
                Dim Tgs = funkcijos.txt_arr(atrtags, "\")
                Dim Vls = funkcijos.txt_arr(atrvalues, "\")
                For Each objId In block
                    ent = tr.GetObject(objId, OpenMode.ForRead, False)
                    If TypeOf ent Is AttributeDefinition Then
                        attDef = ent
                        Dim attReference As AttributeReference = New AttributeReference()
                        ' Copies the definition's text, tag and placement through the reference's
                        ' transform, so attributes follow the insertion point and scale.
                        attReference.SetAttributeFromBlock(attDef, br.BlockTransform)
                        ' Every tag is compared, so a repeated tag takes its last value, and an
                        ' attribute with no listed tag keeps its definition default.
                        For i = 0 To UBound(Tgs)
                            If attReference.Tag = Tgs(i) Then
                                attReference.TextString = Vls(i)
                            End If
                        Next
                        ' The attribute must be appended to the reference's collection before it
                        ' is registered with the transaction.
                        br.AttributeCollection.AppendAttribute(attReference)
                        tr.AddNewlyCreatedDBObject(attReference, True)
                    End If
                Next
            End If
            tr.Commit()
        End Using
    End Sub
End Module
