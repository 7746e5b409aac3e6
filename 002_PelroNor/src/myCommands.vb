' Adds coordinate-labelling commands to BricsCAD and exports the labelled points. On load,
' Initialize copies My.Settings into the shared fields through ReadSettings, then runs a registry
' licence or trial check that sets ProgramActive. Every command method does nothing while
' ProgramActive is False. The POINT and POLY commands insert the BlokoVardas block with a numbered
' NR attribute, either at picked points or at each polyline vertex. The EX command collects those
' blocks from layer SluoksnioVardas, sorts them by NR, can write a GSI16 or delimited text file,
' and can draw a table of them in the current space.
Imports System.Data
Imports System.Data.Sql
Imports Microsoft.Win32

Imports Bricscad.Runtime
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Windows
Imports Teigha
Imports Teigha.Runtime
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' The host registers this class as an extension application, so Initialize runs when the assembly
''' loads and Terminate runs when it unloads. All state is Shared, so every command and every
''' document sees one copy of the settings and of ProgramActive.
''' </summary>
Public Class myCommands
    Implements IExtensionApplication
    'global variables
    Public Shared mast As Single
    ''' <summary>
    ''' Only ReadSettings fills the fields below, and the commands only read them. A change to
    ''' My.Settings reaches the commands only after ReadSettings runs again.
    ''' </summary>
    Public Shared SluoksnioVardas As String
    Public Shared BlokoVardas As String
    Public Shared TblTitle As String
    Public Shared IDheader As String
    Public Shared Xheader As String
    Public Shared Yheader As String
    Public Shared Zheader As String
    Public Shared TblStyleName As String
    Public Shared TblFColumsOrder As String
    Public Shared TblColumsWidth As String
    Public Shared TblTextHeight As Single
    ''' <summary>
    ''' These hold the widths of the four table columns, taken in order from TblColumsWidth and
    ''' multiplied by mast when a table is built.
    ''' </summary>
    Public Shared TblCol1w, TblCol2w, TblCol3w, TblCol4w As Single
    ''' <summary>
    ''' Holds the column names ID, X, Y and Z in the order used for both the text file and the
    ''' table. Any other name matches no Case and so produces nothing.
    ''' </summary>
    Public Shared tblorder() As String
    ''' <summary>
    ''' When True, the GSI16 export writes the drawing Y in word 81 and the drawing X in word 82.
    ''' </summary>
    Public Shared Gsi16SwapXY As Boolean
    ''' <summary>
    ''' Written after each of the first three fields on a text-file line. The fourth field ends the
    ''' line instead.
    ''' </summary>
    Public Shared Delimiter As String
    '----licence----
    Public Shared ProgramActive As Boolean = True   '20180920
    ''' <summary>
    ''' Path under HKCU\Software that must already exist. Initialize looks under it for a subkey
    ''' named sAppName.
    ''' </summary>
    Public Shared programKey As String = "JonasPetraitis\CoordinateExtractor2"  '<---- CHANGE sub key of MY PROGRAMS 20180920
    ''' <summary>
    ''' Name of the per-application registry subkey, also used as the caption on messages and
    ''' dialogs.
    ''' </summary>
    Public Shared sAppName As String = "CoordinateExtractor2"   '<---- CHANGE key value name 20180920
    ''' <summary>
    ''' Initialize fills this from GetSerialKey, then cuts it down to the six characters after its
    ''' first underscore so it can be compared with the stored licence.
    ''' </summary>
    Public Shared kompoID As String = ""    'changes when real licence needs creating

    ''' <summary>
    ''' Copies every setting into the shared fields and splits the two comma lists.
    ''' TableColumnsWidth must hold at least four comma-separated numbers, or reading tmp(3) fails.
    ''' Each piece is converted implicitly to Single.
    ''' </summary>
    Public Shared Sub ReadSettings()
        '   let's read global variables...
        mast = My.Settings.Scale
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

        Dim tmp() As String = txt_arr(TblColumsWidth, ",")
        TblCol1w = tmp(0)
        TblCol2w = tmp(1)
        TblCol3w = tmp(2)
        TblCol4w = tmp(3)
        ' Holds the field order used by the file and the table. The text export ends a line only
        ' at index 3, so the list is expected to hold four names.
        tblorder = txt_arr(TblFColumsOrder, ",")
    End Sub

    ''' <summary>
    ''' Runs once on load: first the settings, then the licence check. The check may clear
    ''' ProgramActive and show either the licence window or a security message. The notice form is
    ''' shown only if the program is still active at the end.
    ''' </summary>
    Public Sub Initialize() Implements IExtensionApplication.Initialize
        ReadSettings()

        '--------LICENCE--------
        Dim found As Boolean = False    '20180920
        ' Notice form shown at the end. Its message stays empty when the licence matches and
        ' carries the remaining trial days otherwise.
        Dim Pranesimas As New Pranesimas    '20180920
        Pranesimas.AppName.Text = sAppName  '20180920
        ' The interval is raised to 3000 when a days-left message is set.
        Pranesimas.Timer1.Interval = 1500
        Pranesimas.Message.Text = ""

        Try
            Dim optKey As RegistryKey
            Dim subKey As RegistryKey
            ' Opened writable because a missing application subkey is created under it later in
            ' the loop.
            optKey = Registry.CurrentUser.OpenSubKey("Software", True)

            kompoID = GetSerialKey() 'computer ID retrieved
            ' In practice the loop runs at most twice. When the application subkey is absent, the
            ' first pass creates it and the second pass finds it. Every pass that finds the subkey
            ' leaves through Exit While.
            While (1)
                ' When programKey does not exist, OpenSubKey returns Nothing. The next call on it
                ' then throws, and the outer Catch disables the program.
                subKey = optKey.OpenSubKey(programKey)
                Dim subkeyName() As String = subKey.GetSubKeyNames()
                For i = 0 To subkeyName.Length - 1
                    ' Subkey names are compared without regard to case, so a key stored in other
                    ' casing still counts as found.
                    If (subkeyName(i).Equals(sAppName, StringComparison.OrdinalIgnoreCase)) Then    'searching for key value 20180920
                        found = True
                        Dim appKey As RegistryKey = subKey.OpenSubKey(sAppName, True)
                        Try 'security error trapping, if registry has been edited, program stops working
                            ' P3 is decrypted with the MKey pair. If the value is missing or
                            ' cannot be decrypted, the inner Catch marks the program inactive.
                            Dim MprK As String = decrypt(appKey.GetValue("P3"), MKey(), MIV())
                            Dim txtFarID As Integer
                            Dim rgstID As Integer
                            ' InStr is 1-based and returns 0 when there is no underscore, so Mid
                            ' then starts at the first character. In both cases at most six
                            ' characters are compared.
                            txtFarID = InStr(MprK, "_", CompareMethod.Text)
                            rgstID = InStr(kompoID, "_", CompareMethod.Text)
                            Dim sID As String = Mid(MprK, txtFarID + 1, 6) 'registre esancio failo ID
                            kompoID = Mid(kompoID, rgstID + 1, 6) 'kompiuterio ID

                            ' A match counts as a full licence: no message is set and the trial
                            ' values are left untouched.
                            If sID = kompoID Then   'if txt file ID = registry ID
                                'program proceeds
                            Else
                                Dim UserDate As Date
                                Dim DaysLeft As Integer
                                Dim LastRun As String

                                ' P2 holds the remaining trial days and P1 the date of the last
                                ' run. Both are decrypted with the trial key pair.
                                DaysLeft = CInt(decrypt(appKey.GetValue("P2"), TrialKey(), TrialIV())) 'keys to bute skirtingi nes bandomasis
                                UserDate = CDate(decrypt(appKey.GetValue("P1"), TrialKey(), TrialIV()))  'copies registry var 
                                ' Days are counted from the last run, not from the first install.
                                ' Math.Abs counts a date earlier than today the same as a later
                                ' one.
                                Dim datediff As System.TimeSpan = Date.Today.Subtract(UserDate)

                                Dim daystotaldiff As Integer = Math.Abs(datediff.Days)
                                ' Example: with P2 at 30 and P1 five days ago, 30 - 5 leaves 25.
                                ' With P1 forty days ago, the count is clamped to 0 instead of
                                ' going negative.
                                If DaysLeft >= daystotaldiff Then 'variables to write. decupts if 0
                                    DaysLeft -= daystotaldiff
                                Else : DaysLeft = 0
                                End If

                                ' At zero the commands are disabled and the licence window opens
                                ' with the trimmed computer ID.
                                If DaysLeft <= 0 Then 'if 0 days left 
                                    ProgramActive = False
                                    InputLicenceKey(kompoID)                   'shows licence window
                                Else
                                    Dim days As String = " days"
                                    If (DaysLeft = 1 Or DaysLeft = 21) Then 'proper ending for 1, 21 days
                                        days = " day"
                                    End If
                                    Pranesimas.Timer1.Interval = 3000  ' 20180920 3 seconds timer
                                    Pranesimas.Message.Text = sAppName + " will be valid for " & DaysLeft & days
                                End If

                                ' Both values are written back on every trial run, so the next
                                ' start subtracts only the days since today. A 0 is stored as
                                ' well, so every later run also ends at zero.
                                appKey.SetValue("P2", encrypt(DaysLeft, TrialKey(), TrialIV()))
                                LastRun = encrypt(Date.Today, TrialKey(), TrialIV())  'encrypts date to be writtent to reestry
                                appKey.SetValue("P1", LastRun, RegistryValueKind.String)
                            End If
                            ' Closing the key and leaving the While here ends the search. Without
                            ' Exit While the outer loop would start another pass.
                            optKey.Close()
                            Exit While
                        Catch
                            ' Any failure reading, decrypting or converting P1 to P3 lands here.
                            ' Because found is already True, the test after the For loop ends the
                            ' While.
                            ProgramActive = False
                            MsgBox(sAppName + " security error", MsgBoxStyle.Critical, sAppName)
                            optKey.Close()
                        End Try
                    End If
                Next

                If found Then 'if key found search is interrupted
                    Exit While
                End If
                ' Reached only when no subkey matched. The new key stays empty unless the trial
                ' values below are written, and the next loop pass finds it.
                Dim newAppKey As RegistryKey = optKey.OpenSubKey(programKey, True).CreateSubKey(sAppName)	' create own sub key 20180920
                Dim ProgramKey2 As RegistryKey = Registry.CurrentUser.OpenSubKey("System\RxC", True) 'bandomieji
                If IsNothing(ProgramKey2) Then
                    ' Created on first start so the C4 lookup below has a parent key.
                    ProgramKey2 = Registry.CurrentUser.CreateSubKey("System\RxC")    'create 0 if program started for the first time
                End If
                Dim found2 As Boolean = False
                ' When C4 is missing, OpenSubKey returns Nothing and reading from it throws. That
                ' exception is the signal that no trial values were written before.
                Try
                    Dim checkValue As String = CStr(ProgramKey2.OpenSubKey("C4").GetValue("Default"))
                Catch
                    found2 = True
                End Try
                ' On first start this marks C4 and writes three values: P1 as today, P2 as 30
                ' days, and P3 as the text Bandomasis under the MKey pair. The next pass compares
                ' P3 with the computer ID. When C4 already exists nothing is written, so the next
                ' pass reads an empty key and ends in the security-error Catch.
                If found2 Then
                    ProgramKey2.CreateSubKey("C4")
                    Dim vlu1 As String = encrypt(Date.Today.ToString, TrialKey(), TrialIV()) 'encrypts values
                    Dim vlu2 As String = encrypt("30", TrialKey(), TrialIV())
                    Dim vlu3 As String = encrypt("Bandomasis", MKey(), MIV())
                    newAppKey.SetValue("P1", vlu1, RegistryValueKind.String)
                    newAppKey.SetValue("P2", vlu2, RegistryValueKind.String)
                    newAppKey.SetValue("P3", vlu3, RegistryValueKind.String)
                End If
                ProgramKey2.Close()
                Registry.CurrentUser.Close()
            End While

        Catch ex As System.Exception
            ' Any exception outside the inner Try, such as a missing programKey, disables the
            ' commands and returns before the notice form can be shown.
            ProgramActive = False
            MsgBox("Initializing error " + ex.ToString(), MsgBoxStyle.Critical, sAppName)
            Return
        End Try

        ' The form is modeless, so loading finishes while it is still open.
        If ProgramActive = True Then Application.ShowModelessDialog(Pranesimas)

    End Sub

    ''' <summary>
    ''' Saves My.Settings on unload, so values changed during the session are there on the next
    ''' load.
    ''' </summary>
    Public Sub Terminate() Implements IExtensionApplication.Terminate
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Opens the settings dialog modally. Nothing happens while ProgramActive is False.
    ''' </summary>
    <CommandMethod("DRAVIRIO", "DRAVIRIO-COORDEX2_SETT", CommandFlags.Modal)> _
Public Sub nustatymai()
        If ProgramActive = True Then Application.ShowModalDialog(New Settings) '20180920
    End Sub

    ''' <summary>
    ''' Labels points picked one by one with consecutive numbers. The typed start value is split
    ''' into a text prefix and a number, and each pick inserts the block with NR set to the prefix
    ''' plus the next number.
    ''' </summary>
    <CommandMethod("DRAVIRIO", "DRAVIRIO-COORDEX2_POINT", CommandFlags.Modal)> _
    Public Sub zkadaKT()
        If ProgramActive = True Then
            Bloko_Nust() 'checks if block exists
            Braizymo_Nust() 'checks if layer exists
            '---Variables my settings---
            Dim doc As Document = Application.DocumentManager.MdiActiveDocument
            Dim edt As Editor = doc.Editor
            '----Get first point number----
            Dim conrOpt As PromptStringOptions = New PromptStringOptions(vbLf & "Enter coordinated point number ( 1, 2, ..., A1, A2, ..., A, B, ...):")
            ' The default of 1 lets Enter accept numbering from 1.
            conrOpt.DefaultValue = "1"
            Dim CTOpt As PromptResult = doc.Editor.GetString(conrOpt)
            If CTOpt.Status = PromptStatus.OK Then   'checks if getstring OK
                '-----analize user input-----
                Dim taskas As String = CTOpt.StringResult
                Dim numSkaitmenys As Integer = 0
                ' Counts trailing digits by growing a right-hand slice until it is no longer
                ' numeric. For A12 the slices are 2, 12 and A12, so two digits are found. The
                ' length test stops the count at the whole string, as with 12.
                While IsNumeric(Right(taskas, numSkaitmenys + 1)) And (numSkaitmenys < taskas.Length)
                    numSkaitmenys += 1
                End While
                Dim ctnr As Integer
                Dim ctraide As String = ""
                If numSkaitmenys > 0 Then
                    ' One is subtracted because the pick loop adds one before each insert. So A12
                    ' gives prefix A and counter 11, and the first pick is labelled A12.
                    ctnr = CInt(Right(taskas, numSkaitmenys)) - 1
                    ctraide = Left(taskas, taskas.Length - numSkaitmenys)
                Else
                    ' Without trailing digits the whole input becomes the prefix and numbering
                    ' starts at 1, so B gives B1, B2 and so on. Empty input gives 1, 2 and so on.
                    ctraide = taskas
                    ctnr = 0
                End If
                '-----choosing points------
                Dim conrOpt2 As PromptPointOptions = New PromptPointOptions(vbLf + "Pick point location")
                ' AllowNone lets Enter end the loop as well as Esc, since any status other than OK
                ' stops picking.
                conrOpt2.AllowNone = True
                While (1)   'loop until user hits ESC
                    Dim Point_User As PromptPointResult = edt.GetPoint(conrOpt2)
                    If Not Point_User.Status = PromptStatus.OK Then Exit While
                    ctnr += 1
                    ' Each NR is the prefix plus the counter, and the block is inserted at the
                    ' picked point scaled by mast.
                    insert_blkref(BlokoVardas, "NR", ctraide + ctnr.ToString, Point_User.Value, mast, Nothing)
                End While
            End If
        End If
    End Sub

    ''' <summary>
    ''' Labels every vertex of one selected polyline in vertex order, starting at the typed number,
    ''' inside one transaction.
    ''' </summary>
    <CommandMethod("DRAVIRIO", "DRAVIRIO-COORDEX2_POLY", CommandFlags.Modal)> _
    Public Sub KT_plinevertex()
        If ProgramActive = True Then
            Bloko_Nust() 'checks if block exists
            Braizymo_Nust() 'checks if layer exists
            '---Variables my settings---
            Dim doc As Document = Application.DocumentManager.MdiActiveDocument
            Dim db As Database = doc.Database     'darbo Btaze
            Dim ed As Editor = doc.Editor
            Dim entOpt As PromptEntityOptions = New PromptEntityOptions(vbLf & "Select polyline to coordinate")
            Dim p_issirinkta As PromptEntityResult = ed.GetEntity(entOpt)
            If p_issirinkta.Status = PromptStatus.OK Then
                Dim linija As ObjectId = p_issirinkta.ObjectId
                ' Only entities whose class name is AcDbPolyline pass this test. Any other
                ' selection ends the command without a message.
                If linija.ObjectClass.Name = "AcDbPolyline" Then
                    '----Get first point number----
                    Dim conrOpt As PromptStringOptions = New PromptStringOptions(vbLf & "Enter coordinated point number ( 1, 2, ..., A1, A2, ..., A, B, ...):")
                    conrOpt.DefaultValue = "1"
                    Dim CTOpt As PromptResult = doc.Editor.GetString(conrOpt)
                    If CTOpt.Status = PromptStatus.OK Then   'checks if getstring OK
                        '-----analize user input-----
                        Dim taskas As String = CTOpt.StringResult
                        Dim numSkaitmenys As Integer = 0
                        While IsNumeric(Right(taskas, numSkaitmenys + 1)) And (numSkaitmenys < taskas.Length)
                            numSkaitmenys += 1
                        End While
                        Dim Nr As Integer
                        Dim raide As String = ""
                        If numSkaitmenys > 0 Then
                            ' Unlike the point command, nothing is subtracted here, because the
                            ' vertex index is added instead. Vertex i gets Nr + i, so A12 labels
                            ' the vertices A12, A13 and so on.
                            Nr = CInt(Right(taskas, numSkaitmenys))
                            raide = Left(taskas, taskas.Length - numSkaitmenys)
                        Else
                            raide = taskas
                            ' Without trailing digits, numbering starts at 1.
                            Nr = 1
                        End If
                        Using tr As Transaction = db.TransactionManager.StartTransaction()
                            ' Opened read-only, since only the vertices are read. The labels are
                            ' added through insert_blkref inside this transaction.
                            Dim pl As Polyline = tr.GetObject(p_issirinkta.ObjectId(), OpenMode.ForRead)
                            Dim vertex As Point3d
                            For i As Integer = 0 To pl.NumberOfVertices() - 1
                                vertex = pl.GetPoint3dAt(i)
                                insert_blkref(BlokoVardas, "NR", raide + (i + Nr).ToString, vertex, mast, Nothing)
                            Next
                            tr.Commit()
                        End Using
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Exports and tabulates the labelled points. It selects every BlokoVardas reference on layer
    ''' SluoksnioVardas, splits them into numeric and text NR rows, and sorts each list. It can then
    ''' write a GSI16 or text file and draw a table, all inside one transaction.
    ''' </summary>
    <CommandMethod("DRAVIRIO", "DRAVIRIO-COORDEX2_EX", CommandFlags.Modal)> _
Public Sub CPout()
        If ProgramActive = True Then
            Braizymo_Nust() 'checks if layer exists
            KTTableStyle() 'patikrina ar sukurtas table stilius
            '---Variables my settings---
            Dim doc As Document = Application.DocumentManager.MdiActiveDocument
            Dim db As Database = doc.Database     'darbo Btaze
            Dim ed As Editor = doc.Editor
            Try 'trying to get point data
                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    ' Four filter entries: the two operator entries wrap the block-name and layer
                    ' conditions, so both conditions must match.
                    Dim fil(3) As TypedValue 'veiksmu sarasas (filtras)
                    fil.SetValue(New TypedValue(DxfCode.Operator, "<AND"), 0)
                    fil.SetValue(New TypedValue(DxfCode.BlockName, BlokoVardas), 1)
                    fil.SetValue(New TypedValue(DxfCode.LayerName, SluoksnioVardas), 2)
                    fil.SetValue(New TypedValue(DxfCode.Operator, "AND>"), 3)
                    Dim SelectFiltras As New SelectionFilter(fil)
                    ' SelectAll searches the whole drawing without asking the user to pick. When
                    ' nothing matches, the status is not OK and the command ends at the commit
                    ' without any message.
                    Dim spdok As PromptSelectionResult = doc.Editor.SelectAll(SelectFiltras)  'pasirinkimui atrenka tik tar esancius objektus kurie atitinka pirmiau sukurta filtra
                    If spdok.Status = PromptStatus.OK Then
                        Dim CPNumTbl As New DataSet1.CP_NumericDataTable 'create table with X, Y as numbers
                        Dim CPStrTbl As New DataSet1.CP_StringDataTable 'create table with NR as string
                        For Each selObj As SelectedObject In spdok.Value 'loop for each selected block
                            Dim row As DataSet1.CP_NumericRow = CPNumTbl.NewCP_NumericRow
                            Dim rowStr As DataSet1.CP_StringRow = CPStrTbl.NewCP_StringRow
                            Dim bref As BlockReference = tr.GetObject(selObj.ObjectId, OpenMode.ForRead)
                            ' blkrefattr returns a null id when the reference has no NR attribute.
                            ' Such references are skipped and left out of pcount.
                            Dim nrId As ObjectId = blkrefattr(bref.ObjectId, "NR")
                            Dim attno As AttributeReference = If(nrId.IsNull, Nothing, tr.GetObject(nrId, OpenMode.ForRead))
                            If Not IsNothing(attno) Then 'checks if point number exists
                                Dim TxtSTR As String = attno.TextString
                                ' Numeric IDs go to a table with a numeric NR, so they sort 2
                                ' before 10. All other IDs sort as text and always come after the
                                ' numeric ones. "05", "1.5" and IDs past the Integer range stay text.
                                Dim numeris As Integer
                                If Integer.TryParse(TxtSTR, numeris) AndAlso numeris.ToString = TxtSTR Then 'if number add to numericTable
                                    row.NR = numeris
                                    row.X = bref.Position.X
                                    row.Y = bref.Position.Y
                                    row.Z = bref.Position.Z
                                    CPNumTbl.AddCP_NumericRow(row)
                                Else 'in not number to string
                                    rowStr.NR = TxtSTR
                                    rowStr.X = bref.Position.X
                                    rowStr.Y = bref.Position.Y
                                    rowStr.Z = bref.Position.Z
                                    CPStrTbl.AddCP_StringRow(rowStr)
                                End If
                            End If
                        Next
                        '----sort arrays by NR----
                        Dim sortExpression As String = "NR"
                        ' Select with no filter and NR as the sort expression returns the rows in
                        ' ascending NR order. Numeric NR values sort by value and text NR values
                        ' by string comparison.
                        Dim foundRowsN() As DataRow = CPNumTbl.Select(Nothing, sortExpression, DataViewRowState.CurrentRows)
                        ' Rows are read later by column position: 1 as NR and 2 to 4 as X, Y and
                        ' Z. The column order of both DataSet1 tables must therefore stay fixed.
                        Dim foundRowsS() As DataRow = CPStrTbl.Select(Nothing, sortExpression, DataViewRowState.CurrentRows)
                        '---- checks if there is point to exctact----
                        Dim pcount As Integer = foundRowsN.Length + foundRowsS.Length
                        If pcount > 0 Then
                            ed.WriteMessage(vbLf + "Found " + pcount.ToString + " points in layer '" + SluoksnioVardas + "'")
                            '---- export gsi16 format ----
                            ' User input digits after the decimal
                            Dim digits As Integer
                            Dim numOpt As PromptIntegerOptions = New PromptIntegerOptions(vbLf + "Digits after the decimal point:")
                            ' The digits value rounds the file output and also sets the number of
                            ' decimals shown in the table.
                            numOpt.DefaultValue = 2
                            numOpt.AllowNone = False
                            numOpt.AllowNegative = False
                            numOpt.AllowZero = True
                            Dim ctDigits As PromptIntegerResult = doc.Editor.GetInteger(numOpt)
                            ' Cancelling here leaves the Using block without Commit. Nothing has
                            ' been written to the drawing at this point.
                            If ctDigits.Status <> PromptStatus.OK Then Exit Sub
                            digits = ctDigits.Value
                            ' user chooses gsi16 or txt
                            Dim conrOpt4 As PromptKeywordOptions = New PromptKeywordOptions("")
                            conrOpt4.Message = vbLf + "Type of file:"
                            conrOpt4.Keywords.Add("Gsi16")
                            conrOpt4.Keywords.Add("Txt")
                            ' With AllowNone, pressing Enter skips the file export and goes
                            ' straight to the table.
                            conrOpt4.AllowNone = True
                            Dim CRsel As PromptResult = doc.Editor.GetKeywords(conrOpt4)
                            If CRsel.Status = PromptStatus.OK Then
                                Dim CRstr1 As String = CRsel.StringResult
                                If CRstr1 = "Gsi16" Then
                                    ' Suggested file name built from today's date in yyyy-MM-dd
                                    ' form.
                                    Dim SGsi16 As String = "\GSI16_" + System.DateTime.Today.ToString("yyyy-MM-dd")
                                    Dim gsi16Save As SaveFileDialog = New SaveFileDialog("Save GSI16", SGsi16, "gsi", "StakeOut", SaveFileDialog.SaveFileDialogFlags.AllowAnyExtension)
                                    If gsi16Save.ShowDialog() = DialogResult.OK Then
                                        Dim gsi16pth As String = gsi16Save.Filename
                                        Dim gsi16 As String = ""
                                        ' Each point becomes one line. Word 11 carries the NR, and
                                        ' words 81, 82 and 83 carry X, Y and Z in thousandths
                                        ' after rounding, each passed through gsi16_format. For an
                                        ' X of 12.5 at 2 digits, the value passed to gsi16_format
                                        ' is 12500.
                                        For i As Integer = 0 To foundRowsN.Length - 1
                                            ' switch X with Y
                                            Dim Xtmp, Ytmp As Double
                                            ' Column 3 holds Y and column 2 holds X, so with the
                                            ' swap on, word 81 receives the drawing Y.
                                            If Gsi16SwapXY Then
                                                Xtmp = Math.Round(foundRowsN(i)(3), digits)
                                                Ytmp = Math.Round(foundRowsN(i)(2), digits)
                                            Else
                                                Xtmp = Math.Round(foundRowsN(i)(2), digits)
                                                Ytmp = Math.Round(foundRowsN(i)(3), digits)
                                            End If
                                            gsi16 += "*11...." + gsi16_format(foundRowsN(i)(1).ToString) +
                                            " 81...0" + gsi16_format(CStr(Xtmp * 1000)) +
                                            " 82...0" + gsi16_format(CStr(Ytmp * 1000)) +
                                            " 83...0" + gsi16_format(CStr(Math.Round(foundRowsN(i)(4), digits) * 1000)) + vbNewLine
                                        Next i
                                        ' Text-NR rows follow with the same layout, after all the
                                        ' numeric rows.
                                        For i As Integer = 0 To foundRowsS.Length - 1
                                            ' switch X with Y
                                            Dim Xtmp, Ytmp As Double
                                            If Gsi16SwapXY Then
                                                Xtmp = Math.Round(foundRowsS(i)(3), digits)
                                                Ytmp = Math.Round(foundRowsS(i)(2), digits)
                                            Else
                                                Xtmp = Math.Round(foundRowsS(i)(2), digits)
                                                Ytmp = Math.Round(foundRowsS(i)(3), digits)
                                            End If
                                            gsi16 += "*11...." + gsi16_format(foundRowsS(i)(1).ToString) +
                                            " 81...0" + gsi16_format(CStr(Xtmp * 1000)) +
                                            " 82...0" + gsi16_format(CStr(Ytmp * 1000)) +
                                            " 83...0" + gsi16_format(CStr(Math.Round(foundRowsS(i)(4), digits) * 1000)) + vbNewLine
                                        Next i
                                        ' The False argument replaces any existing file instead of
                                        ' appending to it.
                                        My.Computer.FileSystem.WriteAllText(gsi16pth, gsi16, False) 'writes text to file 
                                    End If
                                ElseIf CRstr1 = "Txt" Then
                                    Dim STxt As String = "\XYZ_" + System.DateTime.Today.ToString("yyyy-MM-dd")
                                    Dim txtSave As SaveFileDialog = New SaveFileDialog("Save XYZ", STxt, "txt", "StakeOut", SaveFileDialog.SaveFileDialogFlags.AllowAnyExtension)
                                    If txtSave.ShowDialog() = DialogResult.OK Then
                                        Dim txtpath As String = txtSave.Filename
                                        Dim s As String
                                        s = ""
                                        ' Fields follow tblorder. Positions 0 to 2 are followed by
                                        ' Delimiter and position 3 by a line break. With order
                                        ' ID,X,Y,Z and a comma delimiter, a line reads like
                                        ' 7,100.5,200,12.25.
                                        For i As Integer = 0 To foundRowsN.Length - 1
                                            For c = 0 To UBound(tblorder)
                                                Select Case tblorder(c)
                                                    Case "ID"
                                                        If c < 3 Then
                                                            s = s + foundRowsN(i)(1).ToString + Delimiter
                                                        Else
                                                            s = s + foundRowsN(i)(1).ToString + vbCrLf
                                                        End If
                                                    Case "X"
                                                        If c < 3 Then
                                                            ' The rounded value drops trailing zeros, so 3000.004
                                                            ' at 2 digits is written as "3000". The table shows
                                                            ' "3000.00". The decimal sign is always a point.
                                                            s = s + Convert.ToString(Math.Round(foundRowsN(i)(2), digits), Globalization.CultureInfo.InvariantCulture) + Delimiter
                                                        Else
                                                            s = s + Convert.ToString(Math.Round(foundRowsN(i)(2), digits), Globalization.CultureInfo.InvariantCulture) + vbCrLf
                                                        End If
                                                    Case "Y"
                                                        If c < 3 Then
                                                            s = s + Convert.ToString(Math.Round(foundRowsN(i)(3), digits), Globalization.CultureInfo.InvariantCulture) + Delimiter
                                                        Else
                                                            s = s + Convert.ToString(Math.Round(foundRowsN(i)(3), digits), Globalization.CultureInfo.InvariantCulture) + vbCrLf
                                                        End If
                                                    Case "Z"
                                                        If c < 3 Then
                                                            s = s + Convert.ToString(Math.Round(foundRowsN(i)(4), digits), Globalization.CultureInfo.InvariantCulture) + Delimiter
                                                        Else
                                                            s = s + Convert.ToString(Math.Round(foundRowsN(i)(4), digits), Globalization.CultureInfo.InvariantCulture) + vbCrLf
                                                        End If
                                                End Select
                                            Next
                                        Next i
                                        ' The text-NR rows are appended after the numeric rows,
                                        ' with the same field order.
                                        For i As Integer = 0 To foundRowsS.Length - 1
                                            For c = 0 To UBound(tblorder)
                                                Select Case tblorder(c)
                                                    Case "ID"
                                                        If c < 3 Then
                                                            s = s + foundRowsS(i)(1).ToString + Delimiter
                                                        Else
                                                            s = s + foundRowsS(i)(1).ToString + vbCrLf
                                                        End If
                                                    Case "X"
                                                        If c < 3 Then
                                                            s = s + Convert.ToString(Math.Round(foundRowsS(i)(2), digits), Globalization.CultureInfo.InvariantCulture) + Delimiter
                                                        Else
                                                            s = s + Convert.ToString(Math.Round(foundRowsS(i)(2), digits), Globalization.CultureInfo.InvariantCulture) + vbCrLf
                                                        End If
                                                    Case "Y"
                                                        If c < 3 Then
                                                            s = s + Convert.ToString(Math.Round(foundRowsS(i)(3), digits), Globalization.CultureInfo.InvariantCulture) + Delimiter
                                                        Else
                                                            s = s + Convert.ToString(Math.Round(foundRowsS(i)(3), digits), Globalization.CultureInfo.InvariantCulture) + vbCrLf
                                                        End If
                                                    Case "Z"
                                                        If c < 3 Then
                                                            s = s + Convert.ToString(Math.Round(foundRowsS(i)(4), digits), Globalization.CultureInfo.InvariantCulture) + Delimiter
                                                        Else
                                                            s = s + Convert.ToString(Math.Round(foundRowsS(i)(4), digits), Globalization.CultureInfo.InvariantCulture) + vbCrLf
                                                        End If
                                                End Select
                                            Next
                                        Next i

                                        ' The whole file is built in memory first and then written
                                        ' in one call.
                                        My.Computer.FileSystem.WriteAllText(txtpath, s, False) 'writes text to file 
                                    End If
                                End If
                            End If

                            ' ----draw the table in the drawing----
                            ' --- choosing table start point ---
                            Dim conrOpt3 As PromptPointOptions = New PromptPointOptions(vbLf + "Pick table location")
                            conrOpt3.AllowNone = True
                            ' Enter or Esc at this prompt skips the table, but the transaction is
                            ' still committed.
                            Dim TblStPoint As PromptPointResult = ed.GetPoint(conrOpt3)
                            If TblStPoint.Status = PromptStatus.OK Then
                                ' numOpt is reused from the digits prompt, so AllowZero is still
                                ' True. The default of pcount puts all points in one block of four
                                ' columns, and so does a 0, which falls back to one row per point.
                                numOpt.DefaultValue = pcount
                                numOpt.AllowNone = False
                                numOpt.AllowNegative = False
                                numOpt.Message = vbLf + "Number of rows in the table"
                                Dim ctEiluciuSk As PromptIntegerResult = doc.Editor.GetInteger(numOpt)
                                If ctEiluciuSk.Status <> PromptStatus.OK Then Exit Sub
                                Dim rowCount As Integer = ctEiluciuSk.Value
                                If rowCount < 1 Then rowCount = pcount

                                ' ----table creation----
                                Dim curSpace As BlockTableRecord = tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite)
                                Dim table As New Table()
                                table.SetDatabaseDefaults()
                                table.Position = TblStPoint.Value
                                ' Columns 0 to 3 are sized right after this, so the table must
                                ' hold four columns from here on. The 17 * mast width is only
                                ' their starting width.
                                table.InsertColumns(0, 17 * mast, 3)
                                table.Columns.Item(0).Width = TblCol1w * mast
                                table.Columns.Item(1).Width = TblCol2w * mast
                                table.Columns.Item(2).Width = TblCol3w * mast
                                table.Columns.Item(3).Width = TblCol4w * mast
                                ' Row height is twice the text height, and both are scaled by
                                ' mast. For a text height of 2.5 and mast of 1, each row is 5
                                ' high.
                                table.InsertRows(0, TblTextHeight * 2 * mast, 1)
                                ' Row 0 is merged across the first four columns and holds the
                                ' title. Row 1 holds the headers.
                                Dim cr As CellRange = CellRange.Create(table, 0, 0, 0, 3)
                                table.MergeCells(cr)
                                table.Cells(0, 0).TextString = TblTitle
                                table.Cells(0, 0).TextHeight = TblTextHeight * mast

                                ' Headers follow tblorder, so the table columns appear in the same
                                ' order as the text-file fields.
                                For c = 0 To UBound(tblorder)
                                    table.Cells(1, c).TextHeight = TblTextHeight * mast
                                    Select Case tblorder(c)
                                        Case "ID"
                                            table.Cells(1, c).TextString = IDheader
                                        Case "X"
                                            table.Cells(1, c).TextString = Xheader
                                        Case "Y"
                                            table.Cells(1, c).TextString = Yheader
                                        Case "Z"
                                            table.Cells(1, c).TextString = Zheader
                                    End Select
                                Next
                                ' ---- extends the table ---
                                table.InsertRows(2, TblTextHeight * 2 * mast, rowCount) ' inserts rowCount rows
                                Dim lastColumn As Integer = 4
                                ' Each block of four columns holds rowCount points, so blocks are
                                ' added until rowCount times the number of blocks reaches pcount.
                                ' For 25 points and 10 rows, blocks are added at columns 4 and 8,
                                ' and the loop stops at 12 columns.
                                While (pcount > (rowCount * lastColumn / 4))
                                    ' The new columns inherit formatting from the last existing
                                    ' column. The code below then gives them a header row and
                                    ' widths.
                                    table.InsertColumnsAndInherit(lastColumn, lastColumn - 1, 4) 'COLUMNS in 1 step
                                    For c = 0 To UBound(tblorder)
                                        table.Cells(1, lastColumn + c).TextHeight = TblTextHeight * mast
                                        Select Case tblorder(c)
                                            Case "ID"
                                                table.Cells(1, lastColumn + c).TextString = IDheader
                                            Case "X"
                                                table.Cells(1, lastColumn + c).TextString = Xheader
                                            Case "Y"
                                                table.Cells(1, lastColumn + c).TextString = Yheader
                                            Case "Z"
                                                table.Cells(1, lastColumn + c).TextString = Zheader
                                        End Select
                                    Next
                                    table.Columns.Item(lastColumn + 0).Width = TblCol1w * mast
                                    table.Columns.Item(lastColumn + 1).Width = TblCol2w * mast
                                    table.Columns.Item(lastColumn + 2).Width = TblCol3w * mast
                                    table.Columns.Item(lastColumn + 3).Width = TblCol4w * mast
                                    ' Reading Columns.Count moves lastColumn to the next free
                                    ' block, which is used by the loop test and by the next
                                    ' insert.
                                    lastColumn = table.Columns.Count 'actualizes the last used column
                                End While

                                ' ----writes the points to the table ----
                                Dim col As Integer = 0
                                Dim row As Integer = 0
                                Dim doubleID As String = ""
                                Dim idStCount As Integer = foundRowsN.Length
                                For i As Integer = 0 To pcount - 1
                                    ' Point i goes to block Fix(i / rowCount), and row subtracts
                                    ' the rows already used by earlier blocks. With 10 rows, point
                                    ' 13 lands in block 1, at column 4 and table row 13 + 2 - 10 =
                                    ' 5.
                                    row = -Fix(i / rowCount) * rowCount 'extends table if rowCount is less than pcount
                                    col = Fix(i / rowCount) * 4 'extends table if rowCount is less than pcount
                                    ' Indices below idStCount read numeric rows. Higher indices
                                    ' read text rows at i - idStCount.
                                    If i + 1 <= idStCount Then
                                        For c = 0 To UBound(tblorder)
                                            table.Cells(i + 2 + row, col + c).TextHeight = TblTextHeight * mast
                                            Select Case tblorder(c)
                                                Case "ID"
                                                    table.Cells(i + 2 + row, col + c).TextString = foundRowsN(i)(1).ToString 'NR
                                                Case "X"
                                                    ' FormatNumber keeps exactly digits decimals, keeps
                                                    ' a leading zero and turns off digit grouping. For
                                                    ' example, 3000.004 at 2 digits becomes "3000.00".
                                                    table.Cells(i + 2 + row, col + c).TextString = FormatNumber(foundRowsN(i)(2), digits, TriState.True, TriState.UseDefault, TriState.False) 'X
                                                Case "Y"
                                                    table.Cells(i + 2 + row, col + c).TextString = FormatNumber(foundRowsN(i)(3), digits, TriState.True, TriState.UseDefault, TriState.False) 'Y
                                                Case "Z"
                                                    table.Cells(i + 2 + row, col + c).TextString = FormatNumber(foundRowsN(i)(4), digits, TriState.True, TriState.UseDefault, TriState.False) 'Z
                                            End Select
                                        Next
                                        ' Because the rows are sorted by NR, equal IDs sit next to
                                        ' each other, so comparing each row with the next finds
                                        ' duplicates. For NR values 1, 2, 2, 3 the list becomes 2.
                                        If i < idStCount - 1 Then
                                            If foundRowsN(i)(1) = foundRowsN(i + 1)(1) Then
                                                If doubleID.Length = 0 Then
                                                    doubleID = foundRowsN(i + 1)(1).ToString
                                                Else
                                                    doubleID = doubleID + ", " + foundRowsN(i + 1)(1).ToString
                                                End If

                                            End If
                                        End If
                                    Else
                                        For c = 0 To UBound(tblorder)
                                            table.Cells(i + 2 + row, col + c).TextHeight = TblTextHeight * mast
                                            Select Case tblorder(c)
                                                Case "ID"
                                                    table.Cells(i + 2 + row, col + c).TextString = foundRowsS(i - idStCount)(1).ToString 'NR
                                                Case "X"
                                                    table.Cells(i + 2 + row, col + c).TextString = FormatNumber(foundRowsS(i - idStCount)(2), digits, TriState.True, TriState.UseDefault, TriState.False) 'X
                                                Case "Y"
                                                    table.Cells(i + 2 + row, col + c).TextString = FormatNumber(foundRowsS(i - idStCount)(3), digits, TriState.True, TriState.UseDefault, TriState.False) 'Y
                                                Case "Z"
                                                    table.Cells(i + 2 + row, col + c).TextString = FormatNumber(foundRowsS(i - idStCount)(4), digits, TriState.True, TriState.UseDefault, TriState.False) 'Z
                                            End Select
                                        Next
                                        ' The same neighbour check, applied within the text rows
                                        ' only. A numeric row is never compared with a text row.
                                        If i - idStCount < foundRowsS.Length - 1 Then
                                            If foundRowsS(i - idStCount)(1) = foundRowsS(i + 1 - idStCount)(1) Then
                                                If doubleID.Length = 0 Then
                                                    doubleID = foundRowsS(i + 1 - idStCount)(1).ToString
                                                Else
                                                    doubleID = doubleID + ", " + foundRowsS(i + 1 - idStCount)(1).ToString
                                                End If

                                            End If
                                        End If
                                    End If
                                Next
                                ' The warning is shown before the table is appended, and the table
                                ' is still drawn with the duplicates in it.
                                If doubleID.Length > 0 Then MsgBox("Please note that table has the following points with the same ID" + vbLf + doubleID, vbOKOnly, sAppName)
                                ' AddNewlyCreatedDBObject hands the new table to the transaction.
                                ' It becomes part of the drawing only when Commit runs below.
                                curSpace.AppendEntity(table) 'pushes the table to the drawing
                                tr.AddNewlyCreatedDBObject(table, True)
                            End If
                        End If
                    End If
                    ' Every path that reaches this point commits, including when nothing was
                    ' selected or the table was skipped.
                    tr.Commit()
                End Using
            Catch e As System.SystemException
                MsgBox("Error on creating table or file" + e.ToString(), vbOKOnly, sAppName)
            End Try
        End If
    End Sub

End Class
