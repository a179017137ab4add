Partial Public Class frm_musteri_kart
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Each of the five card sections has its own data set. kaydet_tumu reads only row 0 of table 0
    ''' from each set, so whatever fills a set must put that section's current values in that first
    ''' row.
    ''' </summary>
    Friend WithEvents ds_tbMusteri As System.Data.DataSet
    Friend WithEvents ds_tbMusteriKredisi As System.Data.DataSet
    Friend WithEvents ds_tbMusteriNufusu As System.Data.DataSet
    ''' <summary>
    ''' The two guarantor sets have the same columns and go through the same save routine. Each row
    ''' is written to its own table: this set goes to tbMusteriKefil1 and the next one to
    ''' tbMusteriKefil2.
    ''' </summary>
    Friend WithEvents ds_tbMusteriKefil1 As System.Data.DataSet
    Friend WithEvents ds_tbMusteriKefil2 As System.Data.DataSet

    ''' <summary>
    ''' Saves every section of the card, one statement and one connection each, then closes the
    ''' form. Nothing wraps the calls in a transaction, so if a later save throws, the earlier ones
    ''' stay committed and the form stays open.
    ''' </summary>
    Private Sub kaydet_tumu()
        ' Each of the five data sets must hold at least one row, or Rows(0) throws before anything
        ' is written.
        Dim musteri_dr As DataRow = ds_tbMusteri.Tables(0).Rows(0)
        ' Changes made between BeginEdit and EndEdit stay pending as a proposed version. EndEdit
        ' then turns the substituted marriage date into the row's current value, in one step.
        musteri_dr.BeginEdit()
        ' A customer who is not married still needs a value for the Date parameter, so the
        ' marriage date is set to 01/01/1900.
        If musteri_dr("bEvlimi") = False Then musteri_dr("dteEvlilikTarihi") = "01/01/1900"
        ' The edit has to be closed here, before the row's fields are read and passed into the
        ' update below.
        musteri_dr.EndEdit()
        ' Fields are passed by position into the typed parameters. Each one is converted
        ' implicitly, so a field that cannot convert to its parameter's type throws here.
        tbMusteri_kaydet_duzelt(nMusteriID, musteri_dr("sMagaza"), musteri_dr("lKodu"), musteri_dr("sAdi"), musteri_dr("sSoyadi"), musteri_dr("nCinsiyet"), musteri_dr("lAylikGelir"), musteri_dr("dteKartAcilisTarihi"), musteri_dr("nIskontoPesin"), musteri_dr("nIskontoKredili"), musteri_dr("sUnvan"), musteri_dr("sVergiDairesi"), musteri_dr("sVergiNo"), musteri_dr("bYazismaEvAdresinemi"), musteri_dr("sEmail"), musteri_dr("sIsYeriAdi"), musteri_dr("sIsAdresi1"), musteri_dr("sIsAdresi2"), musteri_dr("sIsSemt"), musteri_dr("sIsIl"), musteri_dr("sIsPostaKodu"), musteri_dr("sIsTelefonu"), musteri_dr("sEvAdresi1"), musteri_dr("sEvAdresi2"), musteri_dr("sEvSemt"), musteri_dr("sEvPostaKodu"), musteri_dr("sEvIl"), musteri_dr("sEvTelefonu"), musteri_dr("sSigortaNo"), musteri_dr("bEvlimi"), musteri_dr("dteEvlilikTarihi"), musteri_dr("dteDogumTarihi"), musteri_dr("sDogumYeri"), musteri_dr("sEhliyetNo"), musteri_dr("sKanGrubu"), musteri_dr("sHitap"), musteri_dr("sKullaniciAdi"), musteri_dr("dteKayitTarihi"), musteri_dr("sAciklama1"), musteri_dr("sAciklama2"), musteri_dr("sAciklama3"), musteri_dr("sAciklama4"), musteri_dr("sAciklama5"), musteri_dr("sGSM"), musteri_dr("sFax"), musteri_dr("sResimAdi"))

        ' Every section is saved with the same nMusteriID, so each section table keeps one row per
        ' customer and that row is found by the id.
        Dim musteri_kredisi_dr As DataRow = ds_tbMusteriKredisi.Tables(0).Rows(0)
        ' This call reaches the database through kaydet_sorgu. The row's Object values are
        ' converted into the routine's Decimal, Date and Integer parameters, so a DBNull in any of
        ' these fields throws before any SQL runs.
        tbMusteriKredisi_kaydet_duzelt(nMusteriID, musteri_kredisi_dr("lKrediLimiti"), musteri_kredisi_dr("dteKrediLimitiTarihi"), musteri_kredisi_dr("dteKrediAcilisTarihi"), musteri_kredisi_dr("dteSonKullanmaTarihi"), musteri_kredisi_dr("bOzelMusterimi"), musteri_kredisi_dr("sKullaniciAdi"), musteri_kredisi_dr("dteKayitTarihi"))

        ' A guarantor is saved with UPDATE only. If the guarantor table has no row for this
        ' customer, nothing is written and no error is raised.
        Dim kefil1_dr As DataRow = ds_tbMusteriKefil1.Tables(0).Rows(0)
        ' Both guarantors use the same routine. Only the first argument and the source row differ.
        tbMusteriKefil_kaydet_duzelt("tbMusteriKefil1", nMusteriID, kefil1_dr("sAdi"), kefil1_dr("sSoyadi"), kefil1_dr("sUnvan"), kefil1_dr("sEmail"), kefil1_dr("sIsYeriAdi"), kefil1_dr("sIsAdresi1"), kefil1_dr("sIsAdresi2"), kefil1_dr("sIsSemt"), kefil1_dr("sIsPostaKodu"), kefil1_dr("sIsIl"), kefil1_dr("sIsTelefonu"), kefil1_dr("sEvAdresi1"), kefil1_dr("sEvAdresi2"), kefil1_dr("sEvSemt"), kefil1_dr("sEvPostaKodu"), kefil1_dr("sEvIl"), kefil1_dr("sEvTelefonu"), kefil1_dr("lAylikGelir"), kefil1_dr("sSigortaNo"), kefil1_dr("sHitap"), kefil1_dr("sKullaniciAdi"), kefil1_dr("dteKayitTarihi"))

        ' The second guarantor's row comes from its own data set. Only the table name passed as
        ' the first argument differs from the call above.
        Dim kefil2_dr As DataRow = ds_tbMusteriKefil2.Tables(0).Rows(0)
        tbMusteriKefil_kaydet_duzelt("tbMusteriKefil2", nMusteriID, kefil2_dr("sAdi"), kefil2_dr("sSoyadi"), kefil2_dr("sUnvan"), kefil2_dr("sEmail"), kefil2_dr("sIsYeriAdi"), kefil2_dr("sIsAdresi1"), kefil2_dr("sIsAdresi2"), kefil2_dr("sIsSemt"), kefil2_dr("sIsPostaKodu"), kefil2_dr("sIsIl"), kefil2_dr("sIsTelefonu"), kefil2_dr("sEvAdresi1"), kefil2_dr("sEvAdresi2"), kefil2_dr("sEvSemt"), kefil2_dr("sEvPostaKodu"), kefil2_dr("sEvIl"), kefil2_dr("sEvTelefonu"), kefil2_dr("lAylikGelir"), kefil2_dr("sSigortaNo"), kefil2_dr("sHitap"), kefil2_dr("sKullaniciAdi"), kefil2_dr("dteKayitTarihi"))

        ' The population-registry section is saved last. If it throws, the customer, credit and
        ' both guarantor saves above have already been committed.
        Dim nufus_dr As DataRow = ds_tbMusteriNufusu.Tables(0).Rows(0)
        ' The fields are passed in the column order of the tbMusteriNufusu SET list, with the id
        ' as the first argument. Inside the routine, the id is bound last.
        tbMusteriNufusu_kaydet_duzelt(nMusteriID, nufus_dr("sDin"), nufus_dr("sKutukIl"), nufus_dr("sKutukIlce"), nufus_dr("sKutukMahalle"), nufus_dr("sKutukCiltNo"), nufus_dr("sKutukSiraNo"), nufus_dr("dteNufusCuzdanTarihi"), nufus_dr("sCuzdanVerilenYer"), nufus_dr("sCuzdanVerNedeni"), nufus_dr("sCuzdanKayitNo"), nufus_dr("sAnneAdi"), nufus_dr("sBabaAdi"), nufus_dr("sAileAdresi1"), nufus_dr("sAileAdresi2"), nufus_dr("sAileSemt"), nufus_dr("sAilePostaKodu"), nufus_dr("sAileIl"), nufus_dr("sAileTelefonu"), nufus_dr("sHitapAnne"), nufus_dr("sHitapBaba"))

        ' The form closes only after all five saves have returned. Any exception above skips this
        ' line and leaves the form open.
        Close()
    End Sub

    ''' <summary>
    ''' Inserts a new customer and returns the identity value the server generated for it.
    ''' </summary>
    Private Function tbMusteri_kaydet_yeni(ByVal sMagaza As String, ByVal lKodu As String, ByVal sAdi As String, ByVal sSoyadi As String, ByVal nCinsiyet As Long, ByVal lAylikGelir As Decimal, ByVal dteKartAcilisTarihi As Date, ByVal nIskontoPesin As Decimal, ByVal nIskontoKredili As Decimal, ByVal sUnvan As String, ByVal sVergiDairesi As String, ByVal sVergiNo As String, ByVal bYazismaEvAdresinemi As Integer, ByVal sEmail As String, ByVal sIsYeriAdi As String, ByVal sIsAdresi1 As String, ByVal sIsAdresi2 As String, ByVal sIsSemt As String, ByVal sIsIl As String, ByVal sIsPostaKodu As String, ByVal sIsTelefonu As String, ByVal sEvAdresi1 As String, ByVal sEvAdresi2 As String, ByVal sEvSemt As String, ByVal sEvPostaKodu As String, ByVal sEvIl As String, ByVal sEvTelefonu As String, ByVal sSigortaNo As String, ByVal bEvlimi As Long, ByVal dteEvlilikTarihi As Date, ByVal dteDogumTarihi As Date, ByVal sDogumYeri As String, ByVal sEhliyetNo As String, ByVal sKanGrubu As String, ByVal sHitap As String, ByVal sKullaniciAdi As String, ByVal dteKayitTarihi As Date, ByVal sAciklama1 As String, ByVal sAciklama2 As String, ByVal sAciklama3 As String, ByVal sAciklama4 As String, ByVal sAciklama5 As String, ByVal sGSM As String, ByVal sFax As String, ByVal sResimAdi As String) As Long
        ' Every database routine in this form builds its own command and connection, and no
        ' connection is shared between calls. Here the same connection must stay open for both the
        ' INSERT and the identity query.
        Dim a_kmt As New OleDb.OleDbCommand
        Dim a_bag As New OleDb.OleDbConnection
        Dim yeni_id As Object
        a_kmt.Connection = a_bag
        a_bag.ConnectionString = connection
        ' A newly created connection always starts Closed, so this test always passes and Open
        ' runs on every call.
        If a_bag.State = ConnectionState.Closed Then a_bag.Open()
        ' There are 45 placeholders, and the 45 parametre_ekle calls below must stay in the same
        ' order as the column list.
        a_kmt.CommandText = sorgu_query("SET DATEFORMAT DMY SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED INSERT INTO tbMusteri (sMagaza, lKodu, sAdi, sSoyadi, nCinsiyet, lAylikGelir, dteKartAcilisTarihi, nIskontoPesin, nIskontoKredili, sUnvan, sVergiDairesi, sVergiNo, bYazismaEvAdresinemi, sEmail, sIsYeriAdi, sIsAdresi1, sIsAdresi2, sIsSemt, sIsIl, sIsPostaKodu, sIsTelefonu, sEvAdresi1, sEvAdresi2, sEvSemt, sEvPostaKodu, sEvIl, sEvTelefonu, sSigortaNo, bEvlimi, dteEvlilikTarihi, dteDogumTarihi, sDogumYeri, sEhliyetNo, sKanGrubu, sHitap, sKullaniciAdi, dteKayitTarihi, sAciklama1, sAciklama2, sAciklama3, sAciklama4, sAciklama5, sGSM, sFax, sResimAdi) VALUES     (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)")
        ' The first binding fills the first ? of the column list, sMagaza. The column list has no
        ' nMusteriID, because the server generates that value and it is read back below.
        parametre_ekle(a_kmt, sMagaza)
        parametre_ekle(a_kmt, lKodu)
        parametre_ekle(a_kmt, sAdi)
        parametre_ekle(a_kmt, sSoyadi)
        ' AddWithValue takes the parameter type from the runtime value. A Long goes in as a 64-bit
        ' integer, and the server converts it to the column's type when it inserts.
        parametre_ekle(a_kmt, nCinsiyet)
        parametre_ekle(a_kmt, lAylikGelir)
        parametre_ekle(a_kmt, dteKartAcilisTarihi)
        parametre_ekle(a_kmt, nIskontoPesin)
        parametre_ekle(a_kmt, nIskontoKredili)
        parametre_ekle(a_kmt, sUnvan)
        parametre_ekle(a_kmt, sVergiDairesi)
        parametre_ekle(a_kmt, sVergiNo)
        ' This value arrives as an Integer, while bEvlimi below arrives as a Long. Each is bound
        ' with the type of its own argument.
        parametre_ekle(a_kmt, bYazismaEvAdresinemi)
        parametre_ekle(a_kmt, sEmail)
        parametre_ekle(a_kmt, sIsYeriAdi)
        parametre_ekle(a_kmt, sIsAdresi1)
        parametre_ekle(a_kmt, sIsAdresi2)
        parametre_ekle(a_kmt, sIsSemt)
        parametre_ekle(a_kmt, sIsIl)
        parametre_ekle(a_kmt, sIsPostaKodu)
        parametre_ekle(a_kmt, sIsTelefonu)
        parametre_ekle(a_kmt, sEvAdresi1)
        parametre_ekle(a_kmt, sEvAdresi2)
        parametre_ekle(a_kmt, sEvSemt)
        parametre_ekle(a_kmt, sEvPostaKodu)
        parametre_ekle(a_kmt, sEvIl)
        parametre_ekle(a_kmt, sEvTelefonu)
        parametre_ekle(a_kmt, sSigortaNo)
        parametre_ekle(a_kmt, bEvlimi)
        ' A Date is sent as ISO text by parametre_ekle. For example, the 01/01/1900 placeholder
        ' set in kaydet_tumu for unmarried customers reaches the server as "1900-01-01T00:00:00".
        parametre_ekle(a_kmt, dteEvlilikTarihi)
        parametre_ekle(a_kmt, dteDogumTarihi)
        parametre_ekle(a_kmt, sDogumYeri)
        parametre_ekle(a_kmt, sEhliyetNo)
        parametre_ekle(a_kmt, sKanGrubu)
        parametre_ekle(a_kmt, sHitap)
        parametre_ekle(a_kmt, sKullaniciAdi)
        parametre_ekle(a_kmt, dteKayitTarihi)
        parametre_ekle(a_kmt, sAciklama1)
        parametre_ekle(a_kmt, sAciklama2)
        parametre_ekle(a_kmt, sAciklama3)
        parametre_ekle(a_kmt, sAciklama4)
        parametre_ekle(a_kmt, sAciklama5)
        parametre_ekle(a_kmt, sGSM)
        parametre_ekle(a_kmt, sFax)
        parametre_ekle(a_kmt, sResimAdi)
        ' The return value is ignored, so the insert's row count is not checked before the
        ' identity is read.
        a_kmt.ExecuteNonQuery()

        ' The command is reused for the id query, so the insert's parameters must be cleared
        ' first.
        a_kmt.Parameters.Clear()
        ' @@identity is scoped to the session, so this must run on the same open connection as the
        ' insert, before it is closed.
        a_kmt.CommandText = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED SELECT @@identity"
        ' ExecuteScalar returns the first column of the first row. If the session has produced no
        ' identity value, @@identity is NULL, the result is DBNull, and the conversion to Long on
        ' return throws.
        yeni_id = a_kmt.ExecuteScalar
        a_bag.Close()
        ' The scalar comes back as Object and is converted to Long on return.
        Return yeni_id
    End Function

    ''' <summary>
    ''' Updates the row whose nMusteriID matches. The WHERE placeholder comes last in the SQL, so
    ''' the id is bound last.
    ''' </summary>
    Private Sub tbMusteri_kaydet_duzelt(ByVal nMusteriID As String, ByVal sMagaza As String, ByVal lKodu As String, ByVal sAdi As String, ByVal sSoyadi As String, ByVal nCinsiyet As Long, ByVal lAylikGelir As Decimal, ByVal dteKartAcilisTarihi As Date, ByVal nIskontoPesin As Decimal, ByVal nIskontoKredili As Decimal, ByVal sUnvan As String, ByVal sVergiDairesi As String, ByVal sVergiNo As String, ByVal bYazismaEvAdresinemi As Integer, ByVal sEmail As String, ByVal sIsYeriAdi As String, ByVal sIsAdresi1 As String, ByVal sIsAdresi2 As String, ByVal sIsSemt As String, ByVal sIsIl As String, ByVal sIsPostaKodu As String, ByVal sIsTelefonu As String, ByVal sEvAdresi1 As String, ByVal sEvAdresi2 As String, ByVal sEvSemt As String, ByVal sEvPostaKodu As String, ByVal sEvIl As String, ByVal sEvTelefonu As String, ByVal sSigortaNo As String, ByVal bEvlimi As Long, ByVal dteEvlilikTarihi As Date, ByVal dteDogumTarihi As Date, ByVal sDogumYeri As String, ByVal sEhliyetNo As String, ByVal sKanGrubu As String, ByVal sHitap As String, ByVal sKullaniciAdi As String, ByVal dteKayitTarihi As Date, ByVal sAciklama1 As String, ByVal sAciklama2 As String, ByVal sAciklama3 As String, ByVal sAciklama4 As String, ByVal sAciklama5 As String, ByVal sGSM As String, ByVal sFax As String, ByVal sResimAdi As String)
        ' This routine has the same shape as the insert: its own command and connection, opened
        ' here and closed after the statement runs.
        Dim a_kmt As New OleDb.OleDbCommand
        Dim a_bag As New OleDb.OleDbConnection
        a_kmt.Connection = a_bag
        a_bag.ConnectionString = connection
        If a_bag.State = ConnectionState.Closed Then a_bag.Open()
        ' The parameter calls below must follow this SET list one for one. Adding a column here
        ' means adding its parametre_ekle call at the same position.
        a_kmt.CommandText = sorgu_query("SET DATEFORMAT DMY SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED UPDATE    tbMusteri SET              sMagaza = ?, lKodu = ?, sAdi = ?, sSoyadi = ?, nCinsiyet = ?, lAylikGelir = ?, dteKartAcilisTarihi = ?, nIskontoPesin = ?, nIskontoKredili = ?, sUnvan = ?, sVergiDairesi = ?, sVergiNo = ?, bYazismaEvAdresinemi = ?, sEmail = ?, sIsYeriAdi = ?, sIsAdresi1 = ?, sIsAdresi2 = ?, sIsSemt = ?, sIsIl = ?, sIsPostaKodu = ?, sIsTelefonu = ?, sEvAdresi1 = ?, sEvAdresi2 = ?, sEvSemt = ?, sEvPostaKodu = ?, sEvIl = ?, sEvTelefonu = ?, sSigortaNo = ?, bEvlimi = ?, dteEvlilikTarihi = ?, dteDogumTarihi = ?, sDogumYeri = ?, sEhliyetNo = ?, sKanGrubu = ?, sHitap = ?, sKullaniciAdi = ?, dteKayitTarihi = ?, sAciklama1 = ?, sAciklama2 = ?, sAciklama3 = ?, sAciklama4 = ?, sAciklama5 = ?, sGSM = ?, sFax = ?, sResimAdi = ? Where nMusteriID = ?")
        ' Bindings 1 to 45 fill the SET list in order. The same 45 values appear in the same order
        ' in the insert, so the two routines can be checked side by side.
        parametre_ekle(a_kmt, sMagaza)
        parametre_ekle(a_kmt, lKodu)
        parametre_ekle(a_kmt, sAdi)
        parametre_ekle(a_kmt, sSoyadi)
        parametre_ekle(a_kmt, nCinsiyet)
        parametre_ekle(a_kmt, lAylikGelir)
        parametre_ekle(a_kmt, dteKartAcilisTarihi)
        parametre_ekle(a_kmt, nIskontoPesin)
        parametre_ekle(a_kmt, nIskontoKredili)
        parametre_ekle(a_kmt, sUnvan)
        parametre_ekle(a_kmt, sVergiDairesi)
        parametre_ekle(a_kmt, sVergiNo)
        parametre_ekle(a_kmt, bYazismaEvAdresinemi)
        parametre_ekle(a_kmt, sEmail)
        parametre_ekle(a_kmt, sIsYeriAdi)
        parametre_ekle(a_kmt, sIsAdresi1)
        parametre_ekle(a_kmt, sIsAdresi2)
        parametre_ekle(a_kmt, sIsSemt)
        parametre_ekle(a_kmt, sIsIl)
        parametre_ekle(a_kmt, sIsPostaKodu)
        parametre_ekle(a_kmt, sIsTelefonu)
        parametre_ekle(a_kmt, sEvAdresi1)
        parametre_ekle(a_kmt, sEvAdresi2)
        parametre_ekle(a_kmt, sEvSemt)
        parametre_ekle(a_kmt, sEvPostaKodu)
        parametre_ekle(a_kmt, sEvIl)
        parametre_ekle(a_kmt, sEvTelefonu)
        parametre_ekle(a_kmt, sSigortaNo)
        parametre_ekle(a_kmt, bEvlimi)
        parametre_ekle(a_kmt, dteEvlilikTarihi)
        parametre_ekle(a_kmt, dteDogumTarihi)
        parametre_ekle(a_kmt, sDogumYeri)
        parametre_ekle(a_kmt, sEhliyetNo)
        parametre_ekle(a_kmt, sKanGrubu)
        parametre_ekle(a_kmt, sHitap)
        parametre_ekle(a_kmt, sKullaniciAdi)
        parametre_ekle(a_kmt, dteKayitTarihi)
        parametre_ekle(a_kmt, sAciklama1)
        parametre_ekle(a_kmt, sAciklama2)
        parametre_ekle(a_kmt, sAciklama3)
        parametre_ekle(a_kmt, sAciklama4)
        parametre_ekle(a_kmt, sAciklama5)
        parametre_ekle(a_kmt, sGSM)
        parametre_ekle(a_kmt, sFax)
        parametre_ekle(a_kmt, sResimAdi)
        ' This 46th binding is the only one the WHERE uses. If it were moved earlier, every value
        ' would shift by one column, and the id would land in sResimAdi's place.
        parametre_ekle(a_kmt, nMusteriID)
        ' The row count returned here is discarded. An id with no matching row changes nothing and
        ' raises no error, so kaydet_tumu still goes on and closes the form.
        a_kmt.ExecuteNonQuery()

        a_bag.Close()
    End Sub

    ''' <summary>
    ''' Creates the class-code row for a customer. There are 16 placeholders: the customer id first,
    ''' then codes 1 to 15 in order.
    ''' </summary>
    Private Sub tbMusteriSinifi_kaydet_yeni(ByVal nMusteriID As String, ByVal sSinifKodu1 As String, ByVal sSinifKodu2 As String, ByVal sSinifKodu3 As String, ByVal sSinifKodu4 As String, ByVal sSinifKodu5 As String, ByVal sSinifKodu6 As String, ByVal sSinifKodu7 As String, ByVal sSinifKodu8 As String, ByVal sSinifKodu9 As String, ByVal sSinifKodu10 As String, ByVal sSinifKodu11 As String, ByVal sSinifKodu12 As String, ByVal sSinifKodu13 As String, ByVal sSinifKodu14 As String, ByVal sSinifKodu15 As String)
        ' This routine is a row insert, separate from the per-column update below. The update can
        ' only change a class row that this insert, or something else, has already created.
        Dim a_kmt As New OleDb.OleDbCommand
        Dim a_bag As New OleDb.OleDbConnection
        a_kmt.Connection = a_bag
        a_bag.ConnectionString = connection
        If a_bag.State = ConnectionState.Closed Then a_bag.Open()
        ' The VALUES list holds 16 placeholders. The extra space between the 11th and 12th has no
        ' effect on parsing.
        a_kmt.CommandText = sorgu_query("SET DATEFORMAT DMY SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED INSERT INTO tbMusteriSinifi (nMusteriID, sSinifKodu1, sSinifKodu2, sSinifKodu3, sSinifKodu4, sSinifKodu5, sSinifKodu6, sSinifKodu7, sSinifKodu8, sSinifKodu9, sSinifKodu10, sSinifKodu11, sSinifKodu12, sSinifKodu13, sSinifKodu14, sSinifKodu15) VALUES     (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?,  ?, ?, ?, ?, ?)")
        ' The id is bound first here, because the INSERT column list starts with nMusteriID. In
        ' the update routines, the id comes last.
        parametre_ekle(a_kmt, nMusteriID)
        parametre_ekle(a_kmt, sSinifKodu1)
        parametre_ekle(a_kmt, sSinifKodu2)
        parametre_ekle(a_kmt, sSinifKodu3)
        parametre_ekle(a_kmt, sSinifKodu4)
        parametre_ekle(a_kmt, sSinifKodu5)
        parametre_ekle(a_kmt, sSinifKodu6)
        parametre_ekle(a_kmt, sSinifKodu7)
        parametre_ekle(a_kmt, sSinifKodu8)
        parametre_ekle(a_kmt, sSinifKodu9)
        parametre_ekle(a_kmt, sSinifKodu10)
        parametre_ekle(a_kmt, sSinifKodu11)
        parametre_ekle(a_kmt, sSinifKodu12)
        parametre_ekle(a_kmt, sSinifKodu13)
        parametre_ekle(a_kmt, sSinifKodu14)
        parametre_ekle(a_kmt, sSinifKodu15)
        a_kmt.ExecuteNonQuery()

        a_bag.Close()
    End Sub

    ' A class picked in the Sınıflar list is saved at once, in its own column.
    Private Sub GridView11_CellValueChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles GridView11.CellValueChanged
        ' Mid takes the field name from its 11th character, which is after the ten letters of
        ' "sSinifKodu". For example, "sSinifKodu12" gives "12", which is converted to 12 for
        ' sSinifNo. A field name with no numeric tail fails that conversion. e.Value & "" turns a
        ' Nothing value into an empty string.
        tbMusteriSinifi_kaydet_duzelt(nMusteriID, e.Value & "", Mid(e.Column.FieldName, 11))
    End Sub

    ''' <summary>
    ''' Updates one class code. The column name is built from sSinifNo, so only 1 to 15 match
    ''' existing columns. For example, sSinifNo = 3 gives "sSinifKodu3 = ?".
    ''' </summary>
    Private Sub tbMusteriSinifi_kaydet_duzelt(ByVal nMusteriID As String, ByVal sSinifKodu As String, ByVal sSinifNo As Integer)
        ' Each class change opens a new connection for a single one-column update. Editing many
        ' cells in a row therefore means one round trip per cell.
        Dim a_kmt As New OleDb.OleDbCommand
        Dim a_bag As New OleDb.OleDbConnection
        a_kmt.Connection = a_bag
        a_bag.ConnectionString = connection
        If a_bag.State = ConnectionState.Closed Then a_bag.Open()
        ' sSinifNo is an Integer, so only digits can be joined into the SQL text. Both values go
        ' in as parameters: the code first, then the id.
        a_kmt.CommandText = sorgu_query("SET DATEFORMAT DMY SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED UPDATE    tbMusteriSinifi SET              sSinifKodu" & sSinifNo & " = ? where nMusteriID = ?")
        parametre_ekle(a_kmt, sSinifKodu)
        parametre_ekle(a_kmt, nMusteriID)
        ' This updates nothing unless a tbMusteriSinifi row for the id already exists. Only the
        ' one column named by sSinifNo changes; the other 14 codes keep their stored values.
        a_kmt.ExecuteNonQuery()

        a_bag.Close()
    End Sub

    ''' <summary>
    ''' Runs one statement with its ? placeholders bound, in order, through parametre_ekle.
    ''' </summary>
    Private Sub kaydet_sorgu(ByVal query As String, ByVal ParamArray degerler() As Object)
        ' All the section routines below funnel through this method. So the connection handling,
        ' the sorgu_query call and the parameter binding happen in one place for them.
        Dim a_kmt As New OleDb.OleDbCommand
        Dim a_bag As New OleDb.OleDbConnection
        a_kmt.Connection = a_bag
        a_bag.ConnectionString = connection
        If a_bag.State = ConnectionState.Closed Then a_bag.Open()
        a_kmt.CommandText = sorgu_query(query)
        ' The ParamArray keeps the caller's argument order, so that order must match the order of
        ' the ? marks. Typed arguments arrive boxed, and a boxed Date is still a Date, so
        ' parametre_ekle still converts it to ISO text. With no values, the statement runs with no
        ' parameters.
        For Each deger In degerler
            parametre_ekle(a_kmt, deger)
        Next
        a_kmt.ExecuteNonQuery()
        a_bag.Close()
    End Sub

    ''' <summary>
    ''' The credit row is created with the customer id in the first column.
    ''' </summary>
    Private Sub tbMusteriKredisi_kaydet_yeni(ByVal nMusteriID As String, ByVal lKrediLimiti As Decimal, ByVal dteKrediLimitiTarihi As Date, ByVal dteKrediAcilisTarihi As Date, ByVal dteSonKullanmaTarihi As Date, ByVal bOzelMusterimi As Integer, ByVal sKullaniciAdi As String, ByVal dteKayitTarihi As Date)
        ' There are eight placeholders: the id, then the seven credit fields, in the same order as
        ' the column list.
        kaydet_sorgu("SET DATEFORMAT DMY SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED INSERT INTO tbMusteriKredisi (nMusteriID, lKrediLimiti, dteKrediLimitiTarihi, dteKrediAcilisTarihi, dteSonKullanmaTarihi, bOzelMusterimi, sKullaniciAdi, dteKayitTarihi) VALUES (?, ?, ?, ?, ?, ?, ?, ?)", nMusteriID, lKrediLimiti, dteKrediLimitiTarihi, dteKrediAcilisTarihi, dteSonKullanmaTarihi, bOzelMusterimi, sKullaniciAdi, dteKayitTarihi)
    End Sub

    ''' <summary>
    ''' kaydet_tumu uses this routine to save the credit section on each full save.
    ''' </summary>
    Private Sub tbMusteriKredisi_kaydet_duzelt(ByVal nMusteriID As String, ByVal lKrediLimiti As Decimal, ByVal dteKrediLimitiTarihi As Date, ByVal dteKrediAcilisTarihi As Date, ByVal dteSonKullanmaTarihi As Date, ByVal bOzelMusterimi As Integer, ByVal sKullaniciAdi As String, ByVal dteKayitTarihi As Date)
        ' Compared with the insert, the id moves from the first position to the last, because here
        ' it fills the WHERE placeholder after the seven SET values.
        kaydet_sorgu("SET DATEFORMAT DMY SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED UPDATE tbMusteriKredisi SET lKrediLimiti = ?, dteKrediLimitiTarihi = ?, dteKrediAcilisTarihi = ?, dteSonKullanmaTarihi = ?, bOzelMusterimi = ?, sKullaniciAdi = ?, dteKayitTarihi = ? Where nMusteriID = ?", lKrediLimiti, dteKrediLimitiTarihi, dteKrediAcilisTarihi, dteSonKullanmaTarihi, bOzelMusterimi, sKullaniciAdi, dteKayitTarihi, nMusteriID)
    End Sub

    ''' <summary>
    ''' Both guarantors share these two routines; Tablo is tbMusteriKefil1 or tbMusteriKefil2.
    ''' </summary>
    Private Sub tbMusteriKefil_kaydet_yeni(ByVal Tablo As String, ByVal nMusteriID As String, ByVal sAdi As String, ByVal sSoyadi As String, ByVal sUnvan As String, ByVal sEmail As String, ByVal sIsYeriAdi As String, ByVal sIsAdresi1 As String, ByVal sIsAdresi2 As String, ByVal sIsSemt As String, ByVal sIsPostaKodu As String, ByVal sIsIl As String, ByVal sIsTelefonu As String, ByVal sEvAdresi1 As String, ByVal sEvAdresi2 As String, ByVal sEvSemt As String, ByVal sEvPostaKodu As String, ByVal sEvIl As String, ByVal sEvTelefonu As String, ByVal lAylikGelir As Decimal, ByVal sSigortaNo As String, ByVal sHitap As String, ByVal sKullaniciAdi As String, ByVal dteKayitTarihi As Date)
        ' A table name cannot be sent as a parameter, so Tablo is joined into the SQL text. The
        ' other 23 values are bound in column order, starting with the id.
        kaydet_sorgu("SET DATEFORMAT DMY SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED INSERT INTO " & Tablo & " (nMusteriID, sAdi, sSoyadi, sUnvan, sEmail, sIsYeriAdi, sIsAdresi1, sIsAdresi2, sIsSemt, sIsPostaKodu, sIsIl, sIsTelefonu, sEvAdresi1, sEvAdresi2, sEvSemt, sEvPostaKodu, sEvIl, sEvTelefonu, lAylikGelir, sSigortaNo, sHitap, sKullaniciAdi, dteKayitTarihi) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)", nMusteriID, sAdi, sSoyadi, sUnvan, sEmail, sIsYeriAdi, sIsAdresi1, sIsAdresi2, sIsSemt, sIsPostaKodu, sIsIl, sIsTelefonu, sEvAdresi1, sEvAdresi2, sEvSemt, sEvPostaKodu, sEvIl, sEvTelefonu, lAylikGelir, sSigortaNo, sHitap, sKullaniciAdi, dteKayitTarihi)
    End Sub

    ''' <summary>
    ''' kaydet_tumu calls this routine twice, once for each guarantor table.
    ''' </summary>
    Private Sub tbMusteriKefil_kaydet_duzelt(ByVal Tablo As String, ByVal nMusteriID As String, ByVal sAdi As String, ByVal sSoyadi As String, ByVal sUnvan As String, ByVal sEmail As String, ByVal sIsYeriAdi As String, ByVal sIsAdresi1 As String, ByVal sIsAdresi2 As String, ByVal sIsSemt As String, ByVal sIsPostaKodu As String, ByVal sIsIl As String, ByVal sIsTelefonu As String, ByVal sEvAdresi1 As String, ByVal sEvAdresi2 As String, ByVal sEvSemt As String, ByVal sEvPostaKodu As String, ByVal sEvIl As String, ByVal sEvTelefonu As String, ByVal lAylikGelir As Decimal, ByVal sSigortaNo As String, ByVal sHitap As String, ByVal sKullaniciAdi As String, ByVal dteKayitTarihi As Date)
        ' There are 22 SET placeholders and then the WHERE one. The argument list after the SQL
        ' follows that order, with nMusteriID moved to the end.
        kaydet_sorgu("SET DATEFORMAT DMY SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED UPDATE " & Tablo & " SET sAdi = ?, sSoyadi = ?, sUnvan = ?, sEmail = ?, sIsYeriAdi = ?, sIsAdresi1 = ?, sIsAdresi2 = ?, sIsSemt = ?, sIsPostaKodu = ?, sIsIl = ?, sIsTelefonu = ?, sEvAdresi1 = ?, sEvAdresi2 = ?, sEvSemt = ?, sEvPostaKodu = ?, sEvIl = ?, sEvTelefonu = ?, lAylikGelir = ?, sSigortaNo = ?, sHitap = ?, sKullaniciAdi = ?, dteKayitTarihi = ? Where nMusteriID = ?", sAdi, sSoyadi, sUnvan, sEmail, sIsYeriAdi, sIsAdresi1, sIsAdresi2, sIsSemt, sIsPostaKodu, sIsIl, sIsTelefonu, sEvAdresi1, sEvAdresi2, sEvSemt, sEvPostaKodu, sEvIl, sEvTelefonu, lAylikGelir, sSigortaNo, sHitap, sKullaniciAdi, dteKayitTarihi, nMusteriID)
    End Sub

    ''' <summary>
    ''' The registry insert has 21 values: the id, then 20 fields. The list contains one date,
    ''' dteNufusCuzdanTarihi.
    ''' </summary>
    Private Sub tbMusteriNufusu_kaydet_yeni(ByVal nMusteriID As String, ByVal sDin As String, ByVal sKutukIl As String, ByVal sKutukIlce As String, ByVal sKutukMahalle As String, ByVal sKutukCiltNo As String, ByVal sKutukSiraNo As String, ByVal dteNufusCuzdanTarihi As Date, ByVal sCuzdanVerilenYer As String, ByVal sCuzdanVerNedeni As String, ByVal sCuzdanKayitNo As String, ByVal sAnneAdi As String, ByVal sBabaAdi As String, ByVal sAileAdresi1 As String, ByVal sAileAdresi2 As String, ByVal sAileSemt As String, ByVal sAilePostaKodu As String, ByVal sAileIl As String, ByVal sAileTelefonu As String, ByVal sHitapAnne As String, ByVal sHitapBaba As String)
        ' The argument list follows the column list one for one. A new column needs its name, a ?
        ' and an argument, each at the same position.
        kaydet_sorgu("SET DATEFORMAT DMY SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED INSERT INTO tbMusteriNufusu (nMusteriID, sDin, sKutukIl, sKutukIlce, sKutukMahalle, sKutukCiltNo, sKutukSiraNo, dteNufusCuzdanTarihi, sCuzdanVerilenYer, sCuzdanVerNedeni, sCuzdanKayitNo, sAnneAdi, sBabaAdi, sAileAdresi1, sAileAdresi2, sAileSemt, sAilePostaKodu, sAileIl, sAileTelefonu, sHitapAnne, sHitapBaba) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)", nMusteriID, sDin, sKutukIl, sKutukIlce, sKutukMahalle, sKutukCiltNo, sKutukSiraNo, dteNufusCuzdanTarihi, sCuzdanVerilenYer, sCuzdanVerNedeni, sCuzdanKayitNo, sAnneAdi, sBabaAdi, sAileAdresi1, sAileAdresi2, sAileSemt, sAilePostaKodu, sAileIl, sAileTelefonu, sHitapAnne, sHitapBaba)
    End Sub

    ''' <summary>
    ''' kaydet_tumu calls this routine with the fields of the single row in ds_tbMusteriNufusu.
    ''' </summary>
    Private Sub tbMusteriNufusu_kaydet_duzelt(ByVal nMusteriID As String, ByVal sDin As String, ByVal sKutukIl As String, ByVal sKutukIlce As String, ByVal sKutukMahalle As String, ByVal sKutukCiltNo As String, ByVal sKutukSiraNo As String, ByVal dteNufusCuzdanTarihi As Date, ByVal sCuzdanVerilenYer As String, ByVal sCuzdanVerNedeni As String, ByVal sCuzdanKayitNo As String, ByVal sAnneAdi As String, ByVal sBabaAdi As String, ByVal sAileAdresi1 As String, ByVal sAileAdresi2 As String, ByVal sAileSemt As String, ByVal sAilePostaKodu As String, ByVal sAileIl As String, ByVal sAileTelefonu As String, ByVal sHitapAnne As String, ByVal sHitapBaba As String)
        ' This is the same 20 fields as the insert, followed by the id for the WHERE, 21 bindings
        ' in all.
        kaydet_sorgu("SET DATEFORMAT DMY SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED UPDATE tbMusteriNufusu SET sDin = ?, sKutukIl = ?, sKutukIlce = ?, sKutukMahalle = ?, sKutukCiltNo = ?, sKutukSiraNo = ?, dteNufusCuzdanTarihi = ?, sCuzdanVerilenYer = ?, sCuzdanVerNedeni = ?, sCuzdanKayitNo = ?, sAnneAdi = ?, sBabaAdi = ?, sAileAdresi1 = ?, sAileAdresi2 = ?, sAileSemt = ?, sAilePostaKodu = ?, sAileIl = ?, sAileTelefonu = ?, sHitapAnne = ?, sHitapBaba = ? Where nMusteriID = ?", sDin, sKutukIl, sKutukIlce, sKutukMahalle, sKutukCiltNo, sKutukSiraNo, dteNufusCuzdanTarihi, sCuzdanVerilenYer, sCuzdanVerNedeni, sCuzdanKayitNo, sAnneAdi, sBabaAdi, sAileAdresi1, sAileAdresi2, sAileSemt, sAilePostaKodu, sAileIl, sAileTelefonu, sHitapAnne, sHitapBaba, nMusteriID)
    End Sub

    Private Sub tbMusteriKarti_kaydet_sil(ByVal nMusteriID As String, ByVal nKartNo As String, ByVal sAciklama As Object, ByVal dteSonKullanmaTarihi As Object, ByVal sKullaniciAdi As Object, ByVal dteKayitTarihi As Object)
        ' Only rows that match both the customer id and the card number are removed. If no row
        ' matches, nothing is deleted and no error is raised.
        kaydet_sorgu("SET DATEFORMAT DMY SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED DELETE FROM tbMusteriKarti Where nMusteriID = ? and nKartNo = ?", nMusteriID, nKartNo)
    End Sub

    Private Sub tbMusteriEkKart_kaydet_sil(ByVal nEkKartID As Long, ByVal nMusteriID As String)
        ' The row is removed only when the extra-card id and the customer id both match, so a card
        ' id that belongs to another customer deletes nothing.
        kaydet_sorgu("SET DATEFORMAT DMY SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED DELETE FROM tbMusteriEkKart Where nEkKartID = ? and nMusteriID = ?", nEkKartID, nMusteriID)
    End Sub

    Private Sub tbMusteriOzelNot_kaydet_sil(ByVal nMusteriID As String, ByVal dteGirisTarihi As Date, ByVal sText As String, ByVal sKullaniciAdi As Object, ByVal dteKayitTarihi As Object)
        ' The note must match on the customer, the entry date and the exact text. The date is
        ' compared as ISO text to the second, so a stored value whose time differs from that text
        ' does not match and is not deleted.
        kaydet_sorgu("SET DATEFORMAT DMY SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED DELETE FROM tbMusteriOzelNot Where nMusteriID = ? and dteGirisTarihi = ? and sText = ?", nMusteriID, dteGirisTarihi, sText)
    End Sub

    ''' <summary>
    ''' OleDb binds parameters by position, not by name, so every caller must call this in exactly
    ''' the order its ? placeholders appear in the SQL text.
    ''' </summary>
    Private Sub parametre_ekle(ByVal kmt As OleDb.OleDbCommand, ByVal deger As Object)
        ' A missing value is sent as an empty string, not as a database null.
        If deger Is Nothing Then deger = ""
        ' Dates go as ISO 8601 text with the invariant culture; SQL Server reads that form the
        ' same way under any SET DATEFORMAT or machine culture.
        If TypeOf deger Is Date Then deger = CDate(deger).ToString("yyyy-MM-dd'T'HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        ' OleDb ignores the "?" name and binds by position. DBNull.Value is not Nothing, so it
        ' passes through unchanged and is sent as a database null.
        kmt.Parameters.AddWithValue("?", deger)
    End Sub

End Class
