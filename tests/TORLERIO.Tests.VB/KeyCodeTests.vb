Imports BARKOD_DATABASE

' KeyCode.yetki_kontrol against tbKullaniciYetkisi, sorgu_sKodu_bul against tbStok (database started by stubs/SqlServer/start)
Public Class KeyCodeTests

    <Fact>
    Public Sub YetkiKontrol_RefusesOnlyTheDeniedForm()
        KeyCode.connection = "Provider=SQLOLEDB;Data Source=localhost;Initial Catalog=TORLERIO;User ID=sa;Password=torlerio"
        Dim kullanici As String = "test_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        KeyCode.sorgula_Decimal("INSERT INTO tbKullaniciYetkisi (sKullaniciAdi, sFormAdi, nIslem, bYetki) VALUES ('" & kullanici & "', 'frm_stok_envanter', 0, 0)")
        Try
            Assert.False(KeyCode.yetki_kontrol(kullanici.ToUpper(), "FRM_STOK_ENVANTER", False, 0))
            Assert.True(KeyCode.yetki_kontrol(kullanici, "frm_stok_hareketleri", False, 0))
        Finally
            KeyCode.sorgula_Decimal("DELETE tbKullaniciYetkisi WHERE sKullaniciAdi = '" & kullanici & "'")
        End Try
    End Sub

    ' No code with the prefix yet: the prefix padded with zeros, so the next code is prefix + 1.
    <Fact>
    Public Sub SorguSKoduBul_GivesThePaddedPrefixWhenNoCodeMatches()
        KeyCode.connection = "Provider=SQLOLEDB;Data Source=localhost;Initial Catalog=TORLERIO;User ID=sa;Password=torlerio"
        Assert.Equal("K16Y.0000", KeyCode.sorgu_sKodu_bul("tbStok", True, "K16Y.", "", 9))
    End Sub

End Class
