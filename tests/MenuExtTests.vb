''' <summary>MenuExt's menu export to JSON files, from rows in BKSQL and BK35MENU.</summary>
Public Class MenuExtTests
    ''' <summary>
    ''' The folder is deleted and recreated by the constructor, so any .BAK file found there was
    ''' made by the same test.
    ''' </summary>
    Private msDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "autobak_menu")

    Public Sub New()
        Init()
        ' ItemExt is joined by ItemCode. The row TYPENO_1 carries menu type 1's English and
        ' Japanese names, set by the update below.
        Clear("MenuType", "MenuItem", "MenuNote", "TblInfo", "xxCode", "ItemExt")
        Exec("insert into MenuType (TypeNo, TypeName, Remark) values (1, '主餐', ''), (2, 'POS用', 'POS')",
             "insert into MenuItem (TypeNo, ItemNo, ItemName, Price1, ItemCode, ImgFile) values (1, 1, '牛排', 300, 'A01', 'x.png'), (1, 2, '套餐', 500, 'A02', '')",
             "insert into MenuNote (TypeNo, ListNo, ItemNote) values (1, 1, '七分熟')",
             "insert into xxCode (CodeType, Code, Dscp) values ('KPTYPE', 'K1', '廚房')",
             "insert into ItemExt (ItemCode, ItemDscp, NoMPO, ItemNameENG, ItemNameJP) values ('A01', '炭烤', 0, 'Steak', 'ステーキ'), ('A02', '', 1, '', '')," &
             " ('TYPENO_1', '', 0, '', '')")
        ' ID_USER lives in a second database, reached through the same connection string with the
        ' database name swapped.
        Dim lMenu As New FitsConnection(gCntStr.Replace("BKSQL", "BK35MENU"))
        lMenu.Execute("delete from ID_USER")
        ' U1's password is stored as the HexDump of a PIN and U2's as plain text; the export must
        ' copy both unchanged.
        lMenu.Execute("insert into ID_USER (UserID, UserName, UserPwd, GrpID) values ('U1', '店長', '" & HexDump("1234") & "', '1'), ('U2', '收銀', 'ab', '2')")
        Exec("update ItemExt set ItemDscpENG = 'Main', ItemDscpJP = 'メイン' where ItemCode = 'TYPENO_1'")
        If Directory.Exists(msDir) Then Directory.Delete(msDir, True)
        Directory.CreateDirectory(msDir)
    End Sub

    Private Function Json(ByVal psName As String) As String
        Return File.ReadAllText(IO.Path.Combine(msDir, psName))
    End Function

    <Fact>
    Public Sub ReadmeExampleWritesTheMenuFiles()
        ' The third argument N leaves the text unconverted. The fourth, Y, adds the ENG and JP
        ' fields, which the Big5JP test shows absent when it is N.
        Dim menu As New MenuExt(goFC, gCntStr, "N", "Y")
        Assert.True(menu.genJSONFile(msDir, "http://127.0.0.1/img"))
        ' Only type 1 appears; type 2, whose Remark is POS, is left out of MenuType.php.
        Assert.Equal("[{""typeno"":""1"",""typename"":""主餐"",""price1cap"":"""",""price2cap"":"""",""price3cap"":""""," &
                     """TypeNameENG"":""Main"",""TypeNameJP"":""メイン"",""remark"":""""}]", Json("MenuType.php"))
        Dim lsItems As String = Json("MenuItem.php")
        Assert.Contains("""itemname"":""牛排""", lsItems)
        ' The image URL is built from the base URL and the ItemCode with .jpg, not from the stored
        ' ImgFile x.png.
        Assert.Contains("""imgfile"":""http://127.0.0.1/img/A01.jpg""", lsItems)
        Assert.Contains("""ItemNameENG"":""Steak"",""ItemNameJP"":""ステーキ""", lsItems)
        Assert.Contains("""remark"":""炭烤""", lsItems)
        ' The item whose ItemExt row has NoMPO 1 is left out of the export.
        Assert.DoesNotContain("套餐", lsItems)
        Assert.Contains("七分熟", Json("MenuNote.php"))
        Assert.Contains("""dscp"":""廚房""", Json("xxCode.php"))
        ' Passwords go out as stored, never decrypted into the file.
        Assert.Equal("[{""userid"":""U1"",""username"":""店長"",""userpwd"":""" & Trim(HexDump("1234")) & """},{""userid"":""U2"",""username"":""收銀"",""userpwd"":""ab""}]", Json("ID_USER.php"))
    End Sub

    <Fact>
    Public Sub Big5JPConvertsByTheShippedTableAndEarlierFilesAreKept()
        ' 雞 is written 鶏 by JPUnicode.txt, the conversion table shipped beside the program.
        Exec("update MenuType set TypeName = '雞肉' where TypeNo = 1")
        ' The first export writes MenuType.php unconverted. The second, with conversion on,
        ' renames that file to .BAK before writing, and runs inside Run so that any modal dialog
        ' it opened would be caught in Dialogs.
        Assert.True(New MenuExt(goFC, gCntStr, "N", "N").genJSONFile(msDir, ""))
        Run(Sub() Assert.True(New MenuExt(goFC, gCntStr, "Y", "N").genJSONFile(msDir, "")))
        Assert.Empty(Dialogs)
        Assert.Contains("""typename"":""鶏肉""", Json("MenuType.php"))
        Assert.Contains("""typename"":""雞肉""", Json("MenuType.php.BAK"))
        Assert.DoesNotContain("TypeNameENG", Json("MenuType.php"))
    End Sub

    <Fact>
    Public Sub UnopenedMenuExtDatabaseWritesNothing()
        ' An empty connection string leaves the MenuExt database unopened, so genJSONFile returns
        ' False, writes no file and logs why.
        Dim menu As New MenuExt(goFC, "", "N", "N")
        Assert.False(menu.genJSONFile(msDir, ""))
        Assert.Empty(Directory.GetFiles(msDir))
        Assert.Contains("MenuExt資料庫未開啟", File.ReadAllText(gLOGFile))
    End Sub
End Class
