' Builds fixed-format text files for POS terminals from the application's datasets. The instalment
' routine reads product rows from dataset1 and writes URUNTKST.DAT. The three IDX routines instead
' read ds_Inter.Tables(0) through the shared GridControl1/GridView1 pair: they sort the grid by
' BARKOD or PLU, walk every row in that sorted order, and write barcode, PLU, department, group or
' special-code index files. Each routine uses a temporary ComboBox's Items as a set of keys
' already written, so a repeated key is written only once. Each routine deletes only the file
' chosen by its islem argument, which rebuilds that file. The other target files are opened for
' append and left unchanged.
Imports System.IO
Imports DevExpress.XtraGrid

Partial Public Class AppYazarKasa


    ''' <summary>
    ''' Shared grid used by the IDX routines to sort ds_Inter.Tables(0) and read its rows back in
    ''' sorted order. Both fields must be assigned before any IDX routine runs.
    ''' </summary>
    Public GridControl1 As GridControl, GridView1 As DevExpress.XtraGrid.Views.Grid.GridView

    'yeni inter taksit dosya
    Private Sub dosyaolusturINTER_uruntaksit(ByVal sPath As String, ByVal sFile As String, ByVal sFiyatTipi As String, ByVal sGramaj As String)
        ' vPath serves only as a seen-set of stock counters, so a counter that has already been
        ' written on this run is not written again.
        Dim vPath As New ComboBox, sSon As String = ""
        Dim sFilename As String, idx As String, TAKSIT As String, sTaksitLine As String = "", sKod As String
        ' The target path is passed through yol. The existing file is deleted below and then
        ' opened with AppendText, so each call rewrites URUNTKST.DAT from scratch.
        sFilename = yol(String.Format("{0}:{1}\posgenel\URUNTKST.DAT", sPath, sFile))
        idx = String.Format("{0}:{1}\posgenel\BARKOD.IDX", sPath, sFile)
        TAKSIT = String.Format("{0}:{1}\posgenel\PLUNO.IDX", sPath, sFile)
        Dim fi As New FileInfo(sFilename)
        If fi.Exists Then
            fi.Delete()
        End If
        Dim m As DataRow
        Dim sPLU As String, sAciklama As String
        Dim sFileVarmi As Integer
        Dim sBirim, sBirimStr
        Dim cNewfile As StreamWriter = File.AppendText(sFilename)
        ' The class-level counter sayi is reset here and counts the lines written. This call also
        ' empties ds_Inter.Tables(0), the table the IDX routines read.
        sayi = 0
        ds_Inter.Tables(0).Clear()
        ' The progress total is the full row count of dataset1. The Finally block hides the
        ' progress display even when writing throws.
        Progress.ShowProgress(dataset1.Tables(0).Rows.Count, "İnter Pos Taksit Dosyası Oluşturuluyor...")
        Try
        Dim x As Integer = 0
        For Each m In dataset1.Tables(0).Rows
            ' Only rows whose FIYAT2 is above zero and below 1000000000, and whose sBarkod is
            ' numeric, are considered. All other rows are skipped without output.
            If m.Item("FIYAT2") > 0 And m.Item("FIYAT2") < 1000000000 Then
                If IsNumeric(m.Item("sBarkod")) Then

                    sPLU = Trim((m.Item("sBarkod").ToString))
                    If IsDBNull(sPLU) Then
                        sFileVarmi = 0
                    Else
                        sFileVarmi = sPLU.Length
                    End If
                    ' For unit "P", FIYAT2 is set to zero on the dataset1 row itself, so the
                    ' change stays in that table after this method returns.
                    If m.Item("sBirimCinsi1") = "P" Then
                        m.Item("FIYAT2") = 0
                    End If
                    Dim sMIKTAR
                    ' The price source depends on sFiyatTipi. If it is not 1, lFiyat is used,
                    ' falling back to FIYAT2 when lFiyat is 0. If it is 1, FIYAT2 is always used.
                    ' Example: sFiyatTipi "2", lFiyat 0, FIYAT2 12.5 gives 12.5.
                    If sFiyatTipi <> 1 Then
                        If m.Item("lFiyat") = 0 Then
                            sMIKTAR = m.Item("FIYAT2")
                        Else
                            sMIKTAR = m.Item("lFiyat")
                        End If
                    Else
                        sMIKTAR = m.Item("FIYAT2")
                    End If

                    ' Barcodes shorter than five characters produce no line at all.
                    If sFileVarmi >= 5 Then
                        ' The barcode length chooses how sKod is built. Lengths 13 and 8 are kept
                        ' as they are. A 5-character barcode gets sGramaj prefixed and unit "E". A
                        ' length above 14 is cut to its first 13 characters. A 6-character barcode
                        ' goes through CInt, so "001234" becomes "1234". Any other length is kept
                        ' as is.
                        If Len(sPLU) = 13 Then
                            sKod = sPLU
                            sKod = degeruzunlukkontrol(sKod, 20)
                            sBirimStr = "H"
                        ElseIf Len(sPLU) = 8 Then
                            sKod = sPLU
                            sKod = degeruzunlukkontrol(sKod, 20)
                            sBirimStr = "H"
                        ElseIf Len(Trim(sPLU)) = 5 Then
                            sKod = sGramaj
                            sKod = sKod & sPLU
                            sKod = degeruzunlukkontrol(sKod, 20)
                            sBirimStr = "E"

                        ElseIf Len(sPLU) > 14 Then
                            sKod = sPLU
                            sKod = Strings.Left(sKod, 13)
                            sKod = degeruzunlukkontrol(sKod, 20)

                            sBirimStr = "H"
                        ElseIf Len(sPLU) = 6 Then
                            sPLU = CInt(sPLU)
                            sKod = sPLU
                            sKod = degeruzunlukkontrol(sKod, 20)
                            sBirimStr = "H"
                        Else
                            sKod = sPLU
                            sKod = degeruzunlukkontrol(sKod, 20)
                            sBirimStr = "H"
                        End If

                        ' The description is upper-cased with a leading space. The Trim before the
                        ' width-20 step below removes that space again.
                        sAciklama = " " & UCase(Trim(m.Item("sAciklama").ToString))
                        ' An empty unit becomes "ADET". A unit of exactly "P" switches sBirimStr
                        ' to "P".
                        sBirim = UCase(m.Item("sBirimCinsi1"))
                        If sBirim = "" Then
                            sBirim = "ADET"
                        End If
                        sBirim = degeruzunlukkontrol(sBirim, 4)
                        If sBirim = "P" Then
                            sBirimStr = "P"
                        End If
                        sTaksitLine = ""
                        sTaksitLine = sTaksitLine & sayiuzunlukkontrol(Replace(Strings.Left(m.Item("sKdvTipi"), 2), ".", ""), 2, "0")
                        Dim sSAYAC
                        ' The counter is the last six characters of nStokID, filled to width 6
                        ' with "0". Example: nStokID 1234567 gives "234567", and nStokID 42 gives
                        ' "42" filled to six.
                        sSAYAC = UCase(Strings.Right(m.Item("nStokID"), 6))
                        sSAYAC = sayiuzunlukkontrol(sSAYAC, 6, "0")
                        ' FormatNumber gives two decimals, and both separators are removed before
                        ' the width-10 step, so 1234.5 becomes "123450" in any culture.
                        sMIKTAR = sayiuzunlukkontrol(FormatNumber(sMIKTAR, 2).Replace(".", "").Replace(",", ""), 10, "0")

                        Dim s3, s4, s5, s6, BARKOD, KOD As String
                        s3 = ""
                        s4 = ""
                        s5 = ""
                        s6 = ""
                        BARKOD = ""
                        KOD = ""

                        sKod = degeruzunlukkontrol(Trim(sKod), 20)
                        sAciklama = degeruzunlukkontrol(Trim(sAciklama), 20)

                        ' Because only six trailing characters form the key, stock IDs 1234567 and
                        ' 9234567 both give "234567", and only the first of them is written.
                        If Not vPath.Items.Contains(sSAYAC) Then
                            sayi = sayi + 1

                            ' sSon holds the running line count filled to six digits.
                            sSon = sayiuzunlukkontrol(sayi, 6, "0")
                            If Trim(m.Item("sBirimCinsi1").ToString) = "P" Then
                                sBirimStr = "P"
                            End If
                            ' Each line holds the counter, description and price separated by
                            ' commas, followed by a fixed timestamp and a constant "01" field.
                            cNewfile.WriteLine(String.Format("{0},{1},{2},01-01-2000 23:59:59,01", sSAYAC, sAciklama, sMIKTAR))
                            vPath.Items.Add(sSAYAC)
                        End If
                    End If
                End If
            End If
            x = x + 1
        Next
        Finally
        ' Runs on success or failure: it closes the writer, releases the seen-set combobox and
        ' hides the progress display.
        cNewfile.Close()
        vPath.Items.Clear()
        vPath.Dispose()
        vPath = Nothing
        Progress.HideProgress()
        End Try
    End Sub

    ''' <summary>
    ''' islem selects the output: 0 for BARKOD.IDX, 1 for PLUNO.IDX, 2 for REYON.DAT, 3 for GRUP.DAT
    ''' and 4 for OZELKOD.DAT. All rows come from ds_Inter.Tables(0).
    ''' </summary>
    Private Sub dosyaolusturINTER_IDX(ByVal islem As Integer, ByVal sPath As String, ByVal sFile As String, ByVal sDepo As String)

        Dim BARKOD As String, PLUNO As String, REYON As String, GRUP As String, OZELKOD As String
        ' Paths are built from "C:", sFile and sDepo under posgenel and passed through yol.
        BARKOD = yol("C:" & sFile & "\posgenel\" & sDepo & "\BARKOD.IDX")
        PLUNO = yol("C:" & sFile & "\posgenel\" & sDepo & "\PLUNO.IDX")

        REYON = yol("C:" & sFile & "\posgenel\" & sDepo & "\REYON.DAT")
        GRUP = yol("C:" & sFile & "\posgenel\" & sDepo & "\GRUP.DAT")
        OZELKOD = yol("C:" & sFile & "\posgenel\" & sDepo & "\OZELKOD.DAT")

        Dim fi As New FileInfo(BARKOD)
        Dim vPath As New ComboBox

        ' Only the file for the chosen islem is deleted. An islem outside 0 to 4 deletes nothing
        ' and writes nothing.
        If islem = 0 Then
            If fi.Exists Then
                fi.Delete()
            End If
        ElseIf islem = 1 Then
            Dim pluSil As New FileInfo(PLUNO)
            If pluSil.Exists Then
                pluSil.Delete()
            End If
        ElseIf islem = 2 Then
            Dim reyonsil As New FileInfo(REYON)
            If reyonsil.Exists Then
                reyonsil.Delete()
            End If

        ElseIf islem = 3 Then
            Dim grupsil As New FileInfo(GRUP)
            If grupsil.Exists Then
                grupsil.Delete()
            End If
        ElseIf islem = 4 Then
            Dim ozelsil As New FileInfo(OZELKOD)
            If ozelsil.Exists Then
                ozelsil.Delete()
            End If
        End If

        ' All five files are opened for append whatever islem is, so a missing file is created
        ' empty and an existing one keeps its content.
        Dim cNewfile1 As StreamWriter = File.AppendText(BARKOD)
        Dim cPLUNewfile1 As StreamWriter = File.AppendText(PLUNO)
        Dim cReyonNewfile As StreamWriter = File.AppendText(REYON)
        Dim cGrupNewfile As StreamWriter = File.AppendText(GRUP)
        Dim cOzelNewfile As StreamWriter = File.AppendText(OZELKOD)
        Try


        ' islem 0 sorts by BARKOD. Every other islem sorts by PLU, and the rest of the sort
        ' columns are cleared so only one sort key applies.
        GridControl1.DataSource = ds_Inter.Tables(0)
        GridControl1.DataMember = Nothing
        If islem = 0 Then
            GridView1.Columns("BARKOD").SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
            GridView1.Columns("PLU").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.Columns("SATIR").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.Columns("OZELKOD").SortOrder = DevExpress.Data.ColumnSortOrder.None

            GridView1.SelectAll()
        ElseIf islem = 1 Then

            GridView1.Columns("BARKOD").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.Columns("PLU").SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
            GridView1.Columns("SATIR").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.Columns("OZELKOD").SortOrder = DevExpress.Data.ColumnSortOrder.None

            GridView1.SelectAll()

        ElseIf islem = 2 Or islem = 3 Or islem = 4 Then
            'REYON
            GridView1.Columns("BARKOD").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.Columns("PLU").SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
            GridView1.Columns("SATIR").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.Columns("OZELKOD").SortOrder = DevExpress.Data.ColumnSortOrder.None

            GridView1.SelectAll()
        End If
        GridView1.SelectAll()
        ' The selected row handles are sorted ascending, so the loop visits rows in the grid's
        ' sorted order and not in selection order.
        Dim s As Integer() = GridView1.GetSelectedRows()
        If Not s Is Nothing Then

            Array.Sort(s)

            Dim drow As DataRow, s1 As String
            Dim sBarkod As String

            Dim sPLUNO As String
            Dim i As Integer
            For Each i In s
                sPLUNO = i.ToString
                drow = GridView1.GetDataRow(sPLUNO)

                ' The barcode index writes every row with no duplicate check. Column 1 is joined
                ' directly to column 3 with no separator.
                If islem = 0 Then
                    sBarkod = CStr(drow(1))
                    s1 = drow(3)
                    cNewfile1.WriteLine(sBarkod & s1)
                ElseIf islem = 1 Then
                    sBarkod = CStr(drow(2))
                    s1 = drow(3)
                    ' From here on the key is column 2, and only the first row seen for each key
                    ' is written.
                    If Not vPath.Items.Contains(sBarkod) Then
                        cPLUNewfile1.WriteLine(sBarkod & s1)
                        vPath.Items.Add(sBarkod)
                    End If
                ElseIf islem = 2 Then 'YIL REYON
                    sBarkod = CStr(drow(2))
                    s1 = drow(4)
                    ' A blank value is skipped before the duplicate check. If a PLU's first row
                    ' has a blank column 4 and a later row has "05", the later row is the one
                    ' written.
                    If Trim(s1) = "" Then
                        Continue For
                    End If
                    If Not vPath.Items.Contains(sBarkod) Then
                        cReyonNewfile.WriteLine(sBarkod & s1)
                        vPath.Items.Add(sBarkod)
                    End If
                ElseIf islem = 3 Then  'YIL grup
                    sBarkod = CStr(drow(2))
                    s1 = drow(5)  'departman
                    If Trim(s1) = "" Then
                        Continue For
                    End If
                    If Not vPath.Items.Contains(sBarkod) Then
                        cGrupNewfile.WriteLine(sBarkod & s1)
                        vPath.Items.Add(sBarkod)
                    End If
                ElseIf islem = 4 Then 'YIL OZELKOD
                    sBarkod = CStr(drow(2))
                    s1 = drow(6)  'ozelkod 
                    If Trim(s1) = "" Then
                        Continue For
                    End If
                    If Not vPath.Items.Contains(sBarkod) Then
                        ' Unlike the other outputs, the special-code file puts a comma between the
                        ' key and the value.
                        cOzelNewfile.WriteLine(sBarkod & "," & s1)
                        vPath.Items.Add(sBarkod)
                    End If

                End If

            Next
        End If

        Finally
        ' Closes all five writers even when the loop throws, then releases the seen-set combobox.
        cNewfile1.Close()
        cPLUNewfile1.Close()
        cReyonNewfile.Close()
        cGrupNewfile.Close()
        cOzelNewfile.Close()
        vPath.Items.Clear()
        vPath.Dispose()
        vPath = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Works like the INTER routine, but writes under WNPOS. For islem 0 it targets muadil plus the
    ''' optional sEk suffix with a .txt extension.
    ''' </summary>
    Private Sub dosyaolusturWINCOR_IDX(ByVal islem As Integer, ByVal sPath As String, ByVal sFile As String, ByVal sDepo As String, Optional ByVal sEk As String = "")

        Dim BARKOD As String, PLUNO As String, REYON As String, GRUP As String, OZELKOD As String
        ' sEk only changes the name of the islem 0 file. An empty sEk gives muadil.txt.
        BARKOD = yol("C:" & sFile & "\WNPOS\" & sDepo & "\muadil" & sEk & ".txt")
        PLUNO = yol("C:" & sFile & "\WNPOS\" & sDepo & "\PLUNO.IDX")

        REYON = yol("C:" & sFile & "\WNPOS\" & sDepo & "\REYON.DAT")
        GRUP = yol("C:" & sFile & "\WNPOS\" & sDepo & "\GRUP.DAT")
        OZELKOD = yol("C:" & sFile & "\WNPOS\" & sDepo & "\OZELKOD.DAT")

        Dim fi As New FileInfo(BARKOD)
        Dim vPath As New ComboBox

        If islem = 0 Then
            If fi.Exists Then
                fi.Delete()
            End If
        ElseIf islem = 1 Then
            Dim pluSil As New FileInfo(PLUNO)
            If pluSil.Exists Then
                pluSil.Delete()
            End If
        ElseIf islem = 2 Then
            Dim reyonsil As New FileInfo(REYON)
            If reyonsil.Exists Then
                reyonsil.Delete()
            End If

        ElseIf islem = 3 Then
            Dim grupsil As New FileInfo(GRUP)
            If grupsil.Exists Then
                grupsil.Delete()
            End If
        ElseIf islem = 4 Then
            Dim ozelsil As New FileInfo(OZELKOD)
            If ozelsil.Exists Then
                ozelsil.Delete()
            End If
        End If

        ' All five files are opened for append here too, so islem only decides which file gets
        ' deleted and rewritten.
        Dim cNewfile1 As StreamWriter = File.AppendText(BARKOD)
        Dim cPLUNewfile1 As StreamWriter = File.AppendText(PLUNO)
        Dim cReyonNewfile As StreamWriter = File.AppendText(REYON)
        Dim cGrupNewfile As StreamWriter = File.AppendText(GRUP)
        Dim cOzelNewfile As StreamWriter = File.AppendText(OZELKOD)


        GridControl1.DataSource = ds_Inter.Tables(0)
        GridControl1.DataMember = Nothing
        If islem = 0 Then
            GridView1.Columns("BARKOD").SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
            GridView1.Columns("PLU").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.Columns("SATIR").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.Columns("OZELKOD").SortOrder = DevExpress.Data.ColumnSortOrder.None

            GridView1.SelectAll()
        ElseIf islem = 1 Then

            GridView1.Columns("BARKOD").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.Columns("PLU").SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
            GridView1.Columns("SATIR").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.Columns("OZELKOD").SortOrder = DevExpress.Data.ColumnSortOrder.None

            GridView1.SelectAll()

        ElseIf islem = 2 Or islem = 3 Or islem = 4 Then
            'REYON
            GridView1.Columns("BARKOD").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.Columns("PLU").SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
            GridView1.Columns("SATIR").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.Columns("OZELKOD").SortOrder = DevExpress.Data.ColumnSortOrder.None

            GridView1.SelectAll()
        End If
        GridView1.SelectAll()
        Dim s As Integer() = GridView1.GetSelectedRows()
        If Not s Is Nothing Then

            Array.Sort(s)

            Dim drow As DataRow, s1 As String
            Dim sBarkod As String

            Dim sPLUNO As String
            Dim i As Integer
            For Each i In s
                sPLUNO = i.ToString
                drow = GridView1.GetDataRow(sPLUNO)

                If islem = 0 Then
                    ' Here the columns are read by name, and PLU is written before BARKOD, which
                    ' is the reverse of the INTER barcode line.
                    sBarkod = CStr(drow("BARKOD"))
                    s1 = drow("PLU")
                    cNewfile1.WriteLine(s1 & sBarkod)
                ElseIf islem = 1 Then
                    sBarkod = CStr(drow(2))
                    s1 = drow(3)
                    If Not vPath.Items.Contains(sBarkod) Then
                        cPLUNewfile1.WriteLine(sBarkod & s1)
                        vPath.Items.Add(sBarkod)
                    End If
                ElseIf islem = 2 Then 'YIL REYON
                    sBarkod = CStr(drow(2))
                    s1 = drow(4)
                    If Trim(s1) = "" Then
                        Continue For
                    End If
                    If Not vPath.Items.Contains(sBarkod) Then
                        cReyonNewfile.WriteLine(sBarkod & s1)
                        vPath.Items.Add(sBarkod)
                    End If
                ElseIf islem = 3 Then  'YIL grup
                    sBarkod = CStr(drow(2))
                    s1 = drow(5)  'departman
                    If Trim(s1) = "" Then
                        Continue For
                    End If
                    If Not vPath.Items.Contains(sBarkod) Then
                        cGrupNewfile.WriteLine(sBarkod & s1)
                        vPath.Items.Add(sBarkod)
                    End If
                ElseIf islem = 4 Then 'YIL OZELKOD
                    sBarkod = CStr(drow(2))
                    s1 = drow(6)  'ozelkod 
                    If Trim(s1) = "" Then
                        Continue For
                    End If
                    If Not vPath.Items.Contains(sBarkod) Then
                        cOzelNewfile.WriteLine(sBarkod & "," & s1)
                        vPath.Items.Add(sBarkod)
                    End If

                End If

            Next
        End If

        ' These closes run only when no exception occurred earlier in the method.
        cNewfile1.Close()
        cPLUNewfile1.Close()
        cReyonNewfile.Close()
        cGrupNewfile.Close()
        cOzelNewfile.Close()
        vPath.Items.Clear()
        vPath.Dispose()
        vPath = Nothing
    End Sub

    ''' <summary>
    ''' Handles only islem 0 (BARKOD.IDX) and 1 (PLUNO.IDX), under sPath[:]sFile\posgenel\DATA. Both
    ''' files are opened on every call, and only the selected one is rebuilt.
    ''' </summary>
    Private Sub dosyaolusturESCORT_IDX(ByVal islem As Integer, ByVal sPath As String, ByVal sFile As String)

        ' The drive colon is left out when sPath is one of the four listed \\tsclient drive
        ' shares. Example: sPath "D" with sFile "\POS" gives D:\POS\posgenel\DATA\BARKOD.IDX,
        ' while sPath "\\tsclient\C" with the same sFile gives
        ' \\tsclient\C\POS\posgenel\DATA\BARKOD.IDX.
        Dim BARKOD As String, PLUNO As String, sPath2 As String = ":"
        If sPath = "\\tsclient\C" Or sPath = "\\tsclient\D" Or sPath = "\\tsclient\E" Or sPath = "\\tsclient\F" Then sPath2 = ""
        BARKOD = yol("" & sPath & sPath2 & sFile & "\posgenel\DATA\BARKOD.IDX")
        PLUNO = yol("" & sPath & sPath2 & sFile & "\posgenel\DATA\PLUNO.IDX")

        Dim fi As New FileInfo(BARKOD)
        Dim vPath As New ComboBox

        If islem = 0 Then
            If fi.Exists Then
                fi.Delete()
            End If
        ElseIf islem = 1 Then
            Dim pluSil As New FileInfo(PLUNO)
            If pluSil.Exists Then
                pluSil.Delete()
            End If
        End If

        ' Both files are opened for append whatever islem is, so the file that is not selected
        ' keeps its lines.
        Dim cNewfile1 As StreamWriter = File.AppendText(BARKOD)
        Dim cPLUNewfile1 As StreamWriter = File.AppendText(PLUNO)


        GridControl1.DataSource = ds_Inter.Tables(0)
        GridControl1.DataMember = Nothing
        If islem = 0 Then
            GridView1.Columns("BARKOD").SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
            GridView1.Columns("PLU").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.Columns("SATIR").SortOrder = DevExpress.Data.ColumnSortOrder.None

            GridView1.SelectAll()
        ElseIf islem = 1 Then

            GridView1.Columns("BARKOD").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.Columns("PLU").SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
            GridView1.Columns("SATIR").SortOrder = DevExpress.Data.ColumnSortOrder.None

            GridView1.SelectAll()

        End If
        GridView1.SelectAll()
        Dim s As Integer() = GridView1.GetSelectedRows()
        If Not s Is Nothing Then

            Array.Sort(s)

            Dim drow As DataRow, s1 As String
            Dim sBarkod As String

            Dim sPLUNO As String
            Dim i As Integer
            For Each i In s
                sPLUNO = i.ToString
                drow = GridView1.GetDataRow(sPLUNO)

                ' The row layout matches the INTER routine: islem 0 joins column 1 to column 3,
                ' and islem 1 joins column 2 to column 3 with a duplicate check on column 2.
                If islem = 0 Then
                    sBarkod = CStr(drow(1))
                    s1 = drow(3)
                    cNewfile1.WriteLine(sBarkod & s1)
                ElseIf islem = 1 Then
                    sBarkod = CStr(drow(2))
                    s1 = drow(3)
                    If Not vPath.Items.Contains(sBarkod) Then
                        cPLUNewfile1.WriteLine(sBarkod & s1)
                        vPath.Items.Add(sBarkod)
                    End If
                End If

            Next
        End If

        ' These closes run only on the normal path. The writers are not closed if the loop throws.
        cNewfile1.Close()
        cPLUNewfile1.Close()
        vPath.Items.Clear()
        vPath.Dispose()
        vPath = Nothing
    End Sub

End Class
