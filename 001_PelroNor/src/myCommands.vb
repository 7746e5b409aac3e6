' Loads user settings into shared fields when AutoCAD loads the assembly, then runs a
' registry-based trial and licence check whose outcome is kept in ProgramActive. Three drawing
' commands use those fields. zkadaKT and KT_plinevertex insert point blocks whose "NR" attribute
' holds a running label, placing them at picked points or at polyline vertices. CPout finds every
' such block on the configured layer and splits them into numeric and text IDs. It writes their
' coordinates to a GSI16 or delimited text file and builds a table in the drawing. Initialize must
' run ReadSettings first, because every command reads the shared fields and checks ProgramActive
' before doing anything.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Microsoft.Win32
Imports Autodesk.AutoCAD.Windows
Imports System.Data

''' <summary>
''' Because the class implements IExtensionApplication, AutoCAD calls Initialize once when the
''' assembly loads and Terminate when it unloads. The command methods are instance members, but all
''' the state they share is kept in Shared fields.
''' </summary>
Public Class myCommands
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication
    ''' <summary>
    ''' mast multiplies every drawn size: the inserted block scale, the table column widths, the row
    ''' heights and the text heights. TblTextHeight is given in drawing units before that scaling.
    ''' </summary>
    Public Shared mast, TblTextHeight As Single
    ''' <summary>
    ''' TblFColumsOrder and TblColumsWidth are comma-separated lists that ReadSettings breaks into
    ''' tblorder and the four TblColNw widths. Delimiter separates fields in the Txt export only.
    ''' </summary>
    Public Shared SluoksnioVardas, BlokoVardas, TblTitle, IDheader, Xheader, Yheader, Zheader, TblStyleName, TblFColumsOrder, TblColumsWidth, Delimiter As String
    ''' <summary>
    ''' Widths of the four columns in one ID/X/Y/Z group, before scaling by mast. Each extra group
    ''' that CPout adds to the right gets the same four widths.
    ''' </summary>
    Public Shared TblCol1w, TblCol2w, TblCol3w, TblCol4w As Single
    ''' <summary>
    ''' Keys "ID", "X", "Y" and "Z" in output order. The array index picks the table column within a
    ''' group. In the Txt export it also decides the separator: positions 0 to 2 end with Delimiter
    ''' and position 3 onward end with a line break. Any other key writes nothing.
    ''' </summary>
    Public Shared tblorder() As String
    ''' <summary>
    ''' When True, the GSI16 export writes Y into word 81 and X into word 82. The Txt file and the
    ''' table are not affected.
    ''' </summary>
    Public Shared Gsi16SwapXY As Boolean
    ''' <summary>
    ''' Starts True and is set to False by any failed or expired check in Initialize. Each command
    ''' tests it first and does nothing while it is False.
    ''' </summary>
    Public Shared ProgramActive As Boolean = True
    Public Shared programKey As String = "SampleVendor\CoordinateExtractor2"
    Public Shared sAppName As String = "CoordinateExtractor2"
    ''' <summary>
    ''' Receives GetSerialKey() during Initialize. It is later cut down to the six characters after
    ''' its first underscore, and that value is what gets compared with the stored key.
    ''' </summary>
    Public Shared kompoID As String = ""
    ''' <summary>
    ''' Copies every setting into the shared fields. The width list is indexed 0 to 3, so
    ''' TblColumsWidth must yield at least four entries. With fewer, an IndexOutOfRangeException is
    ''' raised. A non-numeric entry fails the implicit String-to-Single conversion.
    ''' </summary>
    Public Shared Sub ReadSettings()
        mast = My.Settings.Scale             'ziurim nustatymu faile (arba ateityje db), jei null veliau gali keist
        SluoksnioVardas = My.Settings.LayerName
        BlokoVardas = My.Settings.BlockName
        TblTitle = My.Settings.TableTitle
        IDheader = My.Settings.IdHeader
        Xheader = My.Settings.XHeader
        Yheader = My.Settings.YHeader
        Zheader = My.Settings.ZHeader
        TblStyleName = My.Settings.TableStyleName
        TblFColumsOrder = My.Settings.TableFileColumnsOrder
        TblColumsWidth = My.Settings.TableColumnsWidth
        TblTextHeight = My.Settings.TableTextHeight
        Gsi16SwapXY = My.Settings.GSI16SwapXY
        Delimiter = My.Settings.Delimiter
        ' Example: "20,30,30,25" gives TblCol1w=20, TblCol2w=30, TblCol3w=30, TblCol4w=25. Any
        ' entries past the fourth are ignored here.
        Dim tblwidths() As String = funkcijos.txt_arr(TblColumsWidth, ",")
        TblCol1w = tblwidths(0)
        TblCol2w = tblwidths(1)
        TblCol3w = tblwidths(2)
        TblCol4w = tblwidths(3)
        tblorder = funkcijos.txt_arr(TblFColumsOrder, ",")
    End Sub

    ''' <summary>
    ''' Settings are read before anything can fail, so the shared fields are filled even if the
    ''' registry check ends with ProgramActive False. The notice form is only shown when the check
    ''' leaves the program active.
    ''' </summary>
    Public Sub Initialize() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Initialize
        ReadSettings()
        '############################ tikrinimas ar veikia programa ##################################
        Dim gFound As Boolean = False
        ' By default the notice closes after 1.5 seconds with no message. Only the trial branch
        ' lengthens it to 3 seconds and sets a remaining-days text.
        Dim notice As New Pranesimas
        notice.AppName.Text = sAppName
        notice.Timer1.Interval = 1500
        notice.Message.Text = ""
        Try
            Dim SubKey2 As RegistryKey
            ' HKCU\Software is opened writable because the trial branch and the first-run branch
            ' both write values below it.
            Dim SubKey1 As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
            kompoID = GetSerialKey()
            ' On a first run the application subkey is missing. The first pass creates it and may
            ' seed the trial values, and the next pass finds it and reads them. A found key always
            ' leaves the loop on that pass, either through Exit While or through the gFound test
            ' below.
            While (Not gFound)
                ' regApp is opened read-only and must already exist. If programKey is absent,
                ' regApp is Nothing, GetSubKeyNames throws, and the outer Catch reports an
                ' initializing error with ProgramActive False.
                Dim regApp As RegistryKey = SubKey1.OpenSubKey(programKey)
                Dim subKeys() As String
                subKeys = regApp.GetSubKeyNames()
                For i = 0 To subKeys.Length - 1
                    ' The match ignores case, so a subkey that differs from sAppName only in
                    ' letter case is treated as the same application key.
                    If (subKeys(i).Equals(sAppName, StringComparison.OrdinalIgnoreCase)) Then
                        gFound = True
                        SubKey2 = regApp.OpenSubKey(sAppName, True)
                        Try
                            ' P3 is decrypted with the MKey/MIV pair, and the six characters after
                            ' the first underscore are compared with the same slice of kompoID.
                            ' Example: "AB_123456X" gives p1=3 and the slice "123456". With no
                            ' underscore InStr returns 0, so Mid starts at character 1 and takes
                            ' the first six.
                            Dim pilnasRaktas As String = decrypt(SubKey2.GetValue("P3"), MKey(), MIV())
                            Dim p1 As Integer = InStr(pilnasRaktas, "_", CompareMethod.Text)
                            Dim p2 As Integer = InStr(kompoID, "_", CompareMethod.Text)
                            Dim rakEil As String = Mid(pilnasRaktas, p1 + 1, 6)
                            kompoID = Mid(kompoID, p2 + 1, 6)
                            ' A matching slice skips the trial counting entirely and leaves
                            ' ProgramActive True. Only a mismatch reads and updates the day
                            ' counter.
                            If rakEil <> kompoID Then
                                '--------------------- check trial valid days ---------------------
                                Dim totaldays As Integer
                                Dim todate As Date
                                Dim fromdate As Date
                                Dim difference As Integer
                                Dim remains As Integer
                                Dim dayformat As String
                                Dim Session_code As String
                                ' P2 holds the days still left and P1 the date of the last start,
                                ' both under the TrialKey/TrialIV pair. A value that fails to
                                ' decrypt or convert lands in the security-error Catch.
                                totaldays = CInt(decrypt(SubKey2.GetValue("P2"), TrialKey(), TrialIV()))
                                fromdate = CDate(decrypt(SubKey2.GetValue("P1"), TrialKey(), TrialIV()))
                                todate = Date.Today
                                Dim ts As TimeSpan = todate.Subtract(fromdate)
                                ' Math.Abs makes a clock set backwards count as elapsed days too.
                                ' Example: P2=30 and P1 three days ago give difference=3 and
                                ' remains=27. Starting again the same day gives difference=0, so
                                ' remains stays 27.
                                difference = Math.Abs(CInt(ts.Days))
                                If totaldays >= difference Then
                                    remains = totaldays - difference
                                Else
                                    remains = 0
                                End If
                                ' When the days are used up, the program is disabled for this
                                ' session and InputLicenceKey is handed the six-character kompoID
                                ' slice. The counter is still written back below as 0.
                                If remains <= 0 Then
                                    ProgramActive = False
                                    InputLicenceKey(kompoID)
                                Else
                                    dayformat = " days"
                                    ' Only 1 and 21 get the singular word. Every other count,
                                    ' including 0 and 11, keeps " days".
                                    If remains = 1 Or remains = 21 Then dayformat = " day"
                                    notice.Timer1.Interval = 3000
                                    notice.Message.Text = sAppName & " will be valid for " & remains & dayformat
                                End If ' Lieka x dienu 
                                ' Rewriting P2 with the remaining count and P1 with today is what
                                ' makes the count go down over time. Each start subtracts only the
                                ' days since the previous start, not since the trial began.
                                SubKey2.SetValue("P2", encrypt(remains, TrialKey(), TrialIV()))
                                Session_code = encrypt(Date.Today, TrialKey(), TrialIV())
                                SubKey2.SetValue("P1", Session_code, RegistryValueKind.String)
                                '------------------------------------------------------------------
                            End If
                            ' The key is closed and the While is left straight from inside the
                            ' For. The trial branch and the licensed branch both end here.
                            SubKey1.Close()
                            Exit While
                        Catch
                            ProgramActive = False
                            MsgBox(sAppName & " security error", MsgBoxStyle.Critical, sAppName)
                            SubKey1.Close()
                        End Try
                    End If
                Next
                If gFound Then
                    Exit While
                Else
                    ' Reached only when no matching subkey exists. The application key is created
                    ' under programKey, opened writable for that call, and its values are filled
                    ' below only if the marker check says so.
                    SubKey2 = SubKey1.OpenSubKey(programKey, True).CreateSubKey(sAppName)
                End If
                'if not installed
                Dim SubKeyDef As RegistryKey = Registry.CurrentUser.OpenSubKey("System\RxC", True)
                ' CreateSubKey is the fallback when the key cannot be opened, so SubKeyDef is
                ' never Nothing past this line.
                If IsNothing(SubKeyDef) Then SubKeyDef = Registry.CurrentUser.CreateSubKey("System\RxC")
                Dim SubKeyIsNull As Boolean = False
                Try
                    ' An exception here can only come from a missing "C4" subkey, because
                    ' OpenSubKey then returns Nothing. If "C4" exists but has no "Default" value,
                    ' GetValue returns Nothing quietly and SubKeyIsNull stays False.
                    Dim sDef As String = SubKeyDef.OpenSubKey("C4").GetValue("Default")
                Catch
                    SubKeyIsNull = True
                End Try
                ' Seeding happens only while "C4" is absent. Creating it here means a later
                ' recreation of the application key gets no fresh P1/P2/P3 values.
                If SubKeyIsNull Then
                    SubKeyDef.CreateSubKey("C4")
                    ' P1 is set to today and P2 to 30 under the trial key pair. P3 gets a fixed
                    ' word under the MKey pair, so the next pass takes the comparison at the P3
                    ' check and counts down from 30.
                    Dim Session_code As String = encrypt(Date.Today.ToString(), TrialKey(), TrialIV())
                    Dim Week_code As String = encrypt("30", TrialKey(), TrialIV())
                    Dim Full_code As String = encrypt("Bandomasis", MKey(), MIV())
                    SubKey2.SetValue("P1", Session_code, RegistryValueKind.String)
                    SubKey2.SetValue("P2", Week_code, RegistryValueKind.String)
                    SubKey2.SetValue("P3", Full_code, RegistryValueKind.String)
                End If
                SubKeyDef.Close()
                Registry.CurrentUser.Close()
            End While
        Catch ex As System.Exception
            ' Covers failures outside the inner Try, such as a missing programKey or registry
            ' access errors. Exit Sub also skips the notice form.
            ProgramActive = False
            MsgBox("Initializing error " & ex.ToString(), MsgBoxStyle.Critical, sAppName)
            Exit Sub
        End Try
        If ProgramActive Then Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(notice)
    End Sub
    Public Sub Terminate() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Terminate
        ' Saving on unload makes any changes to My.Settings made during the session persist to the
        ' next start.
        My.Settings.Save()
    End Sub
    <CommandMethod("DRAVIRIO", "DRAVIRIO-COORDEX2_SETT", CommandFlags.Modal)> _
           Public Sub nustatymai()
        ' The dialog is modal, so the command waits until it closes. It does not call ReadSettings
        ' itself.
        If ProgramActive Then Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(New Settings)
    End Sub
    <CommandMethod("DRAVIRIO", "DRAVIRIO-COORDEX2_POINT", CommandFlags.Modal)> _
    Public Sub zkadaKT()
        If ProgramActive Then
            Bloko_Nust()
            Braizymo_Nust() 'patikrina ar yra trukstami sluoksniai
            Dim acDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
            Dim ed As Editor = acDoc.Editor
            Dim pStrOpts As PromptStringOptions = New PromptStringOptions("" & vbLf & "Enter coordinated point number ( 1, 2, ..., A1, A2, ..., A, B, ...):")
            ' The Integer 1 is converted to the string "1", so pressing Enter starts numbering at
            ' 1.
            pStrOpts.DefaultValue = 1
            Dim sPV As PromptResult = acDoc.Editor.GetString(pStrOpts)
            If sPV.Status = PromptStatus.OK Then
                Dim pt_Name As String = sPV.StringResult
                Dim u = 0
                ' Counts how many trailing characters form a number. Example "A12": "2" is numeric
                ' (u=1), "12" is numeric (u=2), "A12" is not, so u=2, the prefix is "A" and the
                ' number 12. The u < Length test stops the loop when the whole entry is digits.
                Do While IsNumeric(Right(pt_Name, u + 1)) And u < pt_Name.Length ' skaitmenys pabaigoje
                    u = u + 1
                Loop
                Dim pt_Num As Integer
                Dim pt_text As String = ""
                If u > 0 Then ' jei taskas turi numeri nuskaitom
                    ' One is subtracted because the loop raises pt_Num before each insert. "A12"
                    ' labels the first block A12 and the next A13. A label with no digits, such as
                    ' "B", starts at B1.
                    pt_Num = CInt(Microsoft.VisualBasic.Right(pt_Name, u)) - 1
                    pt_text = Microsoft.VisualBasic.Left(pt_Name, pt_Name.Length - u)
                Else
                    pt_text = pt_Name
                    pt_Num = 0
                End If
                Dim pPtOpts As PromptPointOptions = New PromptPointOptions("" & vbLf & "Pick point location")
                ' AllowNone lets Enter return status None, which leaves the loop just like Esc
                ' does.
                pPtOpts.AllowNone = True
                Do
                    Dim pPtRes As PromptPointResult = ed.GetPoint(pPtOpts)
                    If pPtRes.Status <> PromptStatus.OK Then
                        Exit Do
                    End If
                    pt_Num = pt_Num + 1 'padidina taska
                    ' The label goes into the "NR" attribute, which is the same tag CPout reads
                    ' back with blkrefattr when it exports.
                    insert_blkref(BlokoVardas, "NR", pt_text & (pt_Num).ToString(), pPtRes.Value, mast, Nothing)
                Loop
            End If
        End If ' If ProgramActive
    End Sub
    <CommandMethod("DRAVIRIO", "DRAVIRIO-COORDEX2_POLY", CommandFlags.Modal)> _
    Public Sub KT_plinevertex()
        If ProgramActive Then
            Bloko_Nust()
            Braizymo_Nust() 'patikrina ar yra trukstami sluoksniai
            Dim acDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
            Dim acCurDb As Database = acDoc.Database
            Dim ed As Editor = acDoc.Editor
            Dim pPtOpts As PromptEntityOptions = New PromptEntityOptions("" & vbLf & "Select polyline to coordinate")
            Dim pPtRes As PromptEntityResult
            pPtRes = ed.GetEntity(pPtOpts)
            If pPtRes.Status = PromptStatus.OK Then
                Dim acObjId As ObjectId = pPtRes.ObjectId
                ' Only lightweight polylines pass this check. Old-style 2D and 3D polylines and
                ' any other entity end the command without a message.
                If acObjId.ObjectClass.Name = "AcDbPolyline" Then
                    Dim pStrOpts As PromptStringOptions = New PromptStringOptions("" & vbLf & "Enter coordinated point number ( 1, 2, ..., A1, A2, ..., A, B, ...):")
                    pStrOpts.DefaultValue = 1
                    Dim sPV As PromptResult = acDoc.Editor.GetString(pStrOpts)
                    If sPV.Status = PromptStatus.OK Then
                        Dim pt_Name As String = sPV.StringResult
                        Dim u = 0
                        Do While IsNumeric(Microsoft.VisualBasic.Right(pt_Name, u + 1)) And u < pt_Name.Length ' skaitmenys pabaigoje
                            u = u + 1
                        Loop
                        Dim pt_Num As Integer
                        Dim pt_text As String = ""
                        If u > 0 Then ' jei taskas turi numeri nuskaitom
                            ' Here the number is not reduced by one, because it is added to the
                            ' vertex index starting at 0. Example: "P5" on a three-vertex polyline
                            ' gives P5, P6, P7. A label with no digits starts at 1, so "K" gives
                            ' K1, K2 and so on.
                            pt_Num = Microsoft.VisualBasic.Right(pt_Name, u)
                            pt_text = Microsoft.VisualBasic.Left(pt_Name, pt_Name.Length - u)
                        Else
                            pt_text = pt_Name
                            pt_Num = 1
                        End If
                        ' The transaction only reads the polyline. insert_blkref runs inside it
                        ' for each vertex, and the commit happens after the last vertex.
                        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
                            Dim acPoly As Polyline = acTrans.GetObject(pPtRes.ObjectId, OpenMode.ForRead)
                            Dim acVert As Point3d
                            For i As Integer = 0 To acPoly.NumberOfVertices() - 1
                                ' GetPoint3dAt returns the vertex in world coordinates, including
                                ' the polyline's elevation. A closed polyline does not repeat its
                                ' first vertex, so the first label is not used twice.
                                acVert = acPoly.GetPoint3dAt(i)
                                insert_blkref(BlokoVardas, "NR", pt_text & (i + pt_Num).ToString(), acVert, mast, Nothing)
                            Next
                            acTrans.Commit()
                        End Using
                    End If
                End If
            End If
        End If
    End Sub
    <CommandMethod("DRAVIRIO", "DRAVIRIO-COORDEX2_EX", CommandFlags.Modal)> _
    Public Sub CPout()
        If ProgramActive Then
            Braizymo_Nust() 'patikrina ar yra trukstami sluoksniai
            KTTableStyle()
            Dim acDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
            Dim acCurDb As Database = acDoc.Database
            Dim ed As Editor = acDoc.Editor
            Try
                Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
                    ' The AND group keeps only references to block BlokoVardas on layer
                    ' SluoksnioVardas. SelectAll applies the filter to the whole drawing without a
                    ' pick.
                    Dim acSelTypes(3) As TypedValue
                    acSelTypes.SetValue(New TypedValue(DxfCode.Operator, "<AND"), 0)
                    acSelTypes.SetValue(New TypedValue(DxfCode.BlockName, BlokoVardas), 1)
                    acSelTypes.SetValue(New TypedValue(DxfCode.LayerName, SluoksnioVardas), 2)
                    acSelTypes.SetValue(New TypedValue(DxfCode.Operator, "AND>"), 3)

                    Dim acSelFltr As SelectionFilter = New SelectionFilter(acSelTypes)
                    Dim acSS As PromptSelectionResult = acDoc.Editor.SelectAll(acSelFltr)
                    If acSS.Status = PromptStatus.OK Then
                        ' Later code reads these rows by position, Item(1) to Item(4), as NR, X, Y
                        ' and Z. The column layout of both tables must keep that order.
                        Dim P_numeric As New DataSet1.CP_NumericDataTable
                        Dim P_string As New DataSet1.CP_StringDataTable
                        Dim acSSet As SelectionSet = acSS.Value
                        For Each acSSObj As SelectedObject In acSSet
                            Dim r_num As DataSet1.CP_NumericRow = P_numeric.NewCP_NumericRow
                            Dim r_str As DataSet1.CP_StringRow = P_string.NewCP_StringRow
                            Dim acBlkRef As BlockReference = acTrans.GetObject(acSSObj.ObjectId, OpenMode.ForRead)
                            Dim nrId As ObjectId = blkrefattr(acBlkRef.ObjectId, "NR")
                            ' A matching block with no "NR" attribute is skipped without any
                            ' message, so it does not count toward countall.
                            Dim acAttRef As AttributeReference = If(nrId.IsNull, Nothing, acTrans.GetObject(nrId, OpenMode.ForRead))
                            If Not IsNothing(acAttRef) Then
                                Dim nrText = acAttRef.TextString
                                ' Numeric IDs go to a separate table so they sort as numbers (2
                                ' before 10). Text IDs sort as strings. Every export writes all
                                ' numeric points before all text ones. "05", "1.5" and IDs past the
                                ' Integer range stay text, as typed.
                                Dim numeris As Integer
                                If Integer.TryParse(nrText, numeris) AndAlso numeris.ToString = nrText Then
                                    r_num.NR = numeris
                                    ' Position is the block insertion point in world coordinates,
                                    ' so the exported coordinates are the picked or vertex points
                                    ' that zkadaKT and KT_plinevertex used.
                                    r_num.X = acBlkRef.Position.X
                                    r_num.Y = acBlkRef.Position.Y
                                    r_num.Z = acBlkRef.Position.Z
                                    P_numeric.AddCP_NumericRow(r_num)
                                Else
                                    r_str.NR = nrText
                                    r_str.X = acBlkRef.Position.X
                                    r_str.Y = acBlkRef.Position.Y
                                    r_str.Z = acBlkRef.Position.Z
                                    P_string.AddCP_StringRow(r_str)
                                End If
                            End If
                        Next
                        Dim col As String = "NR"
                        ' Sorting by NR places equal IDs next to each other, which the duplicate
                        ' check in the table loop depends on.
                        Dim dbNum() As System.Data.DataRow = P_numeric.Select(Nothing, col, DataViewRowState.CurrentRows)
                        Dim dbstr() As System.Data.DataRow = P_string.Select(Nothing, col, DataViewRowState.CurrentRows)
                        Dim countall As Integer = dbNum.Length + dbstr.Length
                        ' With no labelled blocks, no prompts appear and the transaction commits
                        ' with nothing changed.
                        If countall > 0 Then
                            ed.WriteMessage(vbLf & "Found " & countall.ToString & " points in layer '" & SluoksnioVardas & "'")
                            Dim pIntOpts As PromptIntegerOptions = New PromptIntegerOptions("" & vbLf & "Digits after the decimal point:")
                            pIntOpts.DefaultValue = 2
                            pIntOpts.AllowNone = False
                            pIntOpts.AllowNegative = False
                            pIntOpts.AllowZero = True
                            Dim pDigitsRes As PromptIntegerResult = acDoc.Editor.GetInteger(pIntOpts)
                            ' Esc here leaves the Using block before anything is written, so no
                            ' file or table is produced.
                            If pDigitsRes.Status <> PromptStatus.OK Then Exit Sub
                            Dim digits As Integer = pDigitsRes.Value
                            Dim pKeywordOpts As PromptKeywordOptions = New PromptKeywordOptions("")
                            pKeywordOpts.Message = vbLf & "Type of file:"
                            pKeywordOpts.Keywords.Add("Gsi16")
                            pKeywordOpts.Keywords.Add("Txt")
                            ' AllowNone lets Enter skip writing a file and go straight to the
                            ' table prompts.
                            pKeywordOpts.AllowNone = True
                            Dim pKeywordRes As PromptResult = acDoc.Editor.GetKeywords(pKeywordOpts)
                            If pKeywordRes.Status = PromptStatus.OK Then
                                Select Case pKeywordRes.StringResult
                                    Case "Gsi16"
                                        ' The suggested name carries today's date, for example
                                        ' GSI16_ followed by the yyyy-MM-dd date.
                                        ' AllowAnyExtension lets the user keep an extension other
                                        ' than gsi.
                                        Dim fd As SaveFileDialog = New SaveFileDialog("Save GSI16", "\GSI16_" & DateTime.Today.ToString("yyyy-MM-dd"), "gsi", "StakeOut", SaveFileDialog.SaveFileDialogFlags.AllowAnyExtension)
                                        Dim result As System.Windows.Forms.DialogResult = fd.ShowDialog()
                                        If result = System.Windows.Forms.DialogResult.OK Then
                                            Dim fd_path As String = fd.Filename
                                            Dim gsi As String = ""
                                            Dim ry_x As Double
                                            Dim ry_y As Double
                                            For i = 0 To (dbNum.Length - 1)
                                                If Gsi16SwapXY = True Then
                                                    ' Item(2) is X and Item(3) is Y, so this branch
                                                    ' swaps them before rounding.
                                                    ry_x = Math.Round(dbNum(i).Item(3), digits)
                                                    ry_y = Math.Round(dbNum(i).Item(2), digits)
                                                Else
                                                    ry_x = Math.Round(dbNum(i).Item(2), digits)
                                                    ry_y = Math.Round(dbNum(i).Item(3), digits)
                                                End If
                                                ' Values are rounded first and then multiplied by
                                                ' 1000 for the 81, 82 and 83 words. Example: X
                                                ' 123.456 with 2 digits becomes 123.46 and then
                                                ' 123460. Each point is one line, with numeric IDs
                                                ' first and text IDs after them.
                                                gsi = gsi & "*11...." & gsi16_format(dbNum(i).Item(1).ToString) & " 81...0" & gsi16_format(ry_x * 1000) & " 82...0" & gsi16_format(ry_y * 1000) & " 83...0" & gsi16_format(Math.Round(dbNum(i).Item(4), digits) * 1000) & vbNewLine
                                            Next
                                            For i = 0 To (dbstr.Length - 1)
                                                If Gsi16SwapXY = True Then
                                                    ry_x = Math.Round(dbstr(i).Item(3), digits)
                                                    ry_y = Math.Round(dbstr(i).Item(2), digits)
                                                Else
                                                    ry_x = Math.Round(dbstr(i).Item(2), digits)
                                                    ry_y = Math.Round(dbstr(i).Item(3), digits)
                                                End If
                                                gsi = gsi & "*11...." & gsi16_format(dbstr(i).Item(1).ToString) & " 81...0" & gsi16_format(ry_x * 1000) & " 82...0" & gsi16_format(ry_y * 1000) & " 83...0" & gsi16_format(Math.Round(dbstr(i).Item(4), digits) * 1000) & vbNewLine
                                            Next
                                            ' The False argument overwrites any existing file
                                            ' rather than appending to it.
                                            My.Computer.FileSystem.WriteAllText(fd_path, gsi, False)
                                        End If
                                    Case "Txt"
                                        Dim fd As SaveFileDialog = New SaveFileDialog("Save XYZ", "\XYZ_" & DateTime.Today.ToString("yyyy-MM-dd"), "txt", "StakeOut", SaveFileDialog.SaveFileDialogFlags.AllowAnyExtension)
                                        Dim result As System.Windows.Forms.DialogResult = fd.ShowDialog()
                                        If result = System.Windows.Forms.DialogResult.OK Then
                                            Dim fd_path As String = fd.Filename
                                            Dim ftxt As String = ""
                                            For i = 0 To (dbNum.Length - 1)
                                                ' Example: tblorder "ID,X,Y,Z" with Delimiter ";"
                                                ' and 2 digits gives "12;100.5;200.25;3.1" and a
                                                ' line break. Math.Round drops trailing zeros, so
                                                ' 100.50 prints as "100.5". The invariant culture
                                                ' keeps '.' as the decimal mark whatever the system
                                                ' locale is.
                                                For o = 0 To UBound(tblorder)
                                                    Select Case tblorder(o)
                                                        Case "ID"
                                                            If o < 3 Then
                                                                ftxt = ftxt & dbNum(i).Item(1).ToString & Delimiter
                                                            Else
                                                                ftxt = ftxt & dbNum(i).Item(1).ToString & vbNewLine
                                                            End If
                                                        Case "X"
                                                            If o < 3 Then
                                                                ftxt = ftxt & Convert.ToString(Math.Round(dbNum(i).Item(2), digits), Globalization.CultureInfo.InvariantCulture) & Delimiter
                                                            Else
                                                                ftxt = ftxt & Convert.ToString(Math.Round(dbNum(i).Item(2), digits), Globalization.CultureInfo.InvariantCulture) & vbNewLine
                                                            End If
                                                        Case "Y"
                                                            If o < 3 Then
                                                                ftxt = ftxt & Convert.ToString(Math.Round(dbNum(i).Item(3), digits), Globalization.CultureInfo.InvariantCulture) & Delimiter
                                                            Else
                                                                ftxt = ftxt & Convert.ToString(Math.Round(dbNum(i).Item(3), digits), Globalization.CultureInfo.InvariantCulture) & vbNewLine
                                                            End If
                                                        Case "Z"
                                                            If o < 3 Then
                                                                ftxt = ftxt & Convert.ToString(Math.Round(dbNum(i).Item(4), digits), Globalization.CultureInfo.InvariantCulture) & Delimiter
                                                            Else
                                                                ftxt = ftxt & Convert.ToString(Math.Round(dbNum(i).Item(4), digits), Globalization.CultureInfo.InvariantCulture) & vbNewLine
                                                            End If
                                                    End Select
                                                Next
                                            Next
                                            ' Text IDs follow the numeric ones in the same file,
                                            ' so the file order matches the table order.
                                            For i = 0 To (dbstr.Length - 1)
                                                For o = 0 To UBound(tblorder)
                                                    Select Case tblorder(o)
                                                        Case "ID"
                                                            If o < 3 Then
                                                                ftxt = ftxt & dbstr(i).Item(1).ToString & Delimiter
                                                            Else
                                                                ftxt = ftxt & dbstr(i).Item(1).ToString & vbNewLine
                                                            End If
                                                        Case "X"
                                                            If o < 3 Then
                                                                ftxt = ftxt & Convert.ToString(Math.Round(dbstr(i).Item(2), digits), Globalization.CultureInfo.InvariantCulture) & Delimiter
                                                            Else
                                                                ftxt = ftxt & Convert.ToString(Math.Round(dbstr(i).Item(2), digits), Globalization.CultureInfo.InvariantCulture) & vbNewLine
                                                            End If
                                                        Case "Y"
                                                            If o < 3 Then
                                                                ftxt = ftxt & Convert.ToString(Math.Round(dbstr(i).Item(3), digits), Globalization.CultureInfo.InvariantCulture) & Delimiter
                                                            Else
                                                                ftxt = ftxt & Convert.ToString(Math.Round(dbstr(i).Item(3), digits), Globalization.CultureInfo.InvariantCulture) & vbNewLine
                                                            End If
                                                        Case "Z"
                                                            If o < 3 Then
                                                                ftxt = ftxt & Convert.ToString(Math.Round(dbstr(i).Item(4), digits), Globalization.CultureInfo.InvariantCulture) & Delimiter
                                                            Else
                                                                ftxt = ftxt & Convert.ToString(Math.Round(dbstr(i).Item(4), digits), Globalization.CultureInfo.InvariantCulture) & vbNewLine
                                                            End If
                                                    End Select
                                                Next
                                            Next
                                            My.Computer.FileSystem.WriteAllText(fd_path, ftxt, False)
                                        End If
                                End Select
                            End If
                            ' The table step runs whether a file was written, skipped, or
                            ' cancelled in the file dialog. Enter or Esc here skips the table but
                            ' still commits.
                            Dim acPntOpts As PromptPointOptions = New PromptPointOptions("" & vbLf & "Pick table location")
                            acPntOpts.AllowNone = True
                            Dim acPntRes As PromptPointResult = ed.GetPoint(acPntOpts)
                            If acPntRes.Status = PromptStatus.OK Then
                                ' pIntOpts is reused, and AllowZero is still True from the digits
                                ' prompt. A 0 entered here falls back to one row per point below,
                                ' and Esc ends the command with no table.
                                pIntOpts.DefaultValue = countall
                                pIntOpts.AllowNone = False
                                pIntOpts.AllowNegative = False
                                pIntOpts.Message = vbLf & "Number of rows in the table"
                                Dim pRowsRes As PromptIntegerResult = acDoc.Editor.GetInteger(pIntOpts)
                                If pRowsRes.Status <> PromptStatus.OK Then Exit Sub
                                Dim rows As Integer = pRowsRes.Value
                                If rows < 1 Then rows = countall
                                ' The table goes into the current space, which is model space or
                                ' the active paper space layout.
                                Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acCurDb.CurrentSpaceId, OpenMode.ForWrite)
                                Dim acTable As Table = New Table()
                                acTable.SetDatabaseDefaults()
                                acTable.Position = acPntRes.Value
                                ' The column and row indexes used below assume the new table
                                ' starts with one row and one column. Adding three columns gives
                                ' columns 0 to 3. Adding one row at index 0 gives row 0 for the
                                ' title and row 1 for the headers.
                                acTable.InsertColumns(0, 17 * mast, 3)
                                acTable.Columns.Item(0).Width = TblCol1w * mast
                                acTable.Columns.Item(1).Width = TblCol2w * mast
                                acTable.Columns.Item(2).Width = TblCol3w * mast
                                acTable.Columns.Item(3).Width = TblCol4w * mast
                                acTable.InsertRows(0, (TblTextHeight * 2) * mast, 1)
                                ' The title merge covers only the first four columns. Groups added
                                ' later to the right sit outside it.
                                Dim titleRange As CellRange = CellRange.Create(acTable, 0, 0, 0, 3)
                                acTable.MergeCells(titleRange)
                                acTable.Cells(0, 0).TextString = TblTitle
                                acTable.Cells(0, 0).TextHeight = TblTextHeight * mast
                                For i = 0 To UBound(tblorder)
                                    acTable.Cells(1, i).TextHeight = TblTextHeight * mast
                                    Select Case tblorder(i)
                                        Case "ID"
                                            acTable.Cells(1, i).TextString = IDheader
                                        Case "X"
                                            acTable.Cells(1, i).TextString = Xheader
                                        Case "Y"
                                            acTable.Cells(1, i).TextString = Yheader
                                        Case "Z"
                                            acTable.Cells(1, i).TextString = Zheader
                                    End Select
                                Next
                                ' Data rows are 2 to rows+1 in every group.
                                acTable.InsertRows(2, (TblTextHeight * 2) * mast, rows)
                                Dim stulp As Integer = 4 ' skaicius kur padetas stulpelis
                                ' Adds four-column groups until rows times the number of groups
                                ' can hold every point. Example: countall 25 and rows 10. With 4
                                ' columns the capacity is 10, so a group is added; 8 columns hold
                                ' 20, so another is added; 12 columns hold 30, so three groups are
                                ' used.
                                While countall > (rows * stulp / 4)
                                    ' Each new group copies its format from the last existing
                                    ' column. Headers and widths are then set the same way as for
                                    ' the first group.
                                    acTable.InsertColumnsAndInherit(stulp, stulp - 1, 4)
                                    For i = 0 To UBound(tblorder)
                                        acTable.Cells(1, stulp + i).TextHeight = TblTextHeight * mast
                                        Select Case tblorder(i)
                                            Case "ID"
                                                acTable.Cells(1, stulp + i).TextString = IDheader
                                            Case "X"
                                                acTable.Cells(1, stulp + i).TextString = Xheader
                                            Case "Y"
                                                acTable.Cells(1, stulp + i).TextString = Yheader
                                            Case "Z"
                                                acTable.Cells(1, stulp + i).TextString = Zheader
                                        End Select
                                    Next
                                    acTable.Columns(stulp + 0).Width = TblCol1w * mast
                                    acTable.Columns(stulp + 1).Width = TblCol2w * mast
                                    acTable.Columns(stulp + 2).Width = TblCol3w * mast
                                    acTable.Columns(stulp + 3).Width = TblCol4w * mast
                                    stulp = acTable.Columns.Count ' priskirs kito stulpelio koordinate
                                End While
                                Dim skaitliuk As Integer = 0
                                Dim stl_add As Integer = 0
                                Dim idcheck As String = ""
                                Dim dbline As Integer
                                dbline = dbNum.Length
                                For i = 0 To countall - 1
                                    ' Point i goes into group Fix(i/rows), at row i - group*rows +
                                    ' 2 and column group*4 + a. Example: rows 10 and i=23 give
                                    ' group 2, row 5, and columns 8 to 11.
                                    stl_add = -(Fix(i / rows) * rows)
                                    skaitliuk = Fix(i / rows) * 4
                                    ' The first dbline indexes take numeric rows. Later indexes
                                    ' are shifted by dbline into the text rows, so the table lists
                                    ' the two groups in the same order as the file.
                                    If i + 1 <= dbline Then
                                        For a = 0 To UBound(tblorder)
                                            acTable.Cells(i + 2 + stl_add, skaitliuk + a).TextHeight = TblTextHeight * mast
                                            Select Case tblorder(a)
                                                Case "ID"
                                                    acTable.Cells(i + 2 + stl_add, skaitliuk + a).TextString = dbNum(i).Item(1).ToString
                                                Case "X"
                                                    ' FormatNumber pads to the requested digits without
                                                    ' digit grouping, so 100.5 with 2 digits shows
                                                    ' "100.50". Unlike the text file, it uses the
                                                    ' current culture's decimal separator.
                                                    acTable.Cells(i + 2 + stl_add, skaitliuk + a).TextString = FormatNumber(dbNum(i).Item(2), digits, TriState.True, TriState.UseDefault, TriState.False)
                                                Case "Y"
                                                    acTable.Cells(i + 2 + stl_add, skaitliuk + a).TextString = FormatNumber(dbNum(i).Item(3), digits, TriState.True, TriState.UseDefault, TriState.False)
                                                Case "Z"
                                                    acTable.Cells(i + 2 + stl_add, skaitliuk + a).TextString = FormatNumber(dbNum(i).Item(4), digits, TriState.True, TriState.UseDefault, TriState.False)
                                            End Select
                                        Next
                                        ' Each point is compared with the next one in sorted
                                        ' order, so every repeat of an ID adds another entry.
                                        ' Three points with ID 5 add "5, 5".
                                        If i < dbline - 1 Then
                                            If dbNum(i).Item(1) = dbNum(i + 1).Item(1) Then
                                                If idcheck.Length = 0 Then
                                                    idcheck = dbNum(i + 1).Item(1).ToString
                                                Else
                                                    idcheck = idcheck & ", " & dbNum(i + 1).Item(1).ToString
                                                End If
                                            End If
                                        End If
                                    Else
                                        For a = 0 To UBound(tblorder)
                                            acTable.Cells(i + 2 + stl_add, skaitliuk + a).TextHeight = TblTextHeight * mast
                                            Select Case tblorder(a)
                                                Case "ID"
                                                    acTable.Cells(i + 2 + stl_add, skaitliuk + a).TextString = dbstr(i - dbline).Item(1).ToString
                                                Case "X"
                                                    acTable.Cells(i + 2 + stl_add, skaitliuk + a).TextString = FormatNumber(dbstr(i - dbline).Item(2), digits, TriState.True, TriState.UseDefault, TriState.False)
                                                Case "Y"
                                                    acTable.Cells(i + 2 + stl_add, skaitliuk + a).TextString = FormatNumber(dbstr(i - dbline).Item(3), digits, TriState.True, TriState.UseDefault, TriState.False)
                                                Case "Z"
                                                    acTable.Cells(i + 2 + stl_add, skaitliuk + a).TextString = FormatNumber(dbstr(i - dbline).Item(4), digits, TriState.True, TriState.UseDefault, TriState.False)
                                            End Select
                                        Next
                                        ' This applies the same neighbour comparison to text IDs,
                                        ' with indexes shifted by dbline. A numeric ID is never
                                        ' compared with a text ID.
                                        If i - dbline < dbstr.Length - 1 Then
                                            If dbstr(i - dbline).Item(1) = dbstr(i + 1 - dbline).Item(1) Then
                                                If idcheck.Length = 0 Then
                                                    idcheck = dbstr(i + 1 - dbline).Item(1).ToString
                                                Else
                                                    idcheck = idcheck & ", " & dbstr(i + 1 - dbline).Item(1).ToString
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                                ' The duplicate list is only shown to the user. The table is still
                                ' created with every duplicate row.
                                If idcheck.Length > 0 Then MsgBox("Please note that table has the following points with the same ID" & vbLf & idcheck, , sAppName)
                                ' The table is appended to the current space and registered with
                                ' the transaction, so it is stored only when the Commit below
                                ' runs.
                                acBlkTblRec.AppendEntity(acTable)
                                acTrans.AddNewlyCreatedDBObject(acTable, True)
                            End If
                        End If
                    End If
                    acTrans.Commit()
                End Using
            Catch ex As System.SystemException
                MsgBox("Error on creating table or file" & ex.ToString(), , sAppName)
            End Try
        End If
    End Sub
End Class
