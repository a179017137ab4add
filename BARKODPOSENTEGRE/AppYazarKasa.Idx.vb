' Builds fixed-format export files for point-of-sale terminals from the application's product
' data. The taksit routine walks dataset1.Tables(0) and writes one line per distinct PLU to
' URUNTKST.DAT. The three IDX routines write from ds_Inter.Tables(0) instead. Each one binds that
' table to GridControl1, sorts GridView1 for the requested file, and writes the selected rows in
' that order. The taksit routine clears ds_Inter.Tables(0), so data meant for the IDX routines has
' to be loaded into it after that call. The public field sayi is reset and counted by the taksit
' routine.
Imports System.Xml.Serialization
Imports System.IO
Imports System.Data.OleDb
Imports System.Management
Imports System.Drawing.Printing
Imports System.Data.OracleClient

Partial Public Class AppYazarKasa
    ''' <summary>
    ''' Grid that the IDX routines bind to ds_Inter.Tables(0) before each export, so it is reused as
    ''' a sorting engine rather than only for display.
    ''' </summary>
    Public GridControl1 As DevExpress.XtraGrid.GridControl
    ''' <summary>
    ''' View whose column SortOrder settings decide the order in which the IDX routines write rows.
    ''' It must have columns named BARKOD, PLU and SATIR, and OZELKOD for the INTER and WINCOR
    ''' routines.
    ''' </summary>
    Public GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    ''' <summary>
    ''' Counter that the taksit export sets to 0 and increments once per line written, so after a
    ''' run it holds the number of distinct PLUs exported.
    ''' </summary>
    Public sayi As Object

    ''' <summary>
    ''' Writes URUNTKST.DAT under sPath:sFile\posgenel, for example sPath "D" and sFile "" giving
    ''' D:\posgenel\URUNTKST.DAT. Rows qualify only with FIYAT2 between 0 and 1000000000 exclusive
    ''' and a numeric barcode of at least 5 trimmed characters. Each qualifying row becomes
    ''' "PLU,description,price,01-01-2000 23:59:59,01", written only for the first row carrying a
    ''' given PLU. sFiyatTipi picks which price column is used.
    ''' </summary>
    Private Sub dosyaolusturINTER_uruntaksit(ByVal sPath As String, ByVal sFile As String, _
                                  ByVal sFiyatTipi As String, ByVal sGramaj As String)

        Dim strData As String = ""
        Dim strtip As Object
        Dim sFileName, sIndexfile As String
        Dim F1 As FileInfo
        Dim drItem As DataRow
        Dim Fiyat As Object
        Dim aciklama As String
        Dim sBarkod As String
        Dim ComboUproidx1 As New System.Windows.Forms.ComboBox
        Dim strGrup1 As String = ""
        Dim ETiket As Object
        Dim strIndirim As Object

        sFileName = String.Format("{0}:{1}\posgenel\URUNTKST.DAT", sPath, sFile)
        sIndexfile = String.Format("{0}:{1}\posgenel\BARKOD.IDX", sPath, sFile)
        Dim sIndexfile2 As String = String.Format("{0}:{1}\posgenel\PLUNO.IDX", sPath, sFile)

        F1 = New FileInfo(sFileName)
        If F1.Exists Then F1.Delete()

        ' Because the file was deleted just above, AppendText creates it fresh, so each run
        ' replaces the old content instead of adding to it.
        Dim F2 As StreamWriter = File.AppendText(sFileName)
        sayi = 0
        ' Empties the table the IDX routines read; anything they are to export must be loaded into
        ' ds_Inter.Tables(0) after this call.
        ds_Inter.Tables(0).Clear()


        ' The bar is sized to the full source row count, including rows the filters below will
        ' skip; it is hidden again after the loop.
        Progress.ShowProgress(dataset1.Tables(0).Rows.Count, "İnter Pos Taksit Dosyası Oluşturuluyor...")

        Dim i As Integer = 0
        For Each drItem In dataset1.Tables(0).Rows

            ' Rows priced 0 or less, or at 1000000000 or more, are skipped entirely and produce no
            ' output line.
            If drItem("FIYAT2") > 0 And drItem("FIYAT2") < 1000000000 Then
                ' A barcode that IsNumeric rejects, such as one containing letters, drops the
                ' whole row.
                If IsNumeric(drItem("sBarkod")) = True Then

                    Dim str1 As String = Trim(drItem("sBarkod").ToString())
                    Dim Len_ As Integer = If(IsDBNull(str1), 0, str1.Length)

                    ' For unit type "P" the row's FIYAT2 is overwritten with 0 in dataset1 itself.
                    ' The change persists for later readers of that table and feeds the price
                    ' choice just below.
                    If drItem("sBirimCinsi1") = "P" Then
                        drItem("FIYAT2") = 0
                    End If
                    ' When sFiyatTipi is anything other than 1, lFiyat is preferred and FIYAT2 is
                    ' only the fallback when lFiyat is 0. When sFiyatTipi is 1, FIYAT2 is always
                    ' used. Example: FIYAT2 10, lFiyat 8 gives 8 for type 2 and 10 for type 1.
                    If sFiyatTipi <> 1 Then
                        If drItem("lFiyat") = 0 Then
                            Fiyat = drItem("FIYAT2")
                        Else
                            Fiyat = drItem("lFiyat")
                        End If
                    Else
                        Fiyat = drItem("FIYAT2")
                    End If

                    ' Barcodes shorter than 5 characters after trimming fall through here, so
                    ' those rows write nothing.
                    If Len_ >= 5 Then

                        If Len(str1) = 13 Then


                            sBarkod = str1
                            sBarkod = degeruzunlukkontrol(sBarkod, 20)

                            ETiket = "H"
                        ElseIf Len(str1) = 8 Then


                            sBarkod = str1
                            sBarkod = degeruzunlukkontrol(sBarkod, 20)
                            ETiket = "H"
                        ElseIf Len(Trim(str1)) = 5 Then


                            sBarkod = sGramaj
                            sBarkod += str1
                            sBarkod = degeruzunlukkontrol(sBarkod, 20)


                            ETiket = "E"
                        ElseIf Len(str1) > 14 Then


                            sBarkod = str1
                            sBarkod = Microsoft.VisualBasic.Left(sBarkod, 13)
                            sBarkod = degeruzunlukkontrol(sBarkod, 20)
                            ETiket = "H"
                        ElseIf Len(str1) = 6 Then

                            str1 = CInt(str1)

                            sBarkod = str1

                            sBarkod = degeruzunlukkontrol(sBarkod, 20)
                            ETiket = "H"
                        Else

                            sBarkod = str1
                            sBarkod = degeruzunlukkontrol(sBarkod, 20)
                            ETiket = "H"
                        End If

                        aciklama = " " & UCase(Trim(drItem("sAciklama").ToString()))

                        strtip = UCase(drItem("sBirimCinsi1"))


                        If strtip = "" Then
                            strtip = "ADET"
                        Else

                        End If
                        strtip = degeruzunlukkontrol(strtip, 4)

                        If strtip = "P" Then
                            ETiket = "P"
                        Else

                        End If

                        strData = ""
                        'KDV Oranı
                        strData += sayiuzunlukkontrol(Replace(Microsoft.VisualBasic.Left(drItem("sKdvTipi"), 2), ".", ""), 2, "0") 'sKdvTipi

                        'PLU No
                        Dim STeskontanim = UCase(Microsoft.VisualBasic.Right(drItem("nStokID"), 6))
                        ' The PLU is the last 6 characters of nStokID, passed to
                        ' sayiuzunlukkontrol with width 6 and fill "0". Example: nStokID 1234567
                        ' gives "234567". Rows whose IDs share those last 6 characters collide on
                        ' one PLU.
                        STeskontanim = sayiuzunlukkontrol(STeskontanim, 6, "0")
                        'Fiyat
                        strIndirim = sayiuzunlukkontrol(FormatNumber(Fiyat, 2, , , TriState.False).Replace(",", ""), 10, "0")
                        Dim strETiket As String = ""
                        Dim strGrupKodu = ""
                        Dim strOzelKod As String = ""
                        Dim strKod3 As String = ""
                        Dim strsubeid_2str As String = ""
                        Dim strsilme_3str As String = ""
                        sBarkod = degeruzunlukkontrol(Trim(sBarkod), 20)
                        ' Trim removes the leading space added to the description above, before
                        ' degeruzunlukkontrol is applied with width 20.
                        aciklama = degeruzunlukkontrol(Trim(aciklama), 20)

                        ' ComboUproidx1's item list acts as the set of PLUs already written, so
                        ' only the first qualifying row for each PLU produces a line. Later rows
                        ' with the same PLU are ignored even if their price differs.
                        If Not ComboUproidx1.Items.Contains(STeskontanim) Then
                            sayi = sayi + 1


                            strGrup1 = sayiuzunlukkontrol(sayi, 6, "0")

                            If Trim(drItem("sBirimCinsi1").ToString()) = "P" Then
                                ETiket = "P"
                            Else
                            End If
                            ' The price field is FormatNumber with two decimals and no digit
                            ' grouping, with the comma removed, then sayiuzunlukkontrol at width
                            ' 10 with "0". Under a comma decimal separator, 12.5 becomes "12,50"
                            ' and then "1250". The validity date and trailing "01" are constant on
                            ' every line.
                            F2.WriteLine(String.Format("{0},{1},{2},01-01-2000 23:59:59,01", STeskontanim, aciklama, strIndirim))
                            ComboUproidx1.Items.Add(STeskontanim)
                        Else
                        End If

                    End If

                End If
            Else

            End If

            i = i + 1

        Next
        ' The writer must be closed before the file is read elsewhere, or buffered lines may not
        ' yet be on disk.
        F2.Close()
        ComboUproidx1.Items.Clear()

        ComboUproidx1.Dispose()


        ComboUproidx1 = Nothing

        Progress.HideProgress()

    End Sub
    ''' <summary>
    ''' Writes one INTER index file chosen by islem under C:sFile\posgenel\sDepo. The codes are 0
    ''' for BARKOD.IDX, 1 for PLUNO.IDX, 2 for REYON.DAT, 3 for GRUP.DAT and 4 for OZELKOD.DAT. Rows
    ''' come from ds_Inter.Tables(0) in GridView1's sorted order, and columns are read by position,
    ''' so that table's column order must match the indexes used below.
    ''' </summary>
    Private Sub dosyaolusturINTER_IDX(ByVal islem As Integer, ByVal sPath As String, ByVal sFile As String, ByVal sDepo As String)
        Dim sFileName, sIndexfile, sIndexfile2, sIndexfile3, sIndexfile4, sIndexfile5 As String
        sFileName = "C:" & sFile & "\posgenel\" & sDepo & "\" & "BARKOD.IDX"
        sIndexfile = "C:" & sFile & "\posgenel\" & sDepo & "\" & "PLUNO.IDX" ' PLUNO.IDX
        sIndexfile4 = "C:" & sFile & "\posgenel\" & sDepo & "\" & "REYON.DAT"
        sIndexfile3 = "C:" & sFile & "\posgenel\" & sDepo & "\" & "GRUP.DAT"
        sIndexfile5 = "C:" & sFile & "\posgenel\" & sDepo & "\" & "OZELKOD.DAT"

        Dim F1 As FileInfo = New FileInfo(sFileName)
        Dim ComboUproidxInter As New System.Windows.Forms.ComboBox

        ' Only the file for the requested islem is deleted and later written. The other four are
        ' still opened in append mode below, so they are created empty if missing and otherwise
        ' left unchanged. An islem outside 0 to 4 deletes and writes nothing.
        If islem = 0 Then
            If F1.Exists Then F1.Delete()
        ElseIf islem = 1 Then
            Dim F2 As FileInfo = New FileInfo(sIndexfile)
            If F2.Exists Then F2.Delete()
        ElseIf islem = 2 Then
            Dim F3 As FileInfo = New FileInfo(sIndexfile4)
            If F3.Exists Then F3.Delete()
        ElseIf islem = 3 Then
            Dim F4 As FileInfo = New FileInfo(sIndexfile3)
            If F4.Exists Then F4.Delete()
        ElseIf islem = 4 Then
            Dim F5 As FileInfo = New FileInfo(sIndexfile5)
            If F5.Exists Then F5.Delete()
        End If

        ' All five writers are opened regardless of islem, so none of these files may be locked by
        ' another process when this runs.
        Dim F11 As StreamWriter = File.AppendText(sFileName)
        Dim F22 As StreamWriter = File.AppendText(sIndexfile)
        Dim F33 As StreamWriter = File.AppendText(sIndexfile4)
        Dim F44 As StreamWriter = File.AppendText(sIndexfile3)
        Dim F55 As StreamWriter = File.AppendText(sIndexfile5)

        Dim strData, sPlu As String
        ' Binding the table lets GridView1 apply the sort chosen below; clearing DataMember makes
        ' the grid use the table directly.
        GridControl1.DataSource = ds_Inter.Tables(0)
        GridControl1.DataMember = Nothing


        If islem = 0 Then


            ' BARKOD.IDX is written in ascending barcode order, while every other file is ordered
            ' by PLU.
            GridView1.Columns.Item("BARKOD").SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
            GridView1.Columns.Item("PLU").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.Columns.Item("SATIR").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.Columns.Item("OZELKOD").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.SelectAll()
        ElseIf islem = 1 Then

            GridView1.Columns.Item("BARKOD").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.Columns.Item("PLU").SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
            GridView1.Columns.Item("SATIR").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.Columns.Item("OZELKOD").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.SelectAll()
        ElseIf islem = 2 Or islem = 3 Or islem = 4 Then


            GridView1.Columns.Item("BARKOD").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.Columns.Item("PLU").SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
            GridView1.Columns.Item("SATIR").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.Columns.Item("OZELKOD").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.SelectAll()
        End If

        ' Selecting all rows and reading the selected handles is how every row is collected in
        ' view order. With an empty table the loop writes nothing and the target file stays empty.
        GridView1.SelectAll()
        Dim selectedRows As Int32()
        selectedRows = GridView1.GetSelectedRows
        If selectedRows Is Nothing Then
        Else
            ' Row handles follow the view's sort, so sorting the handle array ascending makes rows
            ' come out in the order set by the SortOrder lines above.
            Array.Sort(selectedRows)

            For Each rowHandle As Integer In selectedRows
                Dim x As Int32 = rowHandle
                sPlu = x.ToString()
                ' The handle is converted to a string and back to an integer, so it still
                ' addresses the same view row. Each column read below is assigned to a String, so
                ' a DBNull in any of them raises a conversion error.
                Dim drItem As DataRow = GridView1.GetDataRow(sPlu)

                If islem = 0 Then

                    ' Barcode lines are written for every row with no duplicate check, as columns
                    ' 1 and 3 joined with no separator.
                    strData = drItem(1)
                    Dim sReyon As String = drItem(3)

                    F11.WriteLine(strData & sReyon)
                ElseIf islem = 1 Then

                    strData = drItem(2)
                    Dim sReyon As String = drItem(3)

                    ' As in the taksit routine, the ComboBox item list records keys already
                    ' written, so each column-2 value appears once. The row that wins is the first
                    ' one in PLU order.
                    If Not ComboUproidxInter.Items.Contains(strData) Then
                        F22.WriteLine(strData & sReyon)
                        ComboUproidxInter.Items.Add(strData)

                    Else
                    End If


                ElseIf islem = 2 Then

                    strData = drItem(2)
                    Dim sReyon As String = drItem(4)

                    ' Rows whose column 4 is blank or only spaces are left out of REYON.DAT
                    ' entirely; GRUP.DAT and OZELKOD.DAT below apply the same rule to columns 5
                    ' and 6.
                    If Trim(sReyon) = "" Then
                    Else

                        If Not ComboUproidxInter.Items.Contains(strData) Then

                            F33.WriteLine(strData & sReyon)
                            ComboUproidxInter.Items.Add(strData)
                        Else
                        End If
                    End If
                ElseIf islem = 3 Then


                    strData = drItem(2)
                    Dim sReyon As String = drItem(5)

                    If Trim(sReyon) = "" Then
                    Else


                        If Not ComboUproidxInter.Items.Contains(strData) Then

                            F44.WriteLine(strData & sReyon)
                            ComboUproidxInter.Items.Add(strData)
                        Else
                        End If

                    End If
                ElseIf islem = 4 Then


                    strData = drItem(2)
                    Dim sReyon As String = drItem(6)

                    If Trim(sReyon) = "" Then
                    Else


                        If Not ComboUproidxInter.Items.Contains(strData) Then

                            ' OZELKOD.DAT is the only file in this routine whose key and value are
                            ' separated by a comma; the others join them directly.
                            F55.WriteLine(strData & "," & sReyon)
                            ComboUproidxInter.Items.Add(strData)
                        Else
                        End If

                    End If
                End If

            Next
        End If

        ' All five writers are closed, including the ones nothing was written to, which releases
        ' the file handles opened above.
        F11.Close()
        F22.Close()
        F33.Close()
        F44.Close()
        F55.Close()
        ComboUproidxInter.Items.Clear()
        ComboUproidxInter.Dispose()
        ComboUproidxInter = Nothing

    End Sub

    ''' <summary>
    ''' Same export as the INTER routine but under C:sFile\WNPOS\sDepo. For islem 0 it writes muadil
    ''' plus sEk plus .txt instead of BARKOD.IDX. The files for islem 1 to 4 and their rules are
    ''' unchanged.
    ''' </summary>
    Private Sub dosyaolusturWINCOR_IDX(ByVal islem As Integer, ByVal sPath As String, ByVal sFile As String, ByVal sDepo As String, Optional ByVal sEk As String = "")
        Dim sFileName, sIndexfile, sIndexfile2, sIndexfile3, sIndexfile4, sIndexfile5 As String
        ' sEk lets callers keep several barcode files side by side; for example sEk "2" gives
        ' muadil2.txt, and the default gives muadil.txt.
        sFileName = "C:" & sFile & "\WNPOS\" & sDepo & "\" & "muadil" & sEk & ".txt"
        sIndexfile = "C:" & sFile & "\WNPOS\" & sDepo & "\" & "PLUNO.IDX" ' PLUNO.IDX
        sIndexfile4 = "C:" & sFile & "\WNPOS\" & sDepo & "\" & "REYON.DAT"
        sIndexfile3 = "C:" & sFile & "\WNPOS\" & sDepo & "\" & "GRUP.DAT"
        sIndexfile5 = "C:" & sFile & "\WNPOS\" & sDepo & "\" & "OZELKOD.DAT"

        Dim F1 As FileInfo = New FileInfo(sFileName)
        Dim ComboUproidxInter As New System.Windows.Forms.ComboBox


        If islem = 0 Then
            If F1.Exists Then F1.Delete()
        ElseIf islem = 1 Then
            Dim F2 As FileInfo = New FileInfo(sIndexfile)
            If F2.Exists Then F2.Delete()
        ElseIf islem = 2 Then
            Dim F3 As FileInfo = New FileInfo(sIndexfile4)
            If F3.Exists Then F3.Delete()
        ElseIf islem = 3 Then
            Dim F4 As FileInfo = New FileInfo(sIndexfile3)
            If F4.Exists Then F4.Delete()
        ElseIf islem = 4 Then
            Dim F5 As FileInfo = New FileInfo(sIndexfile5)
            If F5.Exists Then F5.Delete()
        End If

        Dim F11 As StreamWriter = File.AppendText(sFileName)
        Dim F22 As StreamWriter = File.AppendText(sIndexfile)
        Dim F33 As StreamWriter = File.AppendText(sIndexfile4)
        Dim F44 As StreamWriter = File.AppendText(sIndexfile3)
        Dim F55 As StreamWriter = File.AppendText(sIndexfile5)

        Dim strData, sPlu As String
        GridControl1.DataSource = ds_Inter.Tables(0)
        GridControl1.DataMember = Nothing


        If islem = 0 Then
            GridView1.Columns.Item("BARKOD").SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
            GridView1.Columns.Item("PLU").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.Columns.Item("SATIR").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.Columns.Item("OZELKOD").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.SelectAll()
        ElseIf islem = 1 Then

            GridView1.Columns.Item("BARKOD").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.Columns.Item("PLU").SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
            GridView1.Columns.Item("SATIR").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.Columns.Item("OZELKOD").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.SelectAll()
        ElseIf islem = 2 Or islem = 3 Or islem = 4 Then
            GridView1.Columns.Item("BARKOD").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.Columns.Item("PLU").SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
            GridView1.Columns.Item("SATIR").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.Columns.Item("OZELKOD").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.SelectAll()
        End If

        GridView1.SelectAll()
        Dim selectedRows As Int32()
        selectedRows = GridView1.GetSelectedRows
        If selectedRows Is Nothing Then
        Else
            Array.Sort(selectedRows)

            For Each rowHandle As Integer In selectedRows
                Dim x As Int32 = rowHandle
                sPlu = x.ToString()
                Dim drItem As DataRow = GridView1.GetDataRow(sPlu)

                If islem = 0 Then

                    ' Unlike the INTER routine, this branch reads columns by name and writes PLU
                    ' before barcode, again with no separator and no duplicate check. Each PLU
                    ' appears once per barcode, in ascending barcode order.
                    strData = drItem("BARKOD")
                    Dim sReyon As String = drItem("PLU")

                    F11.WriteLine(sReyon & strData)

                ElseIf islem = 1 Then

                    strData = drItem(2)
                    Dim sReyon As String = drItem(3)

                    ' Key column 2 is written once per distinct value, with the first row in PLU
                    ' order winning.
                    If Not ComboUproidxInter.Items.Contains(strData) Then
                        F22.WriteLine(strData & sReyon)
                        ComboUproidxInter.Items.Add(strData)

                    Else
                    End If


                ElseIf islem = 2 Then

                    strData = drItem(2)
                    Dim sReyon As String = drItem(4)

                    ' Blank values in column 4 are skipped, so products without one are absent
                    ' from REYON.DAT.
                    If Trim(sReyon) = "" Then
                    Else

                        If Not ComboUproidxInter.Items.Contains(strData) Then

                            F33.WriteLine(strData & sReyon)
                            ComboUproidxInter.Items.Add(strData)
                        Else
                        End If
                    End If
                ElseIf islem = 3 Then


                    strData = drItem(2)
                    Dim sReyon As String = drItem(5)

                    If Trim(sReyon) = "" Then
                    Else


                        If Not ComboUproidxInter.Items.Contains(strData) Then

                            F44.WriteLine(strData & sReyon)
                            ComboUproidxInter.Items.Add(strData)
                        Else
                        End If

                    End If
                ElseIf islem = 4 Then


                    strData = drItem(2)
                    Dim sReyon As String = drItem(6)

                    If Trim(sReyon) = "" Then
                    Else


                        If Not ComboUproidxInter.Items.Contains(strData) Then

                            ' OZELKOD.DAT keeps the comma separator here too.
                            F55.WriteLine(strData & "," & sReyon)
                            ComboUproidxInter.Items.Add(strData)
                        Else
                        End If

                    End If
                End If

            Next
        End If

        ' Writers for files nothing was written to are still closed, so a missing file ends up
        ' created empty.
        F11.Close()
        F22.Close()
        F33.Close()
        F44.Close()
        F55.Close()
        ComboUproidxInter.Items.Clear()
        ComboUproidxInter.Dispose()
        ComboUproidxInter = Nothing

    End Sub
    ''' <summary>
    ''' ESCORT variant with two outputs only, BARKOD.IDX for islem 0 and PLUNO.IDX for islem 1. Both
    ''' live under sPath:sFile\posgenel\DATA, and the path is built the same way as in the taksit
    ''' routine. Any other islem deletes nothing and writes nothing, though both files are still
    ''' opened and closed.
    ''' </summary>
    Private Sub dosyaolusturESCORT_IDX(ByVal islem As Integer, ByVal sPath As String, ByVal sFile As String)
        Dim sFileName, sIndexfile, sIndexfile2, sIndexfile3, sIndexfile4, sIndexfile5 As String
        ' Example: sPath "C" and sFile "" give C:\posgenel\DATA\BARKOD.IDX.
        sFileName = "" & sPath & ":" & sFile & "\posgenel\DATA\BARKOD.IDX"
        sIndexfile = "" & sPath & ":" & sFile & "\posgenel\DATA\PLUNO.IDX" ' PLUNO.IDX


        Dim F1 As FileInfo = New FileInfo(sFileName)
        Dim ComboUproidxInter As New System.Windows.Forms.ComboBox

        If islem = 0 Then
            If F1.Exists Then F1.Delete()
        ElseIf islem = 1 Then
            Dim F2 As FileInfo = New FileInfo(sIndexfile)
            If F2.Exists Then F2.Delete()
        End If

        ' Both writers are opened whichever file was requested, so the other file is created empty
        ' if it does not exist and is otherwise left as it was.
        Dim F11 As StreamWriter = File.AppendText(sFileName)

        Dim F22 As StreamWriter = File.AppendText(sIndexfile)

        Dim strData, sPlu As String
        GridControl1.DataSource = ds_Inter.Tables(0)
        GridControl1.DataMember = Nothing


        ' No OZELKOD sort is cleared here, so this routine does not require that column in
        ' GridView1.
        If islem = 0 Then
            GridView1.Columns.Item("BARKOD").SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
            GridView1.Columns.Item("PLU").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.Columns.Item("SATIR").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.SelectAll()
        ElseIf islem = 1 Then


            GridView1.Columns.Item("BARKOD").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.Columns.Item("PLU").SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
            GridView1.Columns.Item("SATIR").SortOrder = DevExpress.Data.ColumnSortOrder.None
            GridView1.SelectAll()
        End If

        GridView1.SelectAll()
        Dim selectedRows As Int32()
        selectedRows = GridView1.GetSelectedRows
        If selectedRows Is Nothing Then
        Else
            Array.Sort(selectedRows)

            For Each rowHandle As Integer In selectedRows
                Dim x As Int32 = rowHandle
                sPlu = x.ToString()
                Dim drItem As DataRow = GridView1.GetDataRow(sPlu)

                If islem = 0 Then
                    ' Every row is written in barcode order as columns 1 and 3 joined, with
                    ' duplicates kept.
                    strData = drItem(1)
                    Dim sReyon As String = drItem(3)

                    F11.WriteLine(strData & sReyon)
                ElseIf islem = 1 Then

                    strData = drItem(2)
                    Dim sReyon As String = drItem(3)

                    ' PLU lines are deduplicated on column 2 so that each PLU appears once, the
                    ' first row in PLU order winning.
                    If Not ComboUproidxInter.Items.Contains(strData) Then
                        F22.WriteLine(strData & sReyon)

                        ComboUproidxInter.Items.Add(strData)

                    Else
                    End If
                End If

            Next
        End If

        ' Closing both writers flushes them; the ComboBox used for deduplication is then emptied
        ' and disposed because it never belonged to a form.
        F11.Close()
        F22.Close()


        ComboUproidxInter.Items.Clear()
        ComboUproidxInter.Dispose()
        ComboUproidxInter = Nothing

    End Sub



End Class
